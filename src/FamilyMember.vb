''' <summary>
''' Carries the same per-record fields as Family except Members, so it holds no child collection of
''' its own. Status, Priority and NodeLevel are plain strings that the image converters match
''' exactly against fixed values. The constructor pre-fills WhyList with five empty strings, giving
''' indices 0 through 4.
''' </summary>
<Serializable>
Public Class FamilyMember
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
