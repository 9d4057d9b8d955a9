''' <summary>
''' Classe historique d'un projet
''' </summary>
<Serializable>
Public Class ProjectHistoryClass
    Public Property HistoryUserName As String

    Public Property HistoryUserSurname As String

    ''' <summary>
    ''' Stored on its own, so setting the name or surname does not update this combined value.
    ''' </summary>
    Public Property HistoryUserNameAndSurname As String

    Public Property HistoryTypeChange As String

    Public Property HistoryDateTime As DateTime

End Class
