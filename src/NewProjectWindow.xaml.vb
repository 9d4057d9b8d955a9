' Runs a dialog where the user picks a folder and types a name for a new project, and optionally
' picks a template. Each subfolder of AppPath\Projects appears in a tree with its .ish files, and
' the .ist files in AppPath\Templates fill a combo box. The tree is bound to the shared
' MainWindow.Directories collection, which LoadDirAndProjects rebuilds after every change on disk.
' Selecting a tree item fills the folder and name fields. The create button checks both fields and
' then sets DialogResult and the Result fields for the caller, while other handlers delete, lock
' or unlock entries, and any error is reported through MessageWindow.
Imports System.Windows
Imports System.IO

Partial Public Class NewProjectWindow

    ''' <summary>
    ''' Set only when creation passes every check. Result is the full path without an extension.
    ''' ResultTemplatePath stays Nothing if no template was selected, and is "" if the blank first
    ''' entry was chosen.
    ''' </summary>
    Public Result, ResultTemplatePath, ResultProjectSubGroup As String

    ''' <summary>
    ''' Exceptions from any step are shown in a message instead of being thrown, so the window can
    ''' still open with only part of its content loaded. Languages runs last, after
    ''' InitializeComponent has created the controls it writes.
    ''' </summary>
    Public Sub New(ms As String, param As String)
        Try

            InitializeComponent()

            LoadDirAndProjects()
            LoadTemplates()

            ' Only the "admin" argument makes the window's context menu visible.
            If param = "admin" Then
                LoadWindowContexMenu.Visibility = Visibility.Visible
            End If

            Languages()

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try
    End Sub

    Public Sub LoadDirAndProjects()
        Try

            Dim fileName As String
            ' j is the index of the folder just added. This holds only because the collection is
            ' cleared first and each folder is added before its files.
            Dim j As Integer

            ' The collection is shared with MainWindow, so clearing it here also empties what any
            ' other view bound to it shows.
            MainWindow.Directories.Clear()
            TreeViewLoadProjects.ItemsSource = MainWindow.Directories

            For Each dir As String In Directory.EnumerateDirectories(MainWindow.AppPath & "\Projects")
                ' The name is the last path segment, for example "Line1" from
                ' "...\Projects\Line1".
                Dim newdir As New Folder With {.Name = dir.Substring(dir.LastIndexOf("\") + 1, dir.Length - dir.LastIndexOf("\") - 1),
                                              .Path = dir}

                MainWindow.Directories.Add(newdir)

                For Each filePath In Directory.EnumerateFiles(dir, "*.ish")
                    fileName = filePath.Substring(filePath.LastIndexOf("\") + 1, filePath.Length - filePath.LastIndexOf("\") - 1)

                    ' Stored as the enum's text, such as "Archive", or "ReadOnly, Archive" when
                    ' several flags are set.
                    Dim attr = IO.File.GetAttributes(filePath)

                    MainWindow.Directories(j).Files.Add(New File With {.Name = fileName, .Path = filePath, .Attribute = attr.ToString})
                Next

                j = j + 1
            Next

            TreeViewLoadProjects.Items.Refresh()

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Searches every project folder, not only the selected one, and compares names without regard
    ''' to case. If enumeration throws, the empty Catch lets the function end and return False.
    ''' </summary>
    Public Function CheckProjectName(findProjectName As String) As Boolean
        Try
            Dim found As Boolean

            For Each dir As String In Directory.EnumerateDirectories(MainWindow.AppPath & "\Projects")
                For Each filePath In Directory.EnumerateFiles(dir, "*.ish")
                    Dim fileName = filePath.Substring(filePath.LastIndexOf("\") + 1, filePath.Length - filePath.LastIndexOf("\") - 1)
                    If UCase(fileName) = UCase(findProjectName & ".ish") Then
                        found = True
                    End If
                Next
            Next


            Return found

        Catch ex As Exception

        End Try
    End Function

    Public Sub LoadTemplates()
        Dim files = Directory.EnumerateFiles(MainWindow.AppPath & "\Templates", "*.ist")

        ' The blank item with an empty Tag lets the user choose no template. LoadTemplates has no
        ' Try, so its errors reach the constructor's handler.
        TemplateComboBox.Items.Add(New Controls.ComboBoxItem With {.Content = "", .Tag = ""})

        For Each Template As String In files
            Dim TemplateName = Template.Substring(Template.LastIndexOf("\") + 1, Template.Length - Template.LastIndexOf("\") - 1)

            TemplateComboBox.Items.Add(New Controls.ComboBoxItem With {.Content = TemplateName, .Tag = Template})
        Next

    End Sub

    Private Sub MessageButtonL_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonL.Click

        Try
            ' Checks run in order: name syntax, then folder chosen, then duplicate name. Only an
            ' invalid name clears the text box.
            If IsValidFileNameOrPath(NewProjectName.Text) = False Then
                NewProjectName.Text = ""
                Dim mm As New MessageWindow("ErrOpenNewProject3", "")
                mm.ShowDialog()
            ElseIf NewProjectDir.Content = "" Then
                Dim mm As New MessageWindow("ErrOpenNewProject2", "")
                mm.ShowDialog()
            Else

                If CheckProjectName(NewProjectName.Text) Then
                    Dim mm As New MessageWindow("ErrOpenNewProject1", "")
                    mm.ShowDialog()
                Else
                    ' Setting DialogResult closes the dialog and returns True from ShowDialog.
                    ' Example: folder "Line1" and name "Press" give AppPath\Projects\Line1\Press.
                    DialogResult = True
                    Result = MainWindow.AppPath & "\Projects\" & NewProjectDir.Content & "\" & NewProjectName.Text
                    ResultProjectSubGroup = NewProjectDir.Content

                    If Not TemplateComboBox.SelectedItem Is Nothing Then
                        Dim cc As Controls.ComboBoxItem = TemplateComboBox.SelectedItem
                        ResultTemplatePath = cc.Tag
                    End If
                End If

            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try

    End Sub

    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        DialogResult = False
    End Sub

    Private Sub Header_MouseMove(sender As Object, e As Input.MouseEventArgs)
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            DragMove()
        End If
    End Sub

    Private Sub TreeViewLoadProjects_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles TreeViewLoadProjects.SelectedItemChanged
        Try

            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub

            Dim item = TreeViewLoadProjects.SelectedItem

            ' The item type is found from its type name, and its members are read through late
            ' binding.
            If item.GetType.ToString.Contains("Folder") Then
                NewProjectDir.Content = item.name
            ElseIf item.GetType.ToString.Contains("File") Then
                ' Keeps the text before the first dot, so "Press.ish" gives "Press".
                NewProjectName.Text = item.name.Substring(0, item.name.IndexOf("."))
            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only a bare name. GetInvalidFileNameChars includes the path separators, and the
    ''' extra list rejects ".", so "Press.v2" returns False.
    ''' </summary>
    Public Function IsValidFileNameOrPath(ByVal name As String) As Boolean

        ' Determine whether the string is a valid file name or path without throwing an exception.

        If name = "" Then Return False

        Dim invalidCharacters = System.IO.Path.GetInvalidFileNameChars
        For Each c In invalidCharacters
            If name.Contains(c) Then Return False
        Next

        If name.Contains(".") Or name.Contains("!") Or name.Contains("[") Or name.Contains("]") Or name.Contains("+") Or name.Contains("=") Then
            Return False
        End If

        Return True
    End Function

    Public Sub DeleteFolder_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub

            Dim item = TreeViewLoadProjects.SelectedItem

            If item.GetType.ToString.Contains("Folder") Then

                ' Deletes the folder only if it holds no files of any kind. Non-recursive
                ' Directory.Delete throws on subfolders, and the error is shown by the Catch.
                If Directory.EnumerateFiles(item.Path, "*.*").Count = 0 Then
                    Directory.Delete(item.path)
                    ' The tree is reloaded and the fields cleared because they still point at the
                    ' deleted folder.
                    LoadDirAndProjects()
                    NewProjectName.Text = ""
                    NewProjectDir.Content = ""
                Else
                    Dim mm As New MessageWindow("DeleteFolderNOK", "")
                    mm.ShowDialog()
                End If

            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try
    End Sub

    Public Sub DeleteProject_Click(sender As Object, e As RoutedEventArgs)

        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub

            Dim item = TreeViewLoadProjects.SelectedItem

            If item.GetType.ToString.Contains("File") Then
                Dim attr As FileAttributes = IO.File.GetAttributes(item.path)

                ' Matches only when ReadOnly is the only flag set. A file showing "ReadOnly,
                ' Archive" passes this check and can be deleted.
                If attr.ToString = "ReadOnly" Then
                    Dim mm As New MessageWindow("DeleteProjectNOK_ReadOnly", "")
                    mm.ShowDialog()
                Else
                    ' Removes the path and the last four characters. For "...\Line1\Press.ish" the
                    ' segment "Press.ish" has 9 characters, giving "Press".
                    Dim ProjName = item.path.Substring(item.path.LastIndexOf("\") + 1, (item.path.Length - item.path.LastIndexOf("\") - 5))

                    Dim mm As New MessageWindow("DeleteProject", ProjName)
                    mm.ShowDialog()

                    If mm.Result = "OK" Then
                        IO.File.Delete(item.path)
                        LoadDirAndProjects()
                        NewProjectName.Text = ""
                        NewProjectDir.Content = ""

                        ' The project's pictures folder is removed with all its contents only
                        ' after the file deletion succeeds. If that deletion throws, the folder
                        ' stays.
                        If Directory.Exists(MainWindow.AppPath & "\System\Pictures\" & ProjName) Then
                            Directory.Delete(MainWindow.AppPath & "\System\Pictures\" & ProjName, True)
                        End If

                    End If
                End If

            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try

    End Sub

    Public Sub UnblockProject_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub

            Dim item = TreeViewLoadProjects.SelectedItem

            If item.GetType.ToString.Contains("File") Then
                Dim attr As FileAttributes = IO.File.GetAttributes(item.path)

                ' As with delete, unlocking applies only when ReadOnly is the sole flag. Setting
                ' Normal also clears any other attributes.
                If attr.ToString = "ReadOnly" Then
                    Dim mm As New MessageWindow("Unblock_ReadOnly", "")
                    mm.ShowDialog()

                    If mm.Result = "OK" Then
                        IO.File.SetAttributes(item.path, FileAttributes.Normal)
                        LoadDirAndProjects()
                    End If

                End If

            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try


    End Sub

    Public Sub BlockProject_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TreeViewLoadProjects.SelectedItem Is Nothing Then Exit Sub

            Dim item = TreeViewLoadProjects.SelectedItem

            If item.GetType.ToString.Contains("File") Then
                Dim attr As FileAttributes = IO.File.GetAttributes(item.path)

                ' Locks any file that is not read-only yet, with ReadOnly as its only flag.
                If Not attr.HasFlag(FileAttributes.ReadOnly) Then
                    IO.File.SetAttributes(item.path, FileAttributes.ReadOnly)
                    ' Reloading refreshes each file's Attribute text in the tree.
                    LoadDirAndProjects()
                End If

            End If

        Catch ex As Exception
            Dim mm As New MessageWindow("GeneralErr", ex.Message)
            mm.ShowDialog()
        End Try
    End Sub

    Public Sub Languages()

        ' Any value other than "pol" shows the English texts.
        If MainWindow.Language = "pol" Then

            MainTitle.Content = "Tworzenie nowego Projektu"
            InfoTitle.Content = "Zaznacz katalog dla nowego Projektu"

            DirectoryTitle.Content = "Wybrany katalog :"
            ProjectNameTitle.Content = "Wpisz nazwę Projektu :"
            TemplatetNameTitle.Content = "Zastosuj szablon :"

            MessageButtonL.Content = "Utwórz"

        Else

            MainTitle.Content = "Creating the new Project"
            InfoTitle.Content = "Select directory for the new Project"

            DirectoryTitle.Content = "Selected directory :"
            ProjectNameTitle.Content = "Enter Project name :"
            TemplatetNameTitle.Content = "Apply the template :"

            MessageButtonL.Content = "Create"

        End If

    End Sub
End Class
