''' <summary>
''' Holds one project's identity, owner, users, history and type flags as auto-properties, marked
''' serializable so an instance can be saved whole.
''' </summary>
<Serializable()> Public Class NewBelvalixProjectClass
    Public Property ProjectID As String
    ''' <summary>
    ''' Typed as Object, so serializing fails unless each element's runtime type is serializable.
    ''' </summary>
    Public Property FinalGroupFamilies As New List(Of Object)
    Public Property ProjectName As String
    Public Property ProjectPlantName As String
    Public Property ProjectSubGroup As String
    Public Property ProjectWrikeTaskFolder As String
    Public Property ProjectOtherProperty As String
    Public Property ProjectCAnumber As String
    Public Property ProjectCAnumberLink As String
    Public Property ProjectCreationDate As Date

    ''' <summary>
    ''' Starts as an empty owner, not Nothing; ProjectOwnerEmail is a separate value this class
    ''' never syncs.
    ''' </summary>
    Public Property ProjectOwner As New UsersClass
    Public Property ProjectOwnerEmail As String
    Public Property ProjectUsers As New List(Of UsersClass)
    Public Property ProjectHistory As New List(Of ProjectHistoryClass)


    Public Property ProjectIsEnglish As Boolean
    Public Property ProjectIsFinished As Boolean
    Public Property ProjectIsCustomerReturn As Boolean
    Public Property ProjectIsOtherType As Boolean

End Class
