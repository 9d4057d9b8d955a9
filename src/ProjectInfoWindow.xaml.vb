' Shows and edits one project's details in a dialog: leader, creation date, corrective-action
' number, status flags, team members, history and a folder of problem images. Every handler reads
' and changes the project held by the application's first window. Team edits and image files take
' effect at once, on the project's user list and on disk. The text box and the four flags are
' written back only when the confirm button sets DialogResult to True. The image list is rebuilt
' from the project's picture folder each time its tab is selected, and the image handlers call the
' display routine directly to preview the first entry.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation

Public Class ProjectInfoWindow
    Public Result As String

    Sub New(ms As String, param1 As String)
        Try
            ' Cet appel est requis par le concepteur.
            InitializeComponent()
            ' Relies on the first open window being the MainWindow; if it is not, the cast throws
            ' and the catch below reports the error instead of filling the form.
            Dim dm As MainWindow = Application.Current.Windows(0)
            ProjectTeamComboBox.ItemsSource = dm.ListOfUsers
            ' The sort applies to the combo box's view of the users, not to ListOfUsers itself, so
            ' candidates are listed by surname while the shared list keeps its order.
            Dim sort As New SortDescription("NewUserSurname", ListSortDirection.Ascending)
            ProjectTeamComboBox.Items.SortDescriptions.Add(sort)
            ' The grid is bound straight to the project's user list, so removals and additions
            ' made by the handlers below change the project itself.
            UsersDataGrid.ItemsSource = dm.NewBelvalixProject.ProjectUsers
            UsersDataGrid.Items.Refresh()

            ' Fill project info tab
            ProjectLeaderTextBlox.Text = dm.NewBelvalixProject.ProjectOwner.NewUserNameAndSurname
            ProjectRelatedCATextBox.Text = dm.NewBelvalixProject.ProjectCAnumber
            ProjectSubGroupTextBlox.Text = dm.NewBelvalixProject.ProjectSubGroup

            AddInfoIsFinishedCheckBox.IsChecked = dm.NewBelvalixProject.ProjectIsFinished
            AddInfoIsEnglishCheckBox.IsChecked = dm.NewBelvalixProject.ProjectIsEnglish
            AddInfoIsCustomerReturnCheckBox.IsChecked = dm.NewBelvalixProject.ProjectIsCustomerReturn
            AddInfoIsOtherTypeCheckBox.IsChecked = dm.NewBelvalixProject.ProjectIsOtherType

            ' A Date left at its default compares equal to Nothing, so an unset creation date
            ' shows as an empty field rather than the default date formatted.
            If dm.NewBelvalixProject.ProjectCreationDate <> Nothing Then
                CreationDateTextBlox.Text = Format(dm.NewBelvalixProject.ProjectCreationDate, My.Settings.DateFormat)
            Else
                CreationDateTextBlox.Text = ""
            End If

            ' Fill history tab
            HistoryDataGrid.ItemsSource = dm.NewBelvalixProject.ProjectHistory
            HistoryDataGrid.Items.Refresh()

            'Check admin rights
            Dim myQuery As IEnumerable(Of UsersClass) = dm.NewBelvalixProject.ProjectUsers.Where(Function(d) d.NewWinLogin = dm.CurrentUser.NewWinLogin)
            ' Image buttons stay enabled only for the project owner or a listed team member; for
            ' anyone else both add and delete are disabled.
            If dm.CurrentUser.NewWinLogin <> dm.NewBelvalixProject.ProjectOwner.NewWinLogin And myQuery.Count = 0 Then
                DeleteProjectImageButton.IsEnabled = False
                AddProjectImageButton.IsEnabled = False
            End If

            ' Check if user is logedin user is project leader
            If dm.CurrentUser.NewWinLogin <> dm.NewBelvalixProject.ProjectOwner.NewWinLogin AndAlso dm.CurrentUser.NewUserAccountType <> "admin" Then
                DeleteApprovalTeamButton.IsEnabled = False
                ProjectTeamComboBox.IsEnabled = False
            End If

            Languages()
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        ' Setting DialogResult closes the dialog; team and image changes already applied are not
        ' undone, but the text box and flags are discarded.
        Me.DialogResult = False
    End Sub

    Private Sub DeleteApprovalTeamButton_Click(sender As Object, e As RoutedEventArgs) Handles DeleteApprovalTeamButton.Click
        Try
            ' SelectedItem and SelectedIndex are both checked so nothing is removed when the grid
            ' has no current row.
            If UsersDataGrid.SelectedItem Is Nothing Or UsersDataGrid.SelectedIndex = -1 Then
                Return
            End If
            Dim dm As MainWindow = Application.Current.Windows(0)
            Dim UserToDelete As UsersClass = UsersDataGrid.SelectedItem
            Dim dialog = New MessageWindow("ProjectInfoMessage1", UserToDelete.NewUserNameAndSurname)
            dialog.ShowDialog()
            If dialog.Result = "OK" Then
                ' Removing from the project's list takes effect at once; the refresh makes the
                ' grid re-read the collection so the row disappears.
                dm.NewBelvalixProject.ProjectUsers.Remove(UserToDelete)
                UsersDataGrid.Items.Refresh()
            End If
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub MessageButtonL_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonL.Click
        Dim dm As MainWindow = Application.Current.Windows(0)

        'Add new description to ca related to analysis
        dm.NewBelvalixProject.ProjectCAnumber = ProjectRelatedCATextBox.Text

        'Add new info to project settings
        dm.NewBelvalixProject.ProjectIsFinished = AddInfoIsFinishedCheckBox.IsChecked
        dm.NewBelvalixProject.ProjectIsEnglish = AddInfoIsEnglishCheckBox.IsChecked
        dm.NewBelvalixProject.ProjectIsCustomerReturn = AddInfoIsCustomerReturnCheckBox.IsChecked
        dm.NewBelvalixProject.ProjectIsOtherType = AddInfoIsOtherTypeCheckBox.IsChecked
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Runs when the list closes rather than on each selection change, so the user is added once,
    ''' after a choice is made.
    ''' </summary>
    Private Sub ProjectTeamComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles ProjectTeamComboBox.DropDownClosed
        Try
            ' An empty text means the list was closed without a pick.
            If ProjectTeamComboBox.Text = "" Then
                Return
            End If
            Dim dm As MainWindow = Application.Current.Windows(0)
            ' Users are matched by their full display name, so two users with the same name count
            ' as one here.
            Dim myQuery As IEnumerable(Of UsersClass) = dm.NewBelvalixProject.ProjectUsers.Where(Function(d) d.NewUserNameAndSurname = ProjectTeamComboBox.Text)
            ' The leader is already implied by ownership and a listed user must not appear twice;
            ' in both cases the selection is cleared and nothing is added.
            If myQuery.Count <> 0 Or ProjectLeaderTextBlox.Text = ProjectTeamComboBox.Text Then
                ProjectTeamComboBox.SelectedItem = Nothing
                Return
            Else
                ' When several users share the name, the first match in ListOfUsers is the one
                ' added.
                myQuery = dm.ListOfUsers.Where(Function(d) d.NewUserNameAndSurname = ProjectTeamComboBox.Text)
                If myQuery.Count <> 0 Then
                    dm.NewBelvalixProject.ProjectUsers.Add(myQuery(0))
                    UsersDataGrid.Items.Refresh()
                    ' Text and selection are cleared so the combo box is ready for the next
                    ' addition.
                    ProjectTeamComboBox.Text = ""
                    ProjectTeamComboBox.SelectedItem = Nothing
                End If
            End If
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub ProjectImagesDataGrid_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ProjectImagesDataGrid.MouseUp
        Try
            ' Besides clicks, AddProjectImageButton_Click, DeleteProjectImageButton_Click and
            ' ProjectInfoTab_SelectionChanged call this handler with Nothing as event data, which
            ' works because the event data is never read.
            If ProjectImagesDataGrid.SelectedItem Is Nothing Or ProjectImagesDataGrid.SelectedIndex = -1 Then
                Return
            End If
            ' Grid items are paths relative to the project's picture folder, so a file in a
            ' subfolder yields, for example, Pictures\P1\sub\Nok_a.png.
            Dim MyFile As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & ProjectImagesDataGrid.SelectedItem
            If IO.File.Exists(MyFile) = False Then
                Return
            End If
            Dim MyBitmap As New BitmapImage()
            MyBitmap.BeginInit()
            MyBitmap.UriSource = New Uri(MyFile, UriKind.RelativeOrAbsolute)
            ' OnLoad reads the whole file during EndInit and releases it, so the shown image does
            ' not keep the file locked and the delete handler can remove it.
            MyBitmap.CacheOption = BitmapCacheOption.OnLoad
            MyBitmap.EndInit()
            ProjectImageImage.Source = MyBitmap
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub AddProjectImageButton_Click(sender As Object, e As RoutedEventArgs) Handles AddProjectImageButton.Click
        Try
            ' Images can only be added when the project's picture folder already exists; this
            ' handler never creates it.
            If Directory.Exists(MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName) = False Then
                Dim dialog = New MessageWindow("ProjectImageAddErr2", "")
                dialog.ShowDialog()
                Return
            End If
            Dim MySelectionDialog As New OpenFileDialog
            MySelectionDialog.Filter = "Images Files|*.jpg;*.jpeg;*.bmp;*.png"
            MySelectionDialog.ShowDialog()
            ' FileName stays empty when the dialog is cancelled, which ends the handler here.
            If MySelectionDialog.FileName = "" Then
                Return
            End If
            ' Copies are stored with a "Nok_" prefix; picking C:\x\crack.png targets
            ' ...\Pictures\<project>\Nok_crack.png, and an existing file of that name is reported
            ' instead of overwritten.
            If IO.File.Exists(MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\Nok_" & MySelectionDialog.SafeFileName) Then
                Dim dialog = New MessageWindow("ProjectImageAddErr1", "")
                dialog.ShowDialog()
                Return
            Else
                Dim NewPictureName As String = "Nok_" & MySelectionDialog.SafeFileName
                IO.File.Copy(MySelectionDialog.FileName, MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & NewPictureName)
                ' The new name goes to the top of the list so that selecting index 0 previews the
                ' image just added.
                ProjectImagesDataGrid.Items.Insert(0, NewPictureName)
                If ProjectImagesDataGrid.Items.Count <> 0 Then
                    ProjectImagesDataGrid.SelectedIndex = 0
                    ProjectImagesDataGrid_MouseUp(ProjectImagesDataGrid, Nothing)
                End If
            End If
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub ProjectImageImage_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ProjectImageImage.MouseLeftButtonDown
        If ProjectImagesDataGrid.SelectedItem Is Nothing Or ProjectImagesDataGrid.SelectedIndex = -1 Then
            Return
        End If
        Dim MyFile As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & ProjectImagesDataGrid.SelectedItem
        Try
            ' Only a double click opens the image, in the Windows image viewer shown full screen;
            ' any failure to start it is silently ignored.
            If e.ClickCount = 2 Then
                If IO.File.Exists(MyFile) Then
                    Process.Start("C:\windows\system32\rundll32.exe", "C:\WINDOWS\System32\shimgvw.dll,ImageView_Fullscreen " & MyFile)
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub DeleteProjectImageButton_Click(sender As Object, e As RoutedEventArgs) Handles DeleteProjectImageButton.Click
        Try
            If ProjectImagesDataGrid.SelectedItem Is Nothing Or ProjectImagesDataGrid.SelectedIndex = -1 Then
                Return
            End If
            Dim MyFile As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & ProjectImagesDataGrid.SelectedItem
            ' The confirmation reuses the same message key as team removal, with the file name as
            ' its argument.
            Dim dialog = New MessageWindow("ProjectInfoMessage1", ProjectImagesDataGrid.SelectedItem)
            dialog.ShowDialog()
            If dialog.Result = "OK" Then
                ' The file is deleted only if it still exists, but the list entry is removed
                ' either way, so a file missing on disk is still cleared from the list.
                If IO.File.Exists(MyFile) Then IO.File.Delete(MyFile)
                ProjectImagesDataGrid.Items.Remove(ProjectImagesDataGrid.SelectedItem)
                ' The preview is emptied first, then the first remaining image, if any, is shown
                ' in its place.
                ProjectImageImage.Source = Nothing
                If ProjectImagesDataGrid.Items.Count <> 0 Then
                    ProjectImagesDataGrid.SelectedIndex = 0
                    ProjectImagesDataGrid_MouseUp(ProjectImagesDataGrid, Nothing)
                End If
            End If
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    Private Sub ProjectInfoTab_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ProjectInfoTab.SelectionChanged
        Try
            ' SelectionChanged bubbles up from the grids and combo box inside the tabs, so only
            ' events raised by a TabControl itself are handled.
            If e.Source.GetType().ToString().Contains("TabControl") Then
                ' The list is rebuilt every time the images tab is selected, so files added or
                ' removed outside this dialog show up.
                If ProjectInfoTab.SelectedItem.name = "ProjectImagesTab" Then
                    If Directory.Exists(MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName) = False Then
                        Return
                    End If
                    ProjectImagesDataGrid.Items.Clear()
                    Dim my_root As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName
                    ' AllDirectories includes files in subfolders of the project's picture folder,
                    ' not only its top level.
                    Dim filesList As IEnumerable(Of String) = Directory.EnumerateFiles(my_root, "*.*", SearchOption.AllDirectories)
                    For Each file As String In filesList
                        ' Strips the folder path and its trailing backslash; with root
                        ' C:\App\System\Pictures\P1, the file
                        ' C:\App\System\Pictures\P1\sub\Nok_a.png becomes sub\Nok_a.png.
                        Dim ImageLongName = file.Substring(my_root.Length + 1)
                        ' Mid here takes the first six characters, so names beginning with
                        ' "_mech_" are left out of the list.
                        If Mid(ImageLongName, 1, 6) <> "_mech_" Then ProjectImagesDataGrid.Items.Add(ImageLongName)
                    Next
                    If ProjectImagesDataGrid.Items.Count <> 0 Then
                        ProjectImagesDataGrid.SelectedIndex = 0
                        ProjectImagesDataGrid_MouseUp(ProjectImagesDataGrid, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim dialog = New MessageWindow("GeneralErr", ex.Message)
            dialog.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Sets every visible caption from the language setting: "pol" selects the Polish texts and any
    ''' other value selects English.
    ''' </summary>
    Sub Languages()
        If MainWindow.Language = "pol" Then
            MainTitle.Content = "Informacje o Projekcie"
            CreationDateTitle.Content = "Data utworzenia:"
            ProjectLeaderTitle.Content = "Lider Projektu:"
            ProjectRelatedCATitle.Content = "Powiązane CA:"
            ProjectSubGroupTitle.Content = "Podgrupa:"
            ProjectTeamTab.Header = "Zespół"
            ProjectImagesTab.Header = "Zdjęcia"
            ProjectHistoryTab.Header = "Historia"
            AddUserTextBlock.Text = "Dodaj użytkownika"
            RemoveUserTextBlock.Text = "Usuń użytkownika z listy"
            ' Column headers are set by position, so these indices must follow the column order
            ' defined for each grid.
            UsersDataGrid.Columns(0).Header = "Zespół Projektu"
            AddImageTextBlock.Text = "Dodaj zdjęcie ukazujące problem"
            RemoveImageTextBlock.Text = "Usuń zdjęcie z listy"
            ProjectImagesDataGrid.Columns(0).Header = "Nazwa zdjęcia"
            HistoryDataGrid.Columns(0).Header = "Data"
            HistoryDataGrid.Columns(1).Header = "Typ działania"
            HistoryDataGrid.Columns(2).Header = "Użytkownik"
            MessageButtonL.Content = "Zamknij"
            ProjectRelatedCATitle.ToolTip = "Jeżeli istnieje, wpisz numer działania korygujacego związanego z analizą"
            AddInfoIsFinishedCheckBox.Content = "Projekt zakończony"
            AddInfoIsEnglishCheckBox.Content = "Projekt tworzony w j.angielskim"
            AddInfoIsCustomerReturnCheckBox.Content = "Analiza przeprowadzona po reklamacji Klienta"
            AddInfoIsOtherTypeCheckBox.Content = "Inne"
        Else
            MainTitle.Content = "Project information"
            CreationDateTitle.Content = "Creation Date:"
            ProjectLeaderTitle.Content = "Project Leader:"
            ProjectRelatedCATitle.Content = "Related CA:"
            ProjectSubGroupTitle.Content = "Sub-Group:"
            ProjectTeamTab.Header = "Team"
            ProjectImagesTab.Header = "Images"
            ProjectHistoryTab.Header = "History"
            AddUserTextBlock.Text = "Add user"
            RemoveUserTextBlock.Text = "Remove user from the list"
            UsersDataGrid.Columns(0).Header = "Project Team"
            AddImageTextBlock.Text = "Add image showing a problem"
            RemoveImageTextBlock.Text = "Delete image"
            ProjectImagesDataGrid.Columns(0).Header = "Image name"
            HistoryDataGrid.Columns(0).Header = "Date"
            HistoryDataGrid.Columns(1).Header = "Action Type"
            HistoryDataGrid.Columns(2).Header = "User"
            MessageButtonL.Content = "Close"
            ProjectRelatedCATitle.ToolTip = "If it exists, enter the number of the corrective action associated with the analysis"
            AddInfoIsFinishedCheckBox.Content = "Project finished"
            AddInfoIsEnglishCheckBox.Content = "Project created in English"
            AddInfoIsCustomerReturnCheckBox.Content = "Analysis carried out after the customer complaint"
            AddInfoIsOtherTypeCheckBox.Content = "Other"
        End If
    End Sub

End Class
