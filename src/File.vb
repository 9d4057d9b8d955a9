''' <summary>
''' Plain record of a file's name, folder name, path and attribute text.
''' </summary>
Public Class File
    Public Property Name As String
    Public Property FolderName As String
    Public Property Path As String
    Public Property Attribute As String
End Class
