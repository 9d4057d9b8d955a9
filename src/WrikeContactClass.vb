''' <summary>
''' One Wrike contact as DataPanelWindow lists them: id, avatar path and display name.
''' </summary>
Public Class WrikeContactClass
    Public Property id As String
    Public Property path As String
    Public Property name As String
End Class
