Imports System.IO
Imports System.Windows
Public Class LoadWindow
    ''' <summary>
    ''' Full path of the chosen .ish file; it is set only when Open is pressed with a file selected.
    ''' </summary>
    Public Result As String
    Public ResultProjectSubGroup As String
    ''' <summary>
    ''' InitializeComponent must run before LoadDirAndProjects, because that method binds and fills
    ''' TreeViewLoadProjects. Passing "admin" as param enables folder creation and shows the context
    ''' menu.
    ''' </summary>
    Public Sub New(ByVal ms As String, ByVal param As String)
        Try
            InitializeComponent()
            LoadDirAndProjects()
            If param = "admin" Then
                AddFolderButton.IsEnabled = True
                LoadWindowContexMenu.Visibility = Visibility.Visible

            End If
            Languages()
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub
    Public Sub LoadDirAndProjects()
        ' The collection is cleared and refilled in place, so the same instance stays bound as the
        ' tree's ItemsSource.
        MainWindow.Directories.Clear()
        TreeViewLoadProjects.ItemsSource = MainWindow.Directories
        ' i is the index of the folder just appended. The list starts empty and each folder is
        ' added in order, so Directories(i) is always the current folder.
        Dim i As Integer
        For Each dir As String In Directory.EnumerateDirectories(MainWindow.AppPath & "\Projects")
            ' Takes the text after the last backslash. For "C:\App\Projects\Group1", LastIndexOf
            ' gives 15, so Substring(16, 22 - 15 - 1 = 6) returns "Group1".
            Dim TempFolder As New Folder With {.Name = dir.Substring(dir.LastIndexOf("\") + 1 _
                                                                    , dir.Length - dir.LastIndexOf("\") - 1), _
                                                                    .Path = dir}
            MainWindow.Directories.Add(TempFolder)

            For Each filePath As String In Directory.EnumerateFiles(dir, "*.ish")
                ' The attributes are stored in string form, such as "ReadOnly" or "ReadOnly,
                ' Archive". The delete and unblock handlers compare against exactly "ReadOnly".
                Dim attr As FileAttributes = System.IO.File.GetAttributes(filePath)
                MainWindow.Directories(i).Files.Add(New File With {.Name = filePath.Substring(filePath.LastIndexOf("\") + 1 _
                                                                    , filePath.Length - filePath.LastIndexOf("\") - 1), _
                                                                    .Path = filePath, _
                                                                    .Attribute = attr.ToString(), _
                                                                    .FolderName = TempFolder.Name})

            Next
            i += 1
        Next
        TreeViewLoadProjects.Items.Refresh()
    End Sub
    Private Sub MessageButtonL_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonL.Click
        Dim SelectedItem As Object = TreeViewLoadProjects.SelectedItem
        If SelectedItem IsNot Nothing Then
            ' The item's type is told apart by its type name. Path and FolderName are read
            ' late-bound, and VB treats "path" and "Path" as the same member.
            If SelectedItem.GetType.ToString.Contains("File") Then
                Result = SelectedItem.path
                ResultProjectSubGroup = SelectedItem.FolderName
                ' Setting DialogResult closes a window shown with ShowDialog and passes True back
                ' to the caller.
                Me.DialogResult = True
            Else
                ' A folder was selected instead of a file. With nothing selected, the click does
                ' nothing.
                Dim Meswin As New MessageWindow("ErrLoadProject", "")
                Meswin.ShowDialog()
            End If

        End If
    End Sub
    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        Me.DialogResult = False
    End Sub
    Private Sub MessageButtonR_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonR.Click
        Me.DialogResult = False
    End Sub
    Private Sub Header_MouseMove(sender As Object, e As Input.MouseEventArgs)

        ' DragMove is only valid while the left button is held down; calling it otherwise throws
        ' an exception.
        If e.LeftButton = Input.MouseButtonState.Pressed Then

            DragMove()

        End If
    End Sub
    ''' <summary>
    ''' Returns False for an empty name, for any character that is invalid in a file name, and for
    ''' any of the characters . ! [ ] + =.
    ''' </summary>
    Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        ' Determines if the name is Nothing. 
        If name = "" Then
            Return False
        End If

        ' Determines if there is an illegal character in the name. 
        Dim badChar As Char
        For Each badChar In System.IO.Path.GetInvalidFileNameChars
            If name.Contains(badChar) Then
                Return False
            End If
        Next
        If name.Contains(".") Or name.Contains("!") Or name.Contains("[") Or name.Contains("]") Or name.Contains("+") Or name.Contains("=") Then
            Return False
        End If
        Return True
    End Function
    Private Sub AddFolderButton_Click(sender As Object, e As RoutedEventArgs) Handles AddFolderButton.Click
        Try
            ' An invalid name is discarded silently: the text box is cleared and no folder is
            ' created.
            If Not IsValidFileNameOrPath(AddFolderTextBox.Text) Then
                AddFolderTextBox.Text = ""
                Exit Sub
            End If
            ' If the folder already exists, CreateDirectory makes no change, so a duplicate name
            ' only reloads the tree.
            Directory.CreateDirectory(MainWindow.AppPath & "\Projects" & "\" & AddFolderTextBox.Text)
            AddFolderTextBox.Text = ""
            LoadDirAndProjects()
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub
    Public Sub DeleteFolder_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub
            Dim SelectedItem As Object = TreeViewLoadProjects.SelectedItem
            If SelectedItem.GetType.ToString.Contains("Folder") Then ' SELECTED IS FOLDER
                ' Only files are counted, not subfolders. A folder that holds files of any kind is
                ' refused with DeleteFolderNOK. A non-recursive Delete on a folder that still has
                ' subfolders throws, and the Catch block reports it.
                If Directory.EnumerateFiles(SelectedItem.Path, "*.*").Count = 0 Then
                    Directory.Delete(SelectedItem.path) ' HERE I DELETE FOLDER
                    LoadDirAndProjects()
                Else
                    Dim Meswin As New MessageWindow("DeleteFolderNOK", "")
                    Meswin.ShowDialog()
                End If
            End If
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub
    Public Sub DeleteProject_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub
            Dim SelectedItem As Object = TreeViewLoadProjects.SelectedItem
            If SelectedItem.GetType.ToString.Contains("File") Then ' SELECTED IS FILE
                Dim attr As FileAttributes = System.IO.File.GetAttributes(SelectedItem.path)

                ' Only an attribute set of exactly ReadOnly blocks deletion. A value like
                ' "ReadOnly, Archive" does not match.
                If attr.ToString = "ReadOnly" Then
                    Dim Meswin As New MessageWindow("DeleteProjectNOK_ReadOnly", "")
                    Meswin.ShowDialog()
                    Exit Sub
                End If
                ' Removes the folder part and the four-character ".ish" extension. For
                ' "C:\P\Alpha.ish", LastIndexOf gives 4, so Substring(5, 14 - 4 - 5 = 5) returns
                ' "Alpha".
                Dim ProjName = SelectedItem.path.Substring(SelectedItem.path.LastIndexOf("\") + 1 _
                                                                    , SelectedItem.path.Length - SelectedItem.path.LastIndexOf("\") - 5)
                Dim MessWin As New MessageWindow("DeleteProject", ProjName)
                MessWin.ShowDialog()
                ' The file is deleted only after the user confirms in the dialog.
                If MessWin.Result = "OK" Then
                    System.IO.File.Delete(SelectedItem.path) ' HERE I DELETE PROJECT
                    LoadDirAndProjects()
                    ' A pictures folder named after the project is removed together with its
                    ' contents, but only if it exists.
                    If Directory.Exists(MainWindow.AppPath & "\System\Pictures\" & ProjName) Then
                        Directory.Delete(MainWindow.AppPath & "\System\Pictures\" & ProjName, True)
                    End If
                End If

            End If
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub
    Public Sub UnblockProject_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub
            Dim SelectedItem As Object = TreeViewLoadProjects.SelectedItem
            If SelectedItem.GetType.ToString.Contains("File") Then ' SELECTED IS FILE
                Dim attr As FileAttributes = System.IO.File.GetAttributes(SelectedItem.path)

                ' As in delete, only files whose attributes are exactly ReadOnly are offered for
                ' unblocking, and the user must confirm.
                If attr.ToString = "ReadOnly" Then
                    Dim MesgWin As New MessageWindow("Unblock_ReadOnly", "")
                    MesgWin.ShowDialog()
                    If MesgWin.Result = "OK" Then
                        ' Normal clears every attribute flag, not just ReadOnly.
                        System.IO.File.SetAttributes(SelectedItem.path, FileAttributes.Normal)
                        LoadDirAndProjects()
                    End If

                End If
            End If
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub
    Public Sub BlockProject_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub
            Dim SelectedItem As Object = TreeViewLoadProjects.SelectedItem
            If SelectedItem.GetType.ToString.Contains("File") Then ' SELECTED IS FILE
                Dim attr As FileAttributes = System.IO.File.GetAttributes(SelectedItem.path)

                ' Locks any file that is not read-only yet. ReadOnly replaces its other flags, such
                ' as Archive, so Unblock finds exactly ReadOnly.
                If Not attr.HasFlag(FileAttributes.ReadOnly) Then
                    System.IO.File.SetAttributes(SelectedItem.path, FileAttributes.ReadOnly)
                    LoadDirAndProjects()
                End If
            End If
        Catch ex As System.Exception
            Dim Meswin As New MessageWindow("GeneralErr", ex.Message)
            Meswin.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' "pol" selects Polish captions; any other language value falls back to English.
    ''' </summary>
    Sub Languages()
        If MainWindow.Language = "pol" Then
            MainTitle.Content = "Otwieranie Projektu"
            MessageButtonL.Content = "Otwórz"
            MessageButtonR.Content = "Anuluj"
            AddFolderButton.ToolTip = "Stwórz nowy katalog jako podgrupę projektów"
        Else
            MainTitle.Content = "Opening the Project"
            MessageButtonL.Content = "Open Project"
            MessageButtonR.Content = "Cancel"
            AddFolderButton.ToolTip = "Create a new directory as a sub-group of projects"
        End If
    End Sub
End Class
