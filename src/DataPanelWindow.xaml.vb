' Edits one cause item of the analysis tree in a modal dialog. The constructor copies the item's
' values into the data, corrective action, five-why and mechanism tabs. Finish editing writes them
' back to the Family or member in MainWindow.GroupFamilies whose Tag equals the stored Tag_.
' Pop-up calendars fill the date text blocks and refuse a start date that falls after the finish
' date, and double-clicking a date text clears it. The mechanism tab copies a chosen picture into
' the project's picture folder and keeps only its generated name. The Wrike tab loads contacts
' from the Wrike REST API each time it is opened, then posts a new task into the project's Wrike
' folder for the chosen contact.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports Newtonsoft.Json


Public Class DataPanelWindow
    ''' <summary>
    ''' Only a Finish editing that passes its check sets this to "OK", together with DialogResult
    ''' True. Nothing else in this class writes it.
    ''' </summary>
    Public Result As String
    ''' <summary>
    ''' Tag of the tree item being edited. The save loop and the picture delete both find the Family
    ''' or member to change by comparing against it.
    ''' </summary>
    Dim Tag_ As Int32
    ''' <summary>
    ''' WrikeGetContacts fills this in the same order as the Wrike owner combo box items. Each entry
    ''' holds the contact's id with its JSON quotes kept, the avatar URL and the display name, used
    ''' for the avatar lookup and owner preselection.
    ''' </summary>
    Public WrikeContactList As New List(Of WrikeContactClass)

    Public Sub New(SenderName As String, NodeTypee As String _
    , Tag As Int32, Name As String, SubName As String _
    , Weight As String, Action As String, CorrectiveAction As String _
    , Startdate As Date, CaImplementedDate As Date, CloseDate As Date _
    , Owner As String, Status As String, Mark As String _
    , Priority As String, FiveWhyList As List(Of String) _
    , CaDescription As String, CaResponsible As String _
    , CauseMechDescription As String, CauseMechImg As String)
        ' Each argument is shown in its matching control. Any exception is caught and reported in
        ' the general error dialog, and the controls after the failing step stay as designed. One
        ' example is a FiveWhyList with fewer than five entries.
        Try

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Dim MainWindow As MainWindow = DirectCast(Application.Current.Windows(0), MainWindow)
            ' SenderName is stored on the root element so that Finish editing can later tell
            ' whether the dialog was opened from the five-why edit button.
            Me.DataPanelWindow.Tag = SenderName

            ' Add items to ComboBox.
            For i = 1 To 20
                ' The corrective action list gets the fixed entries "Action : 1" to "Action : 20",
                ' and the weight list below gets the numbers 1 to 5.
                EditCorrectiveAction.Items.Add("Action : " & i)
            Next
            For i = 1 To 5
                EditWeight.Items.Add(i)
            Next
            'ADD USERS LIST TO COMBOBOX
            EditOwner.ItemsSource = MainWindow.ListOfUsers

            ' Orders the owner choices by NewUserSurname, ascending.
            Dim sort = New System.ComponentModel.SortDescription("NewUserSurname", System.ComponentModel.ListSortDirection.Ascending)
            EditOwner.Items.SortDescriptions.Add(sort)

            CaEditOwner.ItemsSource = MainWindow.ListOfUsers
            'Fill fields by data comming from Users works at TreeView
            NodeType.Text = NodeTypee
            EditName.Text = Name
            EditSubName.Text = SubName 'Fill 5Why tab field
            ' With no sub-name, the sub-node image is cleared.
            If EditSubName.Text = "" Then ImageSubNode.Source = Nothing

            ' A Date argument of Nothing means "no date" and is shown as empty text. Otherwise the
            ' date is formatted with My.Settings.DateFormat, the same format the calendar handlers
            ' write and that Date.Parse and the save read back.
            If Startdate = Nothing Then Calendar1TextBlock.Text = ""
            If Startdate <> Nothing Then Calendar1TextBlock.Text = Format$(Startdate, My.Settings.DateFormat)

            If CloseDate = Nothing Then Calendar2TextBlock.Text = ""
            If CloseDate <> Nothing Then Calendar2TextBlock.Text = Format$(CloseDate, My.Settings.DateFormat)

            'True Name and Surname is owner user after leaving Belvalix
            If MainWindow.ListOfUsers.Where(Function(cust) cust.NewUserNameAndSurname = Owner).Count = 0 Then
                ' An owner name not found in ListOfUsers by NewUserNameAndSurname is shown blank.
                ' Saving without choosing a user then writes an empty owner to the item.
                EditOwner.Text = ""
            Else EditOwner.Text = Owner 'This is one user
            End If

            EditStatus.Text = Status

            EditCorrectiveAction.Text = CorrectiveAction

            EditPriority.Content = Priority

            EditWeight.Text = Weight

            ' A Mark other than the three known texts leaves every cause-type box unchecked, and
            ' the save turns that into an empty Mark.
            Select Case Mark
                Case "Root Cause"
                    EditCauseTypeR.IsChecked = True
                Case "Escape Point"
                    EditCauseTypeE.IsChecked = True
                Case "Systemic Issue"
                    EditCauseTypeS.IsChecked = True
            End Select

            EditAction.Text = Action

            Tag_ = Tag

            ' Picks the priority picture: High shows Status3, Normal Status2 and Low Status1. Any
            ' other value leaves the image as it is.
            Select Case Priority
                Case "High"
                    Dim ImageStatus As New BitmapImage(New Uri("pack://application:,,,/Images/Status3.jpg"))
                    ImagePriority.Source = ImageStatus
                Case "Normal"
                    Dim ImageStatus As New BitmapImage(New Uri("pack://application:,,,/Images/Status2.jpg"))
                    ImagePriority.Source = ImageStatus
                Case "Low"
                    Dim ImageStatus As New BitmapImage(New Uri("pack://application:,,,/Images/Status1.jpg"))
                    ImagePriority.Source = ImageStatus
            End Select

            'True Name and Surname is owner user after leaving Belvalix
            If MainWindow.ListOfUsers.Where(Function(cust) cust.NewUserNameAndSurname = CaResponsible).Count = 0 Then
                ' The corrective action responsible follows the same blanking rule as the owner.
                CaEditOwner.Text = ""
            Else CaEditOwner.Text = CaResponsible 'This is one user
            End If

            CaActionTextBox.Text = CaDescription
            If CaImplementedDate = Nothing Then CaCalendarTextBlock.Text = ""
            If CaImplementedDate <> Nothing Then CaCalendarTextBlock.Text = Format$(CaImplementedDate, My.Settings.DateFormat)

            CauseMechImageNameLabel.Content = CauseMechImg
            CauseMechActionTextBox.Text = CauseMechDescription

            ' Entries 0 to 4 of FiveWhyList map, in order, to the five why boxes.
            Why1TextBox.Text = FiveWhyList.Item(0)
            Why2TextBox.Text = FiveWhyList.Item(1)
            Why3TextBox.Text = FiveWhyList.Item(2)
            Why4TextBox.Text = FiveWhyList.Item(3)
            Why5TextBox.Text = FiveWhyList.Item(4)
            ' Labels are set last, in the language chosen on the main window.
            Languages()

            'This is only for the user who registred in project
            'Hide Wrike tab if project without wrike integration
            If Not MainWindow.ActiveWrikeIntegrationCheckBox.IsChecked Then WrikeTab.Visibility = Visibility.Collapsed

            'If project is created without wrike integration
            'Push wrike buttons if current user isn't a project owner and project user with Wrike access right
            If MainWindow.NewBelvalixProject.ProjectWrikeTaskFolder <> "" Then
                ' The folder id is shown when the project has one. Without it, the create-task
                ' button is disabled and greyed, because the task URL is built on that folder.
                WrikeDirNumberLabel.Content = MainWindow.NewBelvalixProject.ProjectWrikeTaskFolder

            ElseIf MainWindow.NewBelvalixProject.ProjectWrikeTaskFolder = "" Then
                WrikeCreateTaskButton.IsEnabled = False
                WrikeCreateTaskButton.Foreground = New SolidColorBrush(Colors.Silver)

            End If

            ' Tasks may be created by the project owner or by a user listed in ProjectUsers with
            ' the same Windows login. Anyone else gets the button disabled, even when a folder is
            ' set.
            Dim CurrentUserWithWrikeAccess = MainWindow.NewBelvalixProject.ProjectUsers.Where(Function(d) d.NewWinLogin = MainWindow.CurrentUser.NewWinLogin)
            If (MainWindow.CurrentUser.NewWinLogin <> MainWindow.NewBelvalixProject.ProjectOwner.NewWinLogin And CurrentUserWithWrikeAccess.Count = 0) Then
                WrikeCreateTaskButton.IsEnabled = False
                WrikeCreateTaskButton.Foreground = New SolidColorBrush(Colors.Silver)

            End If

        Catch ex As Exception
            ' Errors from any step above end construction early and are shown with their message.
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Finish editing. A Closed status with no finish date shows a message and keeps the dialog
    ''' open with nothing written.
    ''' </summary>
    Private Sub MessageButtonL_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonL.Click
        Try
            If Calendar2TextBlock.Text = "" And EditStatus.Text = "Closed" Then
                Dim MyDialog As New MessageWindow("DataPanelWindowMsg1", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If
            'update new data to collection
            Me.DialogResult = True
            Result = "OK"
            ' Searches every group for a Family with a matching Tag, then that family's members.
            ' The first match is updated and the Sub exits, so no later item with the same Tag is
            ' touched.
            For Each obj In MainWindow.GroupFamilies
                For Each MyFamily As Family In obj
                    If Tag_ = MyFamily.Tag Then
                        ' Dates go back into the item by implicit conversion of the formatted text
                        ' to Date. An emptied text, for example after a double-click, stores
                        ' Nothing.
                        If Calendar1TextBlock.Text = "" Then MyFamily.StartDate = Nothing
                        If Calendar1TextBlock.Text <> "" Then MyFamily.StartDate = Calendar1TextBlock.Text
                        If Calendar2TextBlock.Text = "" Then MyFamily.CloseDate = Nothing
                        If Calendar2TextBlock.Text <> "" Then MyFamily.CloseDate = Calendar2TextBlock.Text
                        MyFamily.Owner = EditOwner.Text
                        MyFamily.Status = EditStatus.Text
                        MyFamily.CorrectiveAction = EditCorrectiveAction.Text
                        MyFamily.Priority = EditPriority.Content
                        MyFamily.Weight = EditWeight.Text
                        ' The Checked handlers keep at most one of the three boxes checked, so at
                        ' most one of these assignments runs.
                        If EditCauseTypeR.IsChecked = True Then
                            MyFamily.Mark = "Root Cause"
                        End If
                        If EditCauseTypeE.IsChecked = True Then
                            MyFamily.Mark = "Escape Point"
                        End If
                        If EditCauseTypeS.IsChecked = True Then
                            MyFamily.Mark = "Systemic Issue"
                        End If

                        'Little hack for changing causetype
                        If EditCauseTypeR.IsChecked <> True And EditCauseTypeE.IsChecked <> True And EditCauseTypeS.IsChecked <> True Then
                            MyFamily.Mark = ""
                        End If

                        MyFamily.Action = EditAction.Text
                        MyFamily.CaDescription = CaActionTextBox.Text
                        MyFamily.CaResponsible = CaEditOwner.Text
                        If CaCalendarTextBlock.Text = "" Then MyFamily.CaImplementedDate = Nothing
                        If CaCalendarTextBlock.Text <> "" Then MyFamily.CaImplementedDate = CaCalendarTextBlock.Text
                        ' The picture name is taken from the label. The add and delete buttons set
                        ' it, and opening the mechanism tab blanks it when the file is missing.
                        MyFamily.CauseMechanismImage = CauseMechImageNameLabel.Content
                        MyFamily.CauseMechanism = CauseMechActionTextBox.Text
                        ' The why boxes overwrite entries 0 to 4 of WhyList in place, so the
                        ' item's list must already hold five entries.
                        MyFamily.WhyList.Item(0) = Why1TextBox.Text
                        MyFamily.WhyList.Item(1) = Why2TextBox.Text
                        MyFamily.WhyList.Item(2) = Why3TextBox.Text
                        MyFamily.WhyList.Item(3) = Why4TextBox.Text
                        MyFamily.WhyList.Item(4) = Why5TextBox.Text
                        ' CreateListof5Why runs only when the dialog was opened with SenderName
                        ' "FiveWhyEditButton", and only after all fields are written.
                        If Me.DataPanelWindow.Tag = "FiveWhyEditButton" Then CreateListof5Why()
                        Exit Sub
                    End If
                    For Each Memb In MyFamily.Members
                        ' A member with a matching Tag gets the same field-by-field copy as a
                        ' family, reached only when its own family's Tag did not match.
                        If Tag_ = Memb.Tag Then
                            If Calendar1TextBlock.Text = "" Then Memb.StartDate = Nothing
                            If Calendar1TextBlock.Text <> "" Then Memb.StartDate = Calendar1TextBlock.Text
                            If Calendar2TextBlock.Text = "" Then Memb.CloseDate = Nothing
                            If Calendar2TextBlock.Text <> "" Then Memb.CloseDate = Calendar2TextBlock.Text
                            Memb.Owner = EditOwner.Text
                            Memb.Status = EditStatus.Text
                            Memb.CorrectiveAction = EditCorrectiveAction.Text
                            Memb.Priority = EditPriority.Content
                            Memb.Weight = EditWeight.Text
                            If EditCauseTypeR.IsChecked = True Then
                                Memb.Mark = "Root Cause"
                            End If
                            If EditCauseTypeE.IsChecked = True Then
                                Memb.Mark = "Escape Point"
                            End If
                            If EditCauseTypeS.IsChecked = True Then
                                Memb.Mark = "Systemic Issue"
                            End If

                            'Little hack for changing causetype
                            If EditCauseTypeR.IsChecked <> True And EditCauseTypeE.IsChecked <> True And EditCauseTypeS.IsChecked <> True Then
                                Memb.Mark = ""
                            End If

                            Memb.Action = EditAction.Text
                            Memb.CaDescription = CaActionTextBox.Text
                            Memb.CaResponsible = CaEditOwner.Text
                            If CaCalendarTextBlock.Text = "" Then Memb.CaImplementedDate = Nothing
                            If CaCalendarTextBlock.Text <> "" Then Memb.CaImplementedDate = CaCalendarTextBlock.Text
                            Memb.CauseMechanismImage = CauseMechImageNameLabel.Content
                            Memb.CauseMechanism = CauseMechActionTextBox.Text
                            Memb.WhyList.Item(0) = Why1TextBox.Text
                            Memb.WhyList.Item(1) = Why2TextBox.Text
                            Memb.WhyList.Item(2) = Why3TextBox.Text
                            Memb.WhyList.Item(3) = Why4TextBox.Text
                            Memb.WhyList.Item(4) = Why5TextBox.Text
                            If Me.DataPanelWindow.Tag = "FiveWhyEditButton" Then CreateListof5Why()
                            Exit Sub

                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()
        End Try
    End Sub
    Private Sub MessageButtonR_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonR.Click
        ' Cancel and the close button only set DialogResult False. The item keeps its values and
        ' Result keeps its default, though a picture already copied or deleted stays so.
        Me.DialogResult = False
    End Sub

    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' While the left button is held, DragMove lets the user move the window by dragging this
    ''' element.
    ''' </summary>
    Private Sub Header_MouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            Me.DragMove()
        End If
    End Sub

    ''' <summary>
    ''' Opening the start calendar hides the finish calendar, so only one of the pair is open at a
    ''' time. Unchecking hides only its own calendar.
    ''' </summary>
    Private Sub Calendar1ButtonChecked()
        calendar1.Visibility = Visibility.Visible
        calendar2.Visibility = Visibility.Hidden
    End Sub

    Private Sub Calendar1ButtonUnChecked()
        calendar1.Visibility = Visibility.Hidden
    End Sub

    Private Sub Calendar2ButtonChecked()
        calendar2.Visibility = Visibility.Visible
        calendar1.Visibility = Visibility.Hidden
    End Sub

    Private Sub Calendar2ButtonUnChecked()
        calendar2.Visibility = Visibility.Hidden
    End Sub
    Private Sub CaCalendarButtonChecked()
        ' The corrective action calendar has no partner to hide.
        CaCalendar1.Visibility = Visibility.Visible
    End Sub

    Private Sub CaCalendarButtonUnChecked()
        CaCalendar1.Visibility = Visibility.Hidden
    End Sub
    Private Sub Calendar1TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Calendar1TextBlock.MouseDown
        ' A double-click clears the start date, which Finish editing then saves as Nothing.
        If e.ClickCount = 2 Then
            Calendar1TextBlock.Text = ""
        End If
    End Sub

    Private Sub Calendar2TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles Calendar2TextBlock.MouseDown
        If e.ClickCount = 2 Then
            Calendar2TextBlock.Text = ""
        End If
    End Sub

    Private Sub CaCalendarTextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles CaCalendarTextBlock.MouseDown
        If e.ClickCount = 2 Then
            CaCalendarTextBlock.Text = ""
        End If
    End Sub


    Private Sub calendar1_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles calendar1.SelectedDatesChanged
        ' A start date is accepted only if it is not after the finish date already shown. For
        ' example, with a finish on day 10 of a month, picking day 12 of that month shows DatesNOK
        ' and exits, leaving the text and the open calendar unchanged.
        If Calendar2TextBlock.Text <> "" Then
            Dim date2 As Date = Date.Parse(Calendar2TextBlock.Text)
            Dim date1 As Date = calendar1.SelectedDate.Value
            If date2 < date1 Then
                Dim MyDialog As New MessageWindow("DatesNOK", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If
        End If
        ' On acceptance, the date is formatted, the calendar is hidden and its toggle button is
        ' unchecked, so the button state stays in line with visibility.
        Calendar1TextBlock.Text = Format$(calendar1.SelectedDate, My.Settings.DateFormat)
        calendar1.Visibility = Visibility.Hidden
        Calendar1Button.IsChecked = False
    End Sub

    Private Sub calendar2_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles calendar2.SelectedDatesChanged
        ' The finish date must not be before the start date. Equal dates pass this check and the
        ' start-date check.
        If Calendar1TextBlock.Text <> "" Then
            Dim date1 As Date = Date.Parse(Calendar1TextBlock.Text)


            If calendar2.SelectedDate.Value < date1 Then
                Dim MyDialog As New MessageWindow("DatesNOK", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If
        End If
        Calendar2TextBlock.Text = Format$(calendar2.SelectedDate, My.Settings.DateFormat)
        calendar2.Visibility = Visibility.Hidden
        Calendar2Button.IsChecked = False
    End Sub
    Private Sub CaCalendar1_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles CaCalendar1.SelectedDatesChanged
        ' The implementation date is taken without any ordering check against the other dates.
        CaCalendarTextBlock.Text = Format$(CaCalendar1.SelectedDate, My.Settings.DateFormat)
        CaCalendar1.Visibility = Visibility.Hidden
        CaCalendarButton.IsChecked = False
    End Sub

    Private Sub WrikeCalendar1ButtonChecked()
        ' The Wrike calendars follow the same toggle pattern, but opening one does not hide the
        ' other.
        Wrikecalendar1.Visibility = Visibility.Visible
    End Sub

    Private Sub WrikeCalendar1ButtonUnChecked()
        Wrikecalendar1.Visibility = Visibility.Hidden
    End Sub

    Private Sub WrikeCalendar2ButtonChecked()
        Wrikecalendar2.Visibility = Visibility.Visible
    End Sub

    Private Sub WrikeCalendar2ButtonUnChecked()
        Wrikecalendar2.Visibility = Visibility.Hidden
    End Sub
    Private Sub WrikeCalendar1TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles WrikeCalendar1TextBlock.MouseDown
        ' A double-click clears the Wrike date, and the create-task button then refuses to send
        ' until it is filled again.
        If e.ClickCount = 2 Then
            WrikeCalendar1TextBlock.Text = ""
        End If
    End Sub

    Private Sub WrikeCalendar2TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles WrikeCalendar2TextBlock.MouseDown
        If e.ClickCount = 2 Then
            WrikeCalendar2TextBlock.Text = ""
        End If
    End Sub

    Private Sub Wrikecalendar1_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles Wrikecalendar1.SelectedDatesChanged
        ' The Wrike start and due dates follow the same ordering rule as the start and finish
        ' dates on the data tab.
        If WrikeCalendar2TextBlock.Text <> "" Then
            Dim date2 As Date = Date.Parse(WrikeCalendar2TextBlock.Text)
            Dim date1 As Date = Wrikecalendar1.SelectedDate.Value
            If date2 < date1 Then
                Dim MyDialog As New MessageWindow("DatesNOK", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If
        End If
        WrikeCalendar1TextBlock.Text = Format$(Wrikecalendar1.SelectedDate, My.Settings.DateFormat)
        Wrikecalendar1.Visibility = Visibility.Hidden
        WrikeCalendar1Button.IsChecked = False
    End Sub

    Private Sub Wrikecalendar2_SelectedDatesChanged(sender As Object, e As SelectionChangedEventArgs) Handles Wrikecalendar2.SelectedDatesChanged
        If WrikeCalendar1TextBlock.Text <> "" Then
            Dim date1 As Date = Date.Parse(WrikeCalendar1TextBlock.Text)

            If Wrikecalendar2.SelectedDate.Value < date1 Then
                Dim MyDialog As New MessageWindow("DatesNOK", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If
        End If
        WrikeCalendar2TextBlock.Text = Format$(Wrikecalendar2.SelectedDate, My.Settings.DateFormat)
        Wrikecalendar2.Visibility = Visibility.Hidden
        WrikeCalendar2Button.IsChecked = False
    End Sub

    Private Sub EditPriority_Click(sender As Object, e As RoutedEventArgs) Handles EditPriority.Click
        Try
            ' The priority picture is cleared first, so content outside the four cases ends with
            ' no picture.
            Dim ImageStatus As New BitmapImage
            ImagePriority.Source = ImageStatus
            ' Each click moves the priority one step: empty to Low, Low to Normal, Normal to High,
            ' High back to empty. For example, a click while "Normal" is shown sets "High" and the
            ' Status3 picture.
            Select Case sender.content
                Case ""
                    sender.content = "Low"
                    Dim ImageStatus2 As New BitmapImage(New Uri("pack://application:,,,/Images/Status1.jpg"))
                    ImagePriority.Source = ImageStatus2
                Case "Low"
                    sender.content = "Normal"
                    Dim ImageStatus3 As New BitmapImage(New Uri("pack://application:,,,/Images/Status2.jpg"))
                    ImagePriority.Source = ImageStatus3
                Case "Normal"
                    sender.content = "High"
                    Dim ImageStatus4 As New BitmapImage(New Uri("pack://application:,,,/Images/Status3.jpg"))
                    ImagePriority.Source = ImageStatus4
                Case "High"
                    sender.content = ""
                    ImagePriority.Source = Nothing
            End Select
        Catch ex As Exception
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()
        End Try
    End Sub

    Private Sub EditCauseTypeR_Checked(sender As Object, e As RoutedEventArgs) Handles EditCauseTypeR.Checked
        ' The three cause-type boxes act like radio buttons that can also all be empty: checking
        ' one unchecks the other two, and unchecking one checks nothing.
        EditCauseTypeE.IsChecked = False
        EditCauseTypeS.IsChecked = False
    End Sub
    Private Sub EditCauseTypeE_Checked(sender As Object, e As RoutedEventArgs) Handles EditCauseTypeE.Checked
        EditCauseTypeR.IsChecked = False
        EditCauseTypeS.IsChecked = False
    End Sub

    Private Sub EditCauseTypeS_Checked(sender As Object, e As RoutedEventArgs) Handles EditCauseTypeS.Checked
        EditCauseTypeR.IsChecked = False
        EditCauseTypeE.IsChecked = False
    End Sub

    Sub Languages()

        ' The value "pol" gets the Polish texts and exits. Any other value falls through to the
        ' English texts below, so both branches must set the same controls to switch cleanly.
        If MainWindow.Language = "pol" Then

            MainTitle.Content = "Edycja danych analizy potencjalnej przyczyny"
            CathegoryTitle.Content = "Kategoria przyczyny :"
            CauseTitle.Content = "Przyczyna"
            StartDateTitle.Content = "Data rozpoczęcia :"
            FinishDateTitle.Content = "Data zakończenia :"
            OwnerTitle.Content = "Właściciel :"
            ActionStatusTitle.Content = "Status Akcji:"
            PriorityTitle.Content = "Priorytet :"
            WeightTitle.Content = "Waga :"
            DescriptTitle.Content = "Działanie zmierzające do potwierdzenia / odrzucenia przyczyny"
            ActionNoTitle.Content = "Numer PCA :"

            MessageButtonL.Content = "Zakończ edycję"
            MessageButtonR.Content = "Anuluj"

            DataTab.Header = "Dane"

            CaDateTitle.Content = "Data wdrożenia PCA :"
            CaOwnerTitle.Content = "Właściciel :"
            CaDescriptTitle.Content = "Szczegółowy opis działania korygującego"

            Why1Title.Content = "Dlaczego powyższa przyczyna się wydarzyła ?"
            Why2Title.Content = "Dlaczego ?"
            Why3Title.Content = "Dlaczego ?"
            Why4Title.Content = "Dlaczego ?"
            Why5Title.Content = "Dlaczego ?"

            WrikeMainTitle.Content = "Wysyłanie zadania do programu Wrike"
            WrikeOwnerTitle.Content = "Właściciel :"
            WrikeStartDateTitle.Content = "Data rozpoczęcia :"
            WrikeFinishDateTitle.Content = "Planowana data zakończenia :"
            WrikeTaskDescriptTitle.Content = "Wyznaczone zadanie do realizacji"
            WrikeCreateTaskButton.Content = "Utwórz zadanie we Wrike"

            PasteButton.ToolTip = "Wklej skopiowane wcześniej dane"
            ClearButton.ToolTip = "Wyczyść wszystkie pola 5Why"

            RootCauseMechanismTab.Header = "Mechanizm"
            AddMechImageTextBlock.Text = "Dodaj zdjęcie ukazujące mechanizm problemu"
            RemoveMechImageTextBlock.Text = "Usuń zdjęcie"
            CauseMechDescrLabel.Content = "Opis"
            CauseMechImageLabel.Content = "Nazwa zdjęcia :"
            CauseMechDescriptTitle.Content = "Szczegółowy opis mechanizmu przyczyny podstawowej"

            Exit Sub
        End If


        MainTitle.Content = "Edit the potential cause panel"
        CathegoryTitle.Content = "Category of cause :"
        CauseTitle.Content = "Cause"
        StartDateTitle.Content = "Start Date :"
        FinishDateTitle.Content = "Finish Date :"
        OwnerTitle.Content = "Owner :"
        ActionStatusTitle.Content = "Action status:"
        PriorityTitle.Content = "Priority :"
        WeightTitle.Content = "Weight :"
        DescriptTitle.Content = "Action to confirm / reject the cause"
        ActionNoTitle.Content = "PCA number :"

        MessageButtonL.Content = "Finish editing"
        MessageButtonR.Content = "Cancel"

        DataTab.Header = "Data"

        CaDateTitle.Content = "PCA implementation date :"
        CaOwnerTitle.Content = "Owner :"
        CaDescriptTitle.Content = "Detailed permanent corrective action description"

        Why1Title.Content = "Why the above rootcause happened ?"
        Why2Title.Content = "Why ?"
        Why3Title.Content = "Why ?"
        Why4Title.Content = "Why ?"
        Why5Title.Content = "Why ?"

        WrikeMainTitle.Content = "Sending task to Wrike application"
        WrikeOwnerTitle.Content = "Owner :"
        WrikeStartDateTitle.Content = "Start Date :"
        WrikeFinishDateTitle.Content = "Due Date :"
        WrikeTaskDescriptTitle.Content = "Define task to do"
        WrikeCreateTaskButton.Content = "Create task in Wrike"

        PasteButton.ToolTip = "Paste previously copied data"
        ClearButton.ToolTip = "Clear all 5Why fields"


        RootCauseMechanismTab.Header = "Mechanism"
        AddMechImageTextBlock.Text = "Add a picture showing the mechanism of the problem"
        RemoveMechImageTextBlock.Text = "Delete picture"
        CauseMechDescrLabel.Content = "Description"
        CauseMechImageLabel.Content = "Piture name :"
        CauseMechDescriptTitle.Content = "Detailed description of the root cause mechanism"

    End Sub

    Private Sub WrikeCreateTaskButton_Click(sender As Object, e As RoutedEventArgs) Handles WrikeCreateTaskButton.Click
        ' Sending needs a chosen contact, a non-blank cause name and both Wrike dates.
        If WrikeEditOwnerComboBox.SelectedItem Is Nothing Then Exit Sub
        If Trim(EditName.Text) = "" Then Exit Sub
        ' The item Tag holds the contact id serialized with its JSON quote marks; Replace strips
        ' them. For example, a tag written as "X1" with quotes becomes X1.
        Dim UserId As String = CType(WrikeEditOwnerComboBox.SelectedItem, ComboBoxItem).Tag.ToString.Replace("""", "")

        If WrikeCalendar1TextBlock.Text = "" Or WrikeCalendar2TextBlock.Text = "" Then
            Dim MyDialog As New MessageWindow("WrikeTaskMessage1", "")
            MyDialog.ShowDialog()
            Exit Sub
        End If
        If UserId = "" Then Exit Sub

        ' WrikeCreateTask is an Async Sub, so this handler returns before the request ends. Its
        ' outcome is reported only through its own dialogs.
        WrikeCreateTask(UserId)
    End Sub

    Private Sub WrikeEditOwnerComboBox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles WrikeEditOwnerComboBox.SelectionChanged
        Try
            ' The contact is found by the item Tag, which matches because both Tag and id keep
            ' their JSON quotes. No selection, no match or a duplicate id throws inside the Try,
            ' for example while Items.Clear runs during a reload, and the avatar stays unchanged.
            Dim SelectedOwner = WrikeEditOwnerComboBox.SelectedItem

            Dim Avatar = (From x In WrikeContactList
                          Where x.id = SelectedOwner.tag).SingleOrDefault
            Dim AvatarPath = Avatar.path
            ' An empty avatar URL keeps whatever picture was shown before.
            If AvatarPath <> "" Then
                Dim WrikeAvatar As New BitmapImage(New Uri(AvatarPath))
                WrikeAvatarImage.ImageSource = WrikeAvatar
            End If
        Catch ex As Exception
            'Exit no avatar
        End Try
    End Sub

    Private Sub ClearButton_Click(sender As Object, e As RoutedEventArgs) Handles ClearButton.Click
        ' The why boxes are emptied only when the confirmation dialog returns "OK".
        Dim MyDialog As New MessageWindow("DataPanelWindowMsg2", "")
        MyDialog.ShowDialog()
        If MyDialog.Result <> "OK" Then Exit Sub
        Why1TextBox.Text = ""
        Why2TextBox.Text = ""
        Why3TextBox.Text = ""
        Why4TextBox.Text = ""
        Why5TextBox.Text = ""
    End Sub

    Private Sub PasteButton_Click(sender As Object, e As RoutedEventArgs) Handles PasteButton.Click

        ' An empty copy buffer is ignored. A non-empty one must hold at least five entries, and
        ' its first five are pasted after confirmation.
        If MainWindow.FiveWhyCopy.Count = 0 Then Exit Sub 'nothing to paste

        Dim MyDialog As New MessageWindow("DataPanelWindowMsg3", "")
        MyDialog.ShowDialog()
        If MyDialog.Result <> "OK" Then Exit Sub

        Why1TextBox.Text = MainWindow.FiveWhyCopy.Item(0)
        Why2TextBox.Text = MainWindow.FiveWhyCopy.Item(1)
        Why3TextBox.Text = MainWindow.FiveWhyCopy.Item(2)
        Why4TextBox.Text = MainWindow.FiveWhyCopy.Item(3)
        Why5TextBox.Text = MainWindow.FiveWhyCopy.Item(4)

    End Sub

    Private Sub CaOwnerTitle_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles CaOwnerTitle.MouseDoubleClick
        ' Double-clicking the title clears the corrective action responsible, which saving then
        ' stores as empty.
        CaEditOwner.Text = ""
    End Sub
    Private Sub OwnerTitle_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles OwnerTitle.MouseDoubleClick
        EditOwner.Text = ""
    End Sub

    Private Sub AddMechanismImageButton_Click(sender As Object, e As RoutedEventArgs) Handles AddMechanismImageButton.Click
        ' Pictures live under AppPath\System\Pictures\ followed by the current project name.
        Dim ProjectDir As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName
        Try

            ' The project picture folder must already exist, because this handler never creates
            ' it.
            If Not System.IO.Directory.Exists(ProjectDir) Then
                Dim MyDialog As New MessageWindow("ProjectImageAddErr2", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If

            Dim MyOpenFileDialog As New Microsoft.Win32.OpenFileDialog()
            MyOpenFileDialog.Filter = "Images Files|*.jpg;*.jpeg;*.bmp;*.png"
            MyOpenFileDialog.ShowDialog()
            ' Cancelling the file dialog leaves FileName empty.
            If MyOpenFileDialog.FileName = "" Then Exit Sub

            Dim PictureFiles As IEnumerable(Of String) = Directory.EnumerateFiles(ProjectDir, "*.*", SearchOption.AllDirectories)
            ' The stored name is prefixed with the count of all files under the project picture
            ' folder, including subfolders. For example, 3 files and pump.jpg give "_mech_3
            ' pump.jpg".
            Dim PictureName As String = "_mech_" & PictureFiles.Count & " " & MyOpenFileDialog.SafeFileName
            ' An existing file of the same generated name is never overwritten.
            If IO.File.Exists(ProjectDir & "\" & PictureName) Then
                Dim MyDialog As New MessageWindow("ProjectImageAddErr1", "")
                MyDialog.ShowDialog()
                Exit Sub
            End If

            ' The copy happens right away, even if the dialog is cancelled later. The name reaches
            ' the tree item only through Finish editing.
            IO.File.Copy(MyOpenFileDialog.FileName, ProjectDir & "\" & PictureName)

            Dim myitems As BitmapImage = New BitmapImage
            myitems.BeginInit()
            myitems.UriSource = New Uri(ProjectDir & "\" & PictureName, UriKind.RelativeOrAbsolute)
            ' OnLoad reads the whole file during EndInit and then releases it, so the delete
            ' button can remove the file while it is displayed.
            myitems.CacheOption = BitmapCacheOption.OnLoad

            myitems.EndInit()
            CauseMechanismImageImage.Source = myitems
            CauseMechImageNameLabel.Content = PictureName


        Catch ex As Exception
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()

        End Try

    End Sub

    Private Sub DeleteMechanismImageButton_Click(sender As Object, e As RoutedEventArgs) Handles DeleteMechanismImageButton.Click
        Try

            ' The path comes from the label. An empty label points at the folder itself, which
            ' File.Exists reports as missing, so nothing is deleted.
            Dim PicturePath As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & CauseMechImageNameLabel.Content

            Dim MyDialog As New MessageWindow("ProjectInfoMessage1", CauseMechImageNameLabel.Content)
            MyDialog.ShowDialog()
            If MyDialog.Result <> "OK" Then Exit Sub

            ' If the file is already gone, the label and the item stay as they are.
            If Not System.IO.File.Exists(PicturePath) Then
                Exit Sub
            End If

            System.IO.File.Delete(PicturePath)

            ' Unlike the save, this clears the picture name on the item at once, because the file
            ' is gone even if the dialog is cancelled. It checks every family and member rather
            ' than stopping at the first match.
            For Each obj In MainWindow.GroupFamilies
                For Each MyFamily As Family In obj
                    If Tag_ = MyFamily.Tag Then
                        MyFamily.CauseMechanismImage = ""
                    End If
                    For Each Memb In MyFamily.Members
                        If Tag_ = Memb.Tag Then
                            Memb.CauseMechanismImage = ""
                        End If
                    Next
                Next
            Next
            CauseMechanismImageImage.Source = Nothing
            CauseMechImageNameLabel.Content = ""

        Catch ex As Exception
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()
        End Try
    End Sub

    Private Sub CauseMechanismImageImage_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles CauseMechanismImageImage.MouseLeftButtonDown
        ' A double-click on the picture opens the stored file full-screen in the Windows image
        ' viewer through Process.Start. Any error is ignored.
        Dim PicturePath As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & CauseMechImageNameLabel.Content
        Try
            If e.ClickCount = 2 Then
                If System.IO.File.Exists(PicturePath) Then
                    Process.Start("C:\windows\system32\rundll32.exe", "C:\WINDOWS\System32\shimgvw.dll,ImageView_Fullscreen " & PicturePath)
                End If
            End If
        Catch
        End Try
    End Sub

    Private Async Sub FiveWhyTab_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles FiveWhyTab.SelectionChanged
        Try
            ' SelectionChanged is a routed event that bubbles up from combo boxes inside the tabs.
            ' Events whose source is not a TabControl are ignored, so picking a contact does not
            ' reload the tab.
            If Not e.Source.GetType.ToString.Contains("TabControl") Then Exit Sub
            Select Case FiveWhyTab.SelectedItem.name
                Case "RootCauseMechanismTab"
                    ' Opening the mechanism tab loads the picture named in the label. A missing
                    ' file blanks the label instead, and a later Finish editing then writes an
                    ' empty picture name.
                    Dim PicturePath As String = MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & CauseMechImageNameLabel.Content
                    If Not IO.File.Exists(PicturePath) Then
                        Me.CauseMechImageNameLabel.Content = ""
                    Else
                        Dim myitems As BitmapImage = New BitmapImage
                        myitems.BeginInit()
                        myitems.UriSource = New Uri(MainWindow.AppPath & "\System\Pictures\" & MainWindow.CurrentProjectName & "\" & Me.CauseMechImageNameLabel.Content, UriKind.RelativeOrAbsolute)
                        myitems.CacheOption = BitmapCacheOption.OnLoad
                        myitems.EndInit()
                        Me.CauseMechanismImageImage.Source = myitems
                    End If
                Case "WrikeTab"
                    ' Each visit to the Wrike tab fetches the contacts again, then resets the task
                    ' form from the data tab: start copied, due cleared, task text taken from the
                    ' action, avatar removed.
                    Await WrikeGetContacts()
                    Me.WrikeCalendar1TextBlock.Text = Me.Calendar1TextBlock.Text
                    ' The due text is cleared before Wrikecalendar1.SelectedDate is set because
                    ' that assignment can raise Wrikecalendar1_SelectedDatesChanged. Its ordering
                    ' check then has no due date to compare and accepts the start.
                    Me.WrikeCalendar2TextBlock.Text = ""
                    Me.Wrikecalendar1.SelectedDate = Me.calendar1.SelectedDate
                    Me.WrikeTaskEditAction.Text = Me.EditAction.Text
                    Me.WrikeAvatarImage.ImageSource = Nothing
                    'if any owner put the combo box
                    'Set same owner as belvalix tree view
                    Dim IsOwner = (From x In WrikeContactList
                                   Where x.name = Me.EditOwner.Text)
                    ' Only a contact whose display name equals the owner text exactly is
                    ' preselected. Otherwise the combo box is left without a choice.
                    If IsOwner.Count <> 0 Then
                        Me.WrikeEditOwnerComboBox.Text = IsOwner(0).name
                    End If

            End Select
        Catch ex As Exception
        End Try
    End Sub

    Public Async Function WrikeGetContacts() As Task(Of Boolean)
        Try
            ' The bearer token is the stored WrikeToken setting passed through MainWindow.Decode.
            Dim token = DirectCast(Application.Current.Windows(0), MainWindow).Decode(My.Settings.WrikeToken)

            Dim request = WebRequest.CreateHttp("https://www.wrike.com/api/v4/contacts")
            request.Method = "GET"
            request.Headers.Add("Authorization", "Bearer " & token)

            ' Await resumes on the UI thread under the WPF dispatcher context, so the combo box
            ' can be changed after the response arrives.
            Using response = Await request.GetResponseAsync()
                Using result = response.GetResponseStream()
                    Using r = New StreamReader(result)
                        Dim ResponseText = Await r.ReadToEndAsync
                        'OK Response Text contains all pojects data
                        'Extract First/Last Name/ID / Avatar
                        Dim jData As JToken = JObject.Parse(ResponseText).SelectToken("data")
                        ' Both collections are cleared before refilling, so repeated visits to the
                        ' tab do not duplicate contacts.
                        WrikeEditOwnerComboBox.Items.Clear()
                        WrikeContactList.Clear()
                        For Each item In jData
                            Dim aComboBoxItem As New ComboBoxItem
                            Dim AContactItem As New WrikeContactClass
                            ' SerializeObject turns each string token into JSON text with
                            ' surrounding quote marks. Replace removes them from names and the
                            ' avatar URL, while Tag and id keep them.
                            aComboBoxItem.Content = JsonConvert.SerializeObject(item.SelectToken("firstName")).Replace("""", "") & " " & JsonConvert.SerializeObject(item.SelectToken("lastName")).Replace("""", "")
                            aComboBoxItem.Tag = JsonConvert.SerializeObject(item.SelectToken("id"))

                            ' Contacts whose display name contains "Bot" or "Team"
                            ' (case-sensitive) are left out of both collections, which keeps the
                            ' list aligned with the combo box.
                            If aComboBoxItem.Content.ToString.Contains("Bot") = False And aComboBoxItem.Content.ToString.Contains("Team") = False Then
                                WrikeEditOwnerComboBox.Items.Add(aComboBoxItem)
                                AContactItem.id = JsonConvert.SerializeObject(item.SelectToken("id"))
                                AContactItem.path = JsonConvert.SerializeObject(item.SelectToken("avatarUrl")).Replace("""", "")
                                AContactItem.name = JsonConvert.SerializeObject(item.SelectToken("firstName")).Replace("""", "") & " " & JsonConvert.SerializeObject(item.SelectToken("lastName")).Replace("""", "")
                                WrikeContactList.Add(AContactItem)

                            End If

                        Next
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Network failures, HTTP error statuses and a response without a data array all end
            ' here. The collections may then be empty or partly filled.
            Dim MyDialog As New MessageWindow("GeneralErr", ex.Message)
            MyDialog.ShowDialog()

        End Try
    End Function
    Public Async Sub WrikeCreateTask(UserId As String)
        'This function create task for Wrike
        Try

            Dim MainWindow = DirectCast(Application.Current.Windows(0), MainWindow)
            ' The Wrike date texts are converted to Date implicitly under the current culture. The
            ' button handler has already made sure neither text is empty.
            Dim TaskStartDate As Date = Me.WrikeCalendar1TextBlock.Text
            Dim TaskEndDate As Date = Me.WrikeCalendar2TextBlock.Text
            Dim token = MainWindow.Decode(My.Settings.WrikeToken)
            ' Dates are sent as yyyy-MM-dd inside a small JSON object carried in a form field.
            Dim dates As String = "&dates={""start"":""" & Format(TaskStartDate, "yyyy-MM-dd") & """"
            Dim dates2 As String = ",""due"":""" & Format(TaskEndDate, "yyyy-MM-dd") & """"
            ' Only the description and the title are percent-escaped; the dates JSON and the
            ' responsible id are sent as built.
            Dim Descript As String = "description=" & Uri.EscapeDataString(Me.WrikeTaskEditAction.Text)
            ' The closing brace of the dates object opens this piece, so the parts must be joined
            ' in the order built below. For example, Descript & dates & dates2 & TaskName & Owner
            ' gives description=...&dates={"start":"yyyy-MM-dd","due":"yyyy-MM-dd"}&title=Belvalix :
            ' ...&status=Active&responsibles=["id"].
            Dim TaskName As String = "}&title=Belvalix : " & Uri.EscapeDataString(Trim(Me.EditName.Text) & " " & Trim(Me.EditSubName.Text))
            Dim Owner As String = "&status=Active&responsibles=[""" & UserId & """]"
            Dim params As String = Descript & dates & dates2 & TaskName & Owner
            ' The folder id is the project's Wrike task folder, which the constructor requires
            ' before enabling the button.
            Dim fullurl = "https://www.wrike.com/api/v4" & "/folders/" & MainWindow.NewBelvalixProject.ProjectWrikeTaskFolder & "/tasks"

            Dim request = TryCast(WebRequest.Create(fullurl), HttpWebRequest)
            request.Headers.Add("Authorization", "Bearer " & token)
            request.Method = "POST"
            ' The body is UTF-8 encoded, and ContentLength is set from its byte count before the
            ' request stream is opened and written.
            Dim paramBuffer As Byte() = Encoding.UTF8.GetBytes(params)
            request.ContentLength = paramBuffer.Length
            request.ContentType = "application/x-www-form-urlencoded"

            Using requestStream = Await request.GetRequestStreamAsync()
                Await requestStream.WriteAsync(paramBuffer, 0, paramBuffer.Length)
            End Using

            ' HttpWebRequest throws a WebException for an error status, so the success dialog
            ' appears only after a successful response.
            Dim response = request.GetResponse()
            Using responseStream = New StreamReader(response.GetResponseStream())
                responseStream.ReadToEnd()
                Dim MyDialog As New MessageWindow("WrikeTaskSuccess", "")
                MyDialog.ShowDialog()

            End Using

        Catch ex As Exception

            ' Any failure, including a date that cannot be converted, is shown in the task error
            ' dialog with its message.
            Dim MyDialog As New MessageWindow("WrikeTaskError", ex.Message)
            MyDialog.ShowDialog()

        End Try

    End Sub
End Class
