''' <summary>
''' Holds one record's data for binding and serialization, with a Members collection of FamilyMember
''' records whose fields mirror these. Members is an ObservableCollection, so bound lists update on
''' add and remove, but the properties themselves raise no change notifications. The constructor
''' fills WhyList with five empty strings so that indices 0 through 4 exist from the start.
''' </summary>
<Serializable>
Public Class Family
    Public Property Tag As Integer
    Public Property Name As String
    Public Property CategoryName As String
    Public Property Weight As String
    Public Property Action As String
    Public Property CorrectiveAction As String
    Public Property CaDescription As String
    Public Property CaResponsible As String
    Public Property StartDate As Date
    Public Property CaImplementedDate As Date
    Public Property CloseDate As Date
    Public Property Owner As String
    Public Property Status As String
    Public Property Mark As String
    Public Property Priority As String
    Public Property NodeLevel As String
    Public Property WhyList As New List(Of String)
    Public Property Members As New ObjectModel.ObservableCollection(Of FamilyMember)
    Public Property CauseMechanism As String
    Public Property CauseMechanismImage As String
    Public Property CustomFeature1 As String
    Public Property CustomFeature2 As String


    Public Sub New()
        For x = 1 To 5
            WhyList.Add("")
        Next
    End Sub

End Class
