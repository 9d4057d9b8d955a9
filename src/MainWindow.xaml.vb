Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json.Linq

''' <summary>
''' The main window: the Ishikawa tree, the task list, the 5Why view and the user's page. Every
''' dialog and module reaches it as Application.Current.Windows(0).
''' </summary>
Class MainWindow

    ' The six groups of causes, one per main node, in the order of MainNode1 to MainNode6.
    Public Shared GroupFamilies As New List(Of ObjectModel.ObservableCollection(Of Family))
    ''' <summary>
    ''' Empty while no project is open, and the close prompt, the new-project prompt and
    ''' ChangeFontSize all branch on that; otherwise it holds the full path with its .ish extension.
    ''' </summary>
    Public Shared CurrentProjectFullPath As String = ""
    Public Shared CurrentProjectName As String = ""
    ''' <summary>
    ''' Trailing separators are cut so every later AppPath &amp; "\..." has exactly one: a base of
    ''' C:\App\ becomes C:\App, giving C:\App\Projects.
    ''' </summary>
    Public Shared AppPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
    ''' <summary>
    ''' Shadows hides the Language property the window inherits from FrameworkElement (an
    ''' XmlLanguage); inside this class the name means this shared string, read from the settings at
    ''' start and rewritten by LanguageComboBox.
    ''' </summary>
    Public Shared Shadows Language As String = My.Settings.Language
    Public Shared Directories As New ObjectModel.ObservableCollection(Of Folder)
    Public Shared FiveWhyCopy As New List(Of String)

    ''' <summary>
    ''' The open project; Save serializes this whole object, and opening a file replaces it with the
    ''' object read back.
    ''' </summary>
    Public NewBelvalixProject As New NewBelvalixProjectClass
    Public ListOfUsers As New List(Of UsersClass)
    Public CurrentUser As New UsersClass

    ' The cause or sub-cause just added; its name box takes the focus once it is shown.
    Private NewNode As Object
    ' The name box where Enter was pressed last, while no other key has come since.
    Private EnterBox As Object
    ''' <summary>
    ''' Read once when the window is made, so a later change to these settings shows only in a new
    ''' window. Index i names group i and is also the CategoryName each new cause of that group
    ''' gets.
    ''' </summary>
    Private ReadOnly MainNodeNames() As String = {My.Settings.MainNode1, My.Settings.MainNode2, My.Settings.MainNode3,
                                                  My.Settings.MainNode4, My.Settings.MainNode5, My.Settings.MainNode6}
    Private ReadOnly IshikawaTrees As New List(Of TreeView)

    Public Sub New()
        InitializeComponent()
        Resources("NodeFontSize") = My.Settings.MainNodeFontSize
        ' Each group's collection must exist before AddMainNode binds a tree to GroupFamilies(i).
        For i = 0 To 5
            GroupFamilies.Add(New ObjectModel.ObservableCollection(Of Family))
            AddMainNode(i)
        Next
        ProgramVersion.Text = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        UserPathTextBox.Text = AppPath
        LanguageComboBox.SelectedValue = Language
        ' A stored token is what marks the integration as on; an empty setting means off.
        ActiveWrikeIntegrationCheckBox.IsChecked = My.Settings.WrikeToken <> ""
        AddHandler SaveProjectButton.Click, AddressOf SaveButton_Click
    End Sub

    ''' <summary>
    ''' One main node of the Ishikawa tab: its name, a "+" that adds a cause, and its causes as a tree.
    ''' Nodes 1 to 3 sit above the spine, 4 to 6 below it.
    ''' </summary>
    Private Sub AddMainNode(index As Integer)
        ' Tag carries the group index, which AddCauseButton_Click reads back to know where the new
        ' cause goes.
        Dim addButton As New Button With {.Content = "+", .Tag = index, .Foreground = Media.Brushes.White,
                                          .Style = FindResource("StyleButtonSubMenu"), .ToolTip = "Add a cause"}
        AddHandler addButton.Click, AddressOf AddCauseButton_Click
        Dim header As New StackPanel With {.Orientation = Orientation.Horizontal}
        header.Children.Add(New Label With {.Content = MainNodeNames(index), .Foreground = Media.Brushes.White, .FontWeight = FontWeights.Bold})
        header.Children.Add(addButton)
        ' Bound to the observable collection, so causes added to or removed from the group show
        ' without a refresh.
        Dim tree As New TreeView With {.ItemsSource = GroupFamilies(index), .ItemTemplate = FindResource("NodeTemplate"),
                                       .Background = Media.Brushes.Transparent, .BorderThickness = New Thickness(0)}
        IshikawaTrees.Add(tree)
        Dim panel As New DockPanel With {.Margin = New Thickness(10)}
        ' The header is docked to the top; the tree, added last, fills the rest because a
        ' DockPanel fills with its last child by default.
        DockPanel.SetDock(header, Dock.Top)
        panel.Children.Add(header)
        panel.Children.Add(tree)
        ' Groups 0 to 2 go in row 0 and 3 to 5 in row 2, each in column 1 to 3: index 4 gives row
        ' 2, column 4 Mod 3 + 1 = 2.
        Grid.SetRow(panel, If(index < 3, 0, 2))
        Grid.SetColumn(panel, index Mod 3 + 1)
        IshikawaGrid.Children.Add(panel)
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' CreateDirectory also makes missing parents and does nothing when the folder exists,
            ' so these run on every start.
            IO.Directory.CreateDirectory(AppPath & "\Projects")
            IO.Directory.CreateDirectory(AppPath & "\Templates")
            IO.Directory.CreateDirectory(AppPath & "\System\Pictures")
            ' A missing file leaves the empty list; a file that cannot be read, or holds something
            ' that is not a user list, throws and is shown, and the empty list stays.
            If IO.File.Exists(AppPath & "\System\usl") Then ListOfUsers = ReadFile(AppPath & "\System\usl")
        Catch ex As Exception
            Dim msgwin As New MessageWindow("GeneralErr", ex.Message)
            msgwin.ShowDialog()
        End Try
        GeneralUsersDataGrid.ItemsSource = ListOfUsers

        HideObsoleteObjects()
        CheckUserDomain()

        ' The setting is saved only after acceptance, so a refusal asks again next start; it is
        ' still False during the Shutdown, which is how MainWindow_Closing knows to skip its
        ' prompt.
        If Not My.Settings.LicenseAgreement Then
            Dim msgwin As New MessageWindow("LicenseAgreement", "")
            msgwin.ShowDialog()
            If msgwin.Result <> "OK" Then
                Application.Current.Shutdown()
                Exit Sub
            End If
            My.Settings.LicenseAgreement = True
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>
    ''' Asks before the program closes: to save the open project, or else to exit. The message's X
    ''' keeps the program open. Declining the licence agreement closes it without asking.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not My.Settings.LicenseAgreement Then Exit Sub
        Dim msgwin As MessageWindow
        ' OK saves then closes and NOK closes unsaved; every other result sets Cancel.
        If CurrentProjectFullPath <> "" Then
            msgwin = New MessageWindow("SaveProject", "AppClose")
            msgwin.ShowDialog()
            If msgwin.Result = "OK" Then Save(CurrentProjectFullPath)
            e.Cancel = msgwin.Result <> "OK" AndAlso msgwin.Result <> "NOK"
        Else
            msgwin = New MessageWindow("ExitApp", "")
            msgwin.ShowDialog()
            e.Cancel = msgwin.Result <> "OK"
        End If
    End Sub

    ''' <summary>
    ''' Gives back whatever object graph the file holds; callers convert it to the type they expect,
    ''' and a mismatch throws at that conversion, not here.
    ''' </summary>
    Private Shared Function ReadFile(path As String) As Object
        Using stream As New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
            Return New BinaryFormatter().Deserialize(stream)
        End Using
    End Function

    Private Shared Sub WriteFile(path As String, data As Object)
        ' FileMode.Create overwrites an existing file; Using closes the stream even when
        ' serializing throws.
        Using stream As New IO.FileStream(path, IO.FileMode.Create)
            Call New BinaryFormatter().Serialize(stream, data)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the open project to path, with a history entry for this save, and creates the
    ''' project's picture folder.
    ''' </summary>
    Public Sub Save(path As String)
        Try
            ' Done only once per project: the folder id is kept in the project and saved with it,
            ' so later saves skip this.
            If ActiveWrikeIntegrationCheckBox.IsChecked AndAlso NewBelvalixProject.ProjectWrikeTaskFolder = "" Then CreateWrikeFolder()
            ' The six collections themselves are stored in MainNode order; FillGroups reads them
            ' back by index 0 to 5, so this order is the file's layout.
            NewBelvalixProject.FinalGroupFamilies = GroupFamilies.Cast(Of Object).ToList()
            ' Added before WriteFile so the written file holds this save's entry.
            NewBelvalixProject.ProjectHistory.Add(New ProjectHistoryClass With {
                .HistoryUserName = CurrentUser.NewUserName,
                .HistoryUserSurname = CurrentUser.NewUserSurname,
                .HistoryUserNameAndSurname = CurrentUser.NewUserNameAndSurname,
                .HistoryTypeChange = "Save",
                .HistoryDateTime = Now})
            WriteFile(path, NewBelvalixProject)
            IO.Directory.CreateDirectory(AppPath & "\System\Pictures\" & CurrentProjectName)
        Catch ex As Exception
            Dim msgwin As New MessageWindow("SaveProjectNOK", ex.Message)
            msgwin.ShowDialog()
        End Try
    End Sub

    Public Sub SaveUserListToFile(path As String)
        Try
            ' Errors are shown here and not passed on, so the caller cannot tell whether the write
            ' succeeded.
            WriteFile(path, ListOfUsers)
        Catch ex As Exception
            Dim msgwin As New MessageWindow("GeneralErr", ex.Message)
            msgwin.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' The Wrike token is kept Base64-encoded in the settings; this gives it back plain.
    ''' </summary>
    Public Function Decode(text As String) As String
        Return UserRegisterModule.Decode(text)
    End Function

    ''' <summary>
    ''' Creates the project's folder under the Wrike account's root folder and keeps its id in
    ''' ProjectWrikeTaskFolder. A failure is shown and the save goes on.
    ''' </summary>
    Private Sub CreateWrikeFolder()
        Try
            ' The root folder id comes from the first item of "data"; if that path is missing,
            ' SelectToken gives Nothing and ToString throws into the Catch below.
            Dim rootFolderId As String = WrikeRequest("/account", "GET", "").SelectToken("data[0].rootFolderId").ToString()
            ' The title is percent-escaped so an & or = in the project name stays inside the one
            ' form field: "A&B" is sent as title=A%26B.
            Dim folder As JObject = WrikeRequest("/folders/" & rootFolderId & "/folders", "POST", "title=" & Uri.EscapeDataString(NewBelvalixProject.ProjectName))
            NewBelvalixProject.ProjectWrikeTaskFolder = folder.SelectToken("data[0].id").ToString()
        Catch ex As Exception
            Dim msgwin As New MessageWindow("WrikeCreateFolderErr", "")
            msgwin.ShowDialog()
        End Try
    End Sub

    Private Function WrikeRequest(address As String, method As String, params As String) As JObject
        ' address is appended to the v4 base as it is, so it must start with a slash.
        Dim request = Net.WebRequest.CreateHttp("https://www.wrike.com/api/v4" & address)
        request.Method = method
        request.Headers.Add("Authorization", "Bearer " & Decode(My.Settings.WrikeToken))
        ' An empty params sends no body, as for the GET; otherwise ContentLength and ContentType
        ' are set before the request stream is opened, as HttpWebRequest requires.
        If params <> "" Then
            Dim paramBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(params)
            request.ContentLength = paramBuffer.Length
            request.ContentType = "application/x-www-form-urlencoded"
            Using requestStream = request.GetRequestStream()
                requestStream.Write(paramBuffer, 0, paramBuffer.Length)
            End Using
        End If
        ' GetResponse throws a WebException for an error status, so such failures reach the
        ' caller's Catch without a parse; the reply must be a JSON object, not an array.
        Using response = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
            Return JObject.Parse(reader.ReadToEnd())
        End Using
    End Function

    Private Sub DoRegisterButton_Click(sender As Object, e As RoutedEventArgs) Handles DoRegisterButton.Click
        RegisterID()
    End Sub

    Private Sub AdminButton_Click(sender As Object, e As RoutedEventArgs) Handles AdminButton.Click
        AdminPanel.Visibility = If(AdminPanel.Visibility = Visibility.Visible, Visibility.Collapsed, Visibility.Visible)
    End Sub

    Private Sub LanguageComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles LanguageComboBox.SelectionChanged
        Language = LanguageComboBox.SelectedValue
        My.Settings.Language = Language
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Ticking stores the entered token; unticking clears it once the user confirms.
    ''' </summary>
    Private Sub ActiveWrikeIntegrationCheckBox_Click(sender As Object, e As RoutedEventArgs) Handles ActiveWrikeIntegrationCheckBox.Click
        ' IsChecked already holds the state after the click, so True means just ticked.
        If ActiveWrikeIntegrationCheckBox.IsChecked Then
            My.Settings.WrikeToken = Encode(WrikeTokenTextBox.Text)
        Else
            Dim msgwin As New MessageWindow("WrikeResetToken", "")
            msgwin.ShowDialog()
            If msgwin.Result <> "OK" Then
                ' A refused reset ticks the box again and leaves before Save, so the stored token
                ' is untouched.
                ActiveWrikeIntegrationCheckBox.IsChecked = True
                Exit Sub
            End If
            My.Settings.WrikeToken = ""
        End If
        My.Settings.Save()
    End Sub

    Private Sub NewProjectButton_Click(sender As Object, e As RoutedEventArgs) Handles NewProjectButton.Click
        ' The second argument is "1" only while a project is open.
        Dim msgwin As New MessageWindow("NewProject", If(CurrentProjectFullPath <> "", "1", ""))
        msgwin.ShowDialog()
        If msgwin.Result <> "OK" Then Exit Sub
        Dim newwin As New NewProjectWindow("", CurrentUser.NewUserAccountType)
        If newwin.ShowDialog() <> True Then Exit Sub

        ' Groups are emptied first, so a template that fails to load leaves an empty tree rather
        ' than the previous project's causes.
        ClearNewProjectBelvalixClass()
        FillGroups(Nothing)
        If newwin.ResultTemplatePath <> "" Then
            Try
                ' A template is a saved project file; only its groups are taken, not its name,
                ' owner or history.
                FillGroups(CType(ReadFile(newwin.ResultTemplatePath), NewBelvalixProjectClass).FinalGroupFamilies)
            Catch ex As Exception
                Dim errwin As New MessageWindow("ReadTemplateNOK", "")
                errwin.ShowDialog()
            End Try
        End If
        ' Result comes without the extension: C:\App\Projects\Line3 gives the path
        ' C:\App\Projects\Line3.ish and the name Line3.
        CurrentProjectFullPath = newwin.Result & ".ish"
        CurrentProjectName = IO.Path.GetFileNameWithoutExtension(CurrentProjectFullPath)
        NewBelvalixProject.ProjectName = CurrentProjectName
        NewBelvalixProject.ProjectSubGroup = newwin.ResultProjectSubGroup
        NewBelvalixProject.ProjectOwner = CurrentUser
        NewBelvalixProject.ProjectCreationDate = Today
        ShowProject()
    End Sub

    Private Sub OpenProjectButton_Click(sender As Object, e As RoutedEventArgs) Handles OpenProjectButton.Click
        Dim loadwin As New LoadWindow("", CurrentUser.NewUserAccountType)
        If loadwin.ShowDialog() <> True Then Exit Sub
        Try
            ' The object read replaces the project only if it converts to NewBelvalixProjectClass;
            ' a read or conversion error is shown and leaves the open project as it was.
            NewBelvalixProject = ReadFile(loadwin.Result)
        Catch ex As Exception
            Dim errwin As New MessageWindow("ReadProjectNOK", ex.Message)
            errwin.ShowDialog()
            Exit Sub
        End Try
        ' The families are copied into the shared collections; FinalGroupFamilies keeps pointing
        ' at the file's own collections until the next Save replaces it.
        FillGroups(NewBelvalixProject.FinalGroupFamilies)
        CurrentProjectFullPath = loadwin.Result
        CurrentProjectName = IO.Path.GetFileNameWithoutExtension(CurrentProjectFullPath)
        LogServerOpenFile(CurrentProjectName)
        ShowProject()
    End Sub

    ''' <summary>
    ''' Empties the six groups, then fills them from a project file's groups when one is given.
    ''' </summary>
    Private Sub FillGroups(groups As List(Of Object))
        ' The existing collections are refilled, not replaced, so the trees bound to them in
        ' AddMainNode keep showing them. groups needs at least six entries, and each item in them
        ' is converted to Family.
        For i = 0 To 5
            GroupFamilies(i).Clear()
            If groups IsNot Nothing Then
                For Each fam As Family In groups(i)
                    GroupFamilies(i).Add(fam)
                Next
            End If
        Next
    End Sub

    Private Sub ShowProject()
        StackPanel0.IsEnabled = True
        FishHead.Content = CurrentProjectName
        RefreshTasks()
        CreateListof5Why()
    End Sub

    Private Sub ProjectInfoButton_Click(sender As Object, e As RoutedEventArgs) Handles ProjectInfoButton.Click
        Dim infowin As New ProjectInfoWindow("", "")
        infowin.ShowDialog()
    End Sub

    Private Sub TipsButton_Click(sender As Object, e As RoutedEventArgs) Handles TipsButton.Click
        Dim tipswin As New TipsWindow
        tipswin.ShowDialog()
    End Sub

    Private Sub ExportExcelButton_Click(sender As Object, e As RoutedEventArgs) Handles ExportExcelButton.Click
        Dim msgwin As New MessageWindow("ExportExcel", "")
        msgwin.ShowDialog()
        If msgwin.Result = "OK" Then ExportXls(TasksDataGrid)
    End Sub

    ''' <summary>
    ''' Rebuilds the task list: each cause followed by its sub-causes, in group order.
    ''' </summary>
    Private Sub RefreshTasks()
        ' A group holding A (with a1 and a2) and then B gives A, a1, a2, B. A new list is given as
        ' ItemsSource each time, so the grid shows it at once.
        Dim rows As New List(Of Object)
        For Each group In GroupFamilies
            For Each fam In group
                rows.Add(fam)
                rows.AddRange(fam.Members)
            Next
        Next
        TasksDataGrid.ItemsSource = rows
    End Sub

    ''' <summary>
    ''' Names and marks change in place, so the trees and the list read them again whenever a tab
    ''' is chosen.
    ''' </summary>
    Private Sub MainTabControl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles MainTabControl.SelectionChanged
        ' SelectionChanged bubbles up from selectors inside the tabs, such as a DataGrid or
        ' ComboBox; only a change raised by the tab control itself goes on.
        If e.Source IsNot MainTabControl Then Exit Sub
        RefreshTasks()
        For Each tree In IshikawaTrees
            tree.Items.Refresh()
        Next
    End Sub

    Private Function NextTag() As Integer
        ' Every tag in use, causes and sub-causes of all groups; the next is one more than the
        ' largest: tags 1, 2 and 5 give 6, and no nodes give 1. A removed node's tag comes back if
        ' it was the largest.
        Dim tags = GroupFamilies.SelectMany(Function(group) group).SelectMany(Function(fam) fam.Members.Select(Function(memb) memb.Tag).Append(fam.Tag))
        Return If(tags.Any(), tags.Max() + 1, 1)
    End Function

    Private Sub AddCauseButton_Click(sender As Object, e As RoutedEventArgs)
        ' sender.Tag is read late-bound and holds the group index set in AddMainNode.
        AddCause(sender.Tag)
    End Sub

    Private Sub AddSubCauseButton_Click(sender As Object, e As RoutedEventArgs)
        AddSubCause(sender.DataContext)
    End Sub

    Private Sub AddCause(index As Integer)
        ' NewNode is set before the add so the name box made for it can find it and take the
        ' focus. NodeLevel is "0" for a cause and "1" for a sub-cause.
        NewNode = New Family With {.CategoryName = MainNodeNames(index), .NodeLevel = "0", .Tag = NextTag()}
        GroupFamilies(index).Add(NewNode)
        RefreshTasks()
    End Sub

    Private Sub AddSubCause(fam As Family)
        ' The sub-cause takes its parent's CategoryName, so it names the same group.
        NewNode = New FamilyMember With {.CategoryName = fam.CategoryName, .NodeLevel = "1", .Tag = NextTag()}
        fam.Members.Add(NewNode)
        RefreshTasks()
    End Sub

    Private Sub RemoveNodeButton_Click(sender As Object, e As RoutedEventArgs)
        Dim node As Object = sender.DataContext
        Dim msgwin As New MessageWindow("RemoveMainNode", node.Name)
        msgwin.ShowDialog()
        If msgwin.Result <> "OK" Then Exit Sub
        ' The node's place is unknown, so every group and every cause is tried; TryCast gives
        ' Nothing for the other kind, which Remove does not find. A removed cause takes its
        ' sub-causes with it.
        For Each group In GroupFamilies
            group.Remove(TryCast(node, Family))
            For Each fam In group
                fam.Members.Remove(TryCast(node, FamilyMember))
            Next
        Next
        RefreshTasks()
    End Sub

    Private Sub NodeNameTextBox_Loaded(sender As Object, e As RoutedEventArgs)
        ' Loaded runs for each name box as it is shown, and again when it is shown anew; only the
        ' box of the node just added takes the focus, and clearing NewNode keeps later loads from
        ' taking it.
        If NewNode IsNot Nothing AndAlso sender.DataContext Is NewNode Then
            NewNode = Nothing
            sender.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter pressed twice in a row in a name box adds another item at the same level, as its "+" does.
    ''' </summary>
    Private Sub NodeNameTextBox_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' Enter in box A sets EnterBox to A; a second Enter in A adds a node and clears it. Any
        ' other key clears it, and Enter in box B after A just makes B the box waiting.
        If e.Key <> Key.Enter OrElse EnterBox IsNot sender Then
            EnterBox = If(e.Key = Key.Enter, sender, Nothing)
        Else
            EnterBox = Nothing
            Dim node As Object = sender.DataContext
            If TypeOf node Is Family Then
                ' FindIndex gives the group holding this cause, so the new one joins the same
                ' group.
                AddCause(GroupFamilies.FindIndex(Function(group) group.Contains(node)))
            Else
                AddSubCause(ParentFamily(node))
            End If
        End If
    End Sub

    Private Function ParentFamily(member As FamilyMember) As Family
        ' Searches every group's causes; First throws when no cause holds the member.
        Return GroupFamilies.SelectMany(Function(group) group).First(Function(fam) fam.Members.Contains(member))
    End Function

    ''' <summary>
    ''' A double-click on the fish head makes the tree font one point smaller, a click on the tail
    ''' one point larger; the size is kept in MainNodeFontSize.
    ''' </summary>
    Private Sub FishHead_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles FishHead.MouseDoubleClick
        ChangeFontSize(-1)
    End Sub

    Private Sub FishTail_Click(sender As Object, e As RoutedEventArgs) Handles FishTail.Click
        ChangeFontSize(1)
    End Sub

    Private Sub ChangeFontSize(change As Double)
        ' The size never goes below 1: at 1, a step of -1 is ignored.
        If My.Settings.MainNodeFontSize + change < 1 Then Exit Sub
        My.Settings.MainNodeFontSize += change
        My.Settings.Save()
        Resources("NodeFontSize") = My.Settings.MainNodeFontSize
        If CurrentProjectFullPath <> "" Then CreateListof5Why()
    End Sub

    ''' <summary>
    ''' Opens the cause editor for the row, with the arguments the 5Why Edit button passes.
    ''' </summary>
    Private Sub TasksDataGrid_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles TasksDataGrid.MouseDoubleClick
        Dim node As Object = TasksDataGrid.SelectedItem
        If node Is Nothing Then Exit Sub
        ' For a cause, causeName is its own name and subName stays empty; for a sub-cause,
        ' causeName is its parent's name and subName its own.
        Dim causeName As String = node.Name
        Dim subName As String = ""
        If TypeOf node Is FamilyMember Then
            causeName = ParentFamily(node).Name
            subName = node.Name
        End If
        Dim editor As New DataPanelWindow("TasksDataGrid", node.CategoryName, node.Tag, causeName, subName, node.Weight, node.Action,
                                          node.CorrectiveAction, node.StartDate, node.CaImplementedDate, node.CloseDate, node.Owner, node.Status,
                                          node.Mark, node.Priority, node.WhyList, node.CaDescription, node.CaResponsible, node.CauseMechanism, node.CauseMechanismImage)
        ' The list and 5Why view are rebuilt only when the editor returns True.
        If editor.ShowDialog() = True Then
            RefreshTasks()
            CreateListof5Why()
        End If
    End Sub
End Class
