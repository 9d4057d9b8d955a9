''' <summary>
''' Named folder with a path and an observable list of File entries.
''' </summary>
Public Class Folder
    Public Property Name As String
    Public Property Path As String
    Public Property Files As New ObjectModel.ObservableCollection(Of File)
End Class
