''' <summary>
''' Modal message dialog. Callers read Result and Options after ShowDialog returns.
''' </summary>
Public Class MessageWindow
    ''' <summary>
    ''' Set only by the three button handlers, to "OK", "NOK" or "X". If the window closes any other
    ''' way, it stays Nothing.
    ''' </summary>
    Public Result As String
    ''' <summary>
    ''' Set only when the left button is pressed with at least one export box ticked. It then holds
    ''' "all", "ishikawatable", "ishikawa" or "5why".
    ''' </summary>
    Public Options As String

    ''' <summary>
    ''' ms picks the message, and param carries text that some messages show. An ms that matches no
    ''' case keeps the XAML defaults: empty title and body, and buttons "OK" and "Cancel". A key
    ''' needs a case both here and in Languages to get any text.
    ''' </summary>
    Public Sub New(ms As String, param As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Select Case ms
            ' Languages sets no button captions for this key, so the Accept and Do not agree
            ' captions set here stay.
            Case "LicenseAgreement"
                ' Setting ContentProperty through SetValue has the same effect as assigning
                ' Content. The left button still sets Result to "OK", so for this key "OK" means
                ' the user pressed Accept.
                MessageButtonL.SetValue(Button.ContentProperty, "Accept")
                ' The right button stays visible for this key, so "NOK" means the user declined
                ' the agreement, and "X" means the window was closed without an answer.
                MessageButtonR.SetValue(Button.ContentProperty, "Do not agree")
                ' FontSize is a Double property and SetValue does not convert, so the literal must
                ' be 16.0. An Integer 16 would make SetValue throw.
                MessageLabel1.SetValue(Control.FontSizeProperty, 16.0)

                ' Languages only writes the title text and the eula body. The 16.0 font size set
                ' above therefore stays in force for the title it fills in.
                Call Languages(ms, param)

            ' Select Case compares the whole string, so a key with different spelling or spacing
            ' matches no case and leaves the XAML defaults. Cheats gets one button, and Languages
            ' uses param as its entire body.
            Case "Cheats"
                ' Hidden still reserves the button's size in layout, so the grid measures the same
                ' as with two buttons. The user can only reach the left button or X, so Result is
                ' "OK" or "X" and never "NOK".
                MessageButtonR.Visibility = Visibility.Hidden
                ' With the right button hidden, the left button moves into column 3, so the single
                ' button sits at the right edge where Cancel would be. A Hidden button takes no
                ' clicks, so sharing the cell does not block the left one. Every single-button
                ' message below repeats this pair of lines.
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                ' For a one-button message, ShowDialog returns True when the left button is
                ' pressed and False when the window is closed with X. The caller learns nothing
                ' beyond acknowledgement.
                Call Languages(ms, param)

            ' GeneralErr is a one-button notice. Languages puts param in the body and also sets it
            ' as the body's tooltip, so a caller passes the error detail there.
            Case "GeneralErr"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                ' The layout change runs before Languages, but neither step depends on the other.
                ' Languages touches only texts, captions and tooltips, never visibility or grid
                ' columns.
                Call Languages(ms, param)

            ' The button captions for this key depend on param and are set in Languages.
            Case "SaveProject"
                ' Only the captions change with param "AppClose". The left button still yields
                ' Result "OK" and the right one "NOK", so callers read the same values for YES/NO
                ' as for OK/Cancel.
                Call Languages(ms, param)

            Case "NewProject"
                ' Both buttons keep their XAML positions and captions. A param of "1" adds the
                ' unsaved-project warning line, and any other value leaves the question alone.
                Call Languages(ms, param)

            Case "RemoveMainNode"
                ' A two-button confirmation. param is the name of the item being removed, and
                ' Languages trims it before building the question.
                Call Languages(ms, param)

            ' A one-button notice about the expected project file type. Languages ignores param
            ' for this key.
            Case "ErrLoadProject"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ExportExcel"
                ' Two-button question. If the user opens the check boxes with OptionButton and
                ' ticks one, the left-button handler also fills Options, which the caller reads
                ' along with Result "OK".
                Call Languages(ms, param)

            ' A one-button success notice. Languages ignores param for this key.
            Case "RegistrationOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button failure notice. An empty or Nothing param makes Languages show a
            ' firewall hint, and any other param is shown as the error detail.
            Case "RegistrationNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The validation notices here and below are one-button. Their fixed text states the
            ' rule, and this window does not check any input itself.
            Case "ValidateRegTextNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice asking the user to fill every field. param is not shown.
            Case "ValidateTextEmpty"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice about rejected login data. Languages ignores param.
            Case "LoginNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice about an unreachable server. param is not shown.
            Case "ConnectionNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "LogOut"
                ' A two-button reminder. Languages only sets the title and body, so the buttons
                ' keep their OK and Cancel captions, and the caller decides from Result whether to
                ' log out.
                Call Languages(ms, param)

            ' A one-button notice that the two typed passwords differ.
            Case "ValidPassDiff"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The length limit and character set quoted in this notice are only text. This class
            ' does not enforce them.
            Case "ValidPass"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice. Languages appends param on its own line after the success
            ' sentence.
            Case "ChangePassOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice that the password was not changed. param is not shown.
            Case "ChangePassNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice. Languages puts param only in the title's tooltip.
            Case "SaveProjectNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice about who may save a project. param is not used.
            Case "SaveProject1NOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice. As with SaveProjectNOK, param ends up in the title's tooltip
            ' only.
            Case "ReadProjectNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The YES/NO or TAK/NIE captions for this key are set in Languages.
            Case "ExitApp"
                Call Languages(ms, param)

            ' A one-button notice about start and end dates in the wrong order. param is not used.
            Case "DatesNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice that a directory holding projects cannot be deleted.
            Case "DeleteFolderNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice that the selected project is in use or blocked.
            Case "DeleteProjectNOK_ReadOnly"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A two-button confirmation. param is the project shown on its own line, and "OK" from
            ' the left button means the user confirmed the deletion.
            Case "DeleteProject"
                Call Languages(ms, param)

            ' The body asks a yes-or-no question, but this key keeps the XAML OK and Cancel
            ' captions. Languages sets no captions for it.
            Case "Unblock_ReadOnly"
                Call Languages(ms, param)

            ' The three ErrOpenNewProject keys are one-button notices that share a title. Each has
            ' a fixed body, and none shows param.
            Case "ErrOpenNewProject1"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ErrOpenNewProject2"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ErrOpenNewProject3"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' Both buttons stay visible although the message only informs. Either button, or X,
            ' simply closes the window.
            Case "LoginHelp"
                Call Languages(ms, param)

            ' A one-button notice that a closed status needs a finish date.
            Case "DataPanelWindowMsg1"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A two-button question before the diagram fields are cleared. The left button, Result
            ' "OK", means the caller should clear them.
            Case "DataPanelWindowMsg2"
                Call Languages(ms, param)

            ' A two-button question before copied diagram data is pasted.
            Case "DataPanelWindowMsg3"
                Call Languages(ms, param)

            ' A one-button notice that the email address was not found as registered.
            Case "ChangeUserPassErr"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice about the restricted anonymous account. Languages ignores param.
            Case "Loginnoname@"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "History"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                ' The title gets 15.0 here, which is smaller than the 16.0 used for
                ' LicenseAgreement. These sizes last only for this window instance.
                MessageLabel1.SetValue(Control.FontSizeProperty, 15.0)
                ' Control.FontSizeProperty also works on the TextBlock, because Control and
                ' TextBlock share the one TextElement font size property. A Double literal is
                ' required here too.
                MessageLabel2.SetValue(Control.FontSizeProperty, 11.0)
                ' Languages shows param as the body unchanged, so the caller supplies the whole
                ' history text already formatted.
                Call Languages(ms, param)

            ' A one-button notice that the chosen template file format is not allowed.
            Case "ReadTemplateNOK"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The three task keys that start here are one-button notices with fixed text. They
            ' report the outcome of creating a task or ask for the missing start and due dates.
            Case "WrikeTaskSuccess"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "WrikeTaskError"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "WrikeTaskMessage1"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A two-button confirmation before the integration is turned off. "OK" from the left
            ' button means the user agreed.
            Case "WrikeResetToken"
                Call Languages(ms, param)

            ' A one-button notice that the project folder could not be created in the task
            ' service.
            Case "WrikeCreateFolderErr"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The two image keys are one-button notices. One reports a duplicate image name, and
            ' the other reports that the project is not saved yet.
            Case "ProjectImageAddErr1"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ProjectImageAddErr2"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ProjectInfoMessage1"
                ' A two-button confirmation. param names the record to delete and is placed on its
                ' own line.
                Call Languages(ms, param)

            Case "ProjectInfoMessage2"
                ' A two-button confirmation before the record named by param is changed.
                Call Languages(ms, param)

            ' The three user-list keys are one-button notices. Two report a duplicate entry, and
            ' one reports that the user belongs to another group.
            Case "AddNewUserToListErr1"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "AddNewUserToListErr1x"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "AddNewUserToListErr2"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice that the diagram data was copied.
            Case "Copy5WhyMessage"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' A one-button notice. Languages appends param on its own line after the fixed text.
            Case "NoUserInDomain"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            ' The last two keys are one-button notices that a temporary login will be used. They
            ' differ only in the reason they give.
            Case "DomainNotRegistered"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

            Case "ReadDomain_List_Error"
                MessageButtonR.Visibility = Visibility.Hidden
                MessageButtonL.SetValue(Grid.ColumnProperty, 3)
                Call Languages(ms, param)

        End Select
    End Sub

    Private Sub MessageButtonL_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonL.Click
        ' Setting DialogResult closes the window, and it throws if the window was opened with Show
        ' instead of ShowDialog. The assignments after it still run before ShowDialog returns, so
        ' callers see Result and Options.
        DialogResult = True
        ' Result becomes "OK" whatever ms the window shows. The export checks below run for every
        ' message too, so Options can be filled even when the message is not about exporting.
        Result = "OK"
        ' Each later check overwrites Options, so when several boxes are ticked only the last in
        ' the order all, ishikawatable, ishikawa, 5why survives. For example, ticking All and 5Why
        ' both gives "5why". With none ticked, Options keeps its old value, which is Nothing on a
        ' fresh window. The "= True" test counts an unset IsChecked as unticked.
        If ExcelAllCheckBox.IsChecked = True Then
            ' Collapsing the rows with OptionButton does not untick the boxes. A box ticked and
            ' then hidden still sets Options here.
            Options = "all"
        End If
        If ExcelIshikawaTableCheckBox.IsChecked = True Then
            Options = "ishikawatable"
        End If
        If ExcelIshikawaCheckBox.IsChecked = True Then
            Options = "ishikawa"
        End If
        If Excel5WhyCheckBox.IsChecked = True Then
            Options = "5why"
        End If
    End Sub

    ''' <summary>
    ''' Result is assigned before DialogResult. If setting DialogResult throws because the window
    ''' was opened with Show, Result already reads "NOK".
    ''' </summary>
    Private Sub MessageButtonR_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonR.Click
        Result = "NOK"
        ' Options is left untouched, so after the right button it stays Nothing on a fresh window,
        ' whatever boxes are ticked.
        DialogResult = False
    End Sub

    ''' <summary>
    ''' "X" lets callers tell closing the window apart from pressing the right button, even though
    ''' both make ShowDialog return False.
    ''' </summary>
    Private Sub MessageButtonX_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonX.Click
        ' Same order as the right button: Result is set first, so it reads "X" even if the
        ' DialogResult assignment throws.
        Result = "X"
        DialogResult = False
    End Sub

    ''' <summary>
    ''' WindowStyle None removes the system title bar, so the blue header border is the only drag
    ''' handle. DragMove throws unless the left button is down, hence the check.
    ''' </summary>
    Private Sub Header_MouseMove(sender As Object, e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            DragMove()
        End If
    End Sub

    ''' <summary>
    ''' Fills the title and body for ms in Polish when MainWindow.Language is "pol", and in English
    ''' for any other value. The constructor calls it after its layout changes, so any button
    ''' captions set here replace the XAML ones.
    ''' </summary>
    Public Sub Languages(ms As String, param As String)
        ' Holds the detail sentence appended to the fixed text. Only the RegistrationNOK branch
        ' assigns it.
        Dim en As String
        ' Each case writes the title through Content and the body through Text. Only SaveProject
        ' with "AppClose" and ExitApp change button captions, and only GeneralErr, SaveProjectNOK
        ' and ReadProjectNOK set tooltips. An unmatched ms changes nothing. Because this Sub is
        ' Public, calling it again with another key overwrites the texts, but it leaves captions
        ' and tooltips from an earlier call in place.
        Select Case ms
            Case "LicenseAgreement"
                ' Both branches are identical, so this message is English in either language, with
                ' the body taken from the eula resource.
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Please read and accept license agreement"
                    ' The whole agreement text comes from the string resource named eula and
                    ' replaces the body in one assignment.
                    MessageLabel2.Text = My.Resources.eula
                Else
                    MessageLabel1.Content = "Please read and accept license agreement"
                    MessageLabel2.Text = My.Resources.eula
                End If
            ' Both branches are the same here as well. The title is always "Information" and param
            ' is the whole body.
            Case "Cheats"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Information"
                    MessageLabel2.Text = param
                Else
                    MessageLabel1.Content = "Information"
                    MessageLabel2.Text = param
                End If
            ' Only the title differs between the two languages. The body and tooltip are filled
            ' once after the If, from param.
            Case "GeneralErr"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Coś poszło nie tak :("
                Else
                    MessageLabel1.Content = "Something went wrong :("
                End If
                ' Set outside the language test, so param shows in both languages. The tooltip
                ' repeats it so it can be read on hover.
                MessageLabel2.Text = param
                MessageLabel2.ToolTip = param
            Case "SaveProject"
                If MainWindow.Language = "pol" Then
                    ' Only the exact value "AppClose" switches to the save-and-exit title with
                    ' YES/NO captions. Any other param keeps the plain title and the OK/Cancel
                    ' captions.
                    If param = "AppClose" Then
                        ' For example, with Language "pol" and param "AppClose", the title becomes
                        ' the save-and-exit text and the buttons read TAK and NIE. The left button
                        ' still sets Result to "OK".
                        MessageLabel1.Content = "Zapis Projektu i zakończenie pracy Belvalix"
                        MessageButtonL.Content = "TAK"
                        MessageButtonR.Content = "NIE"
                    Else
                        MessageLabel1.Content = "Zapis Projektu"
                    End If
                    ' The body question is the same whether or not param is "AppClose". Only the
                    ' title and captions depend on it.
                    MessageLabel2.Text = "Czy chesz zapisać Projekt ?"
                Else
                    If param = "AppClose" Then
                        MessageLabel1.Content = "Project Saving and Exit Belvalix"
                        MessageButtonL.Content = "YES"
                        ' With "AppClose" in English the captions are YES and NO. Any other param
                        ' leaves the XAML OK and Cancel captions.
                        MessageButtonR.Content = "NO"
                    Else
                        MessageLabel1.Content = "Project Saving"
                    End If
                    MessageLabel2.Text = "Would you like to save current Project?"
                End If
            Case "NewProject"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Otwieranie nowego Projektu"
                    MessageLabel2.Text = "Czy chesz utworzyć nowy Projekt ?"
                    ' Only "1" appends the warning about losing the unsaved project.
                    If param = "1" Then
                        ' Only vbCr separates the warning here, not vbCrLf as in the other
                        ' messages. For example, an English param "1" gives the question, then a
                        ' line break, then the lost-project warning.
                        MessageLabel2.Text = MessageLabel2.Text & vbCr & "Niezapisany wcześniej projekt zostanie utracony."
                    End If
                Else
                    MessageLabel1.Content = "Opening a new Project"
                    MessageLabel2.Text = "Do you want to create a new project ?"
                    If param = "1" Then
                        MessageLabel2.Text = MessageLabel2.Text & vbCr & "The current project that has not been saved before will be lost."
                    End If
                End If

            Case "RemoveMainNode"
                ' Trim drops leading and trailing spaces before the item name is shown. A Nothing
                ' param becomes an empty string.
                param = Trim(param)
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie gałęzi drzewa Ishikawy"
                    ' vbCrLf puts the trimmed name on its own line. For example, param "  Machine
                    ' " gives the question line, then "Machine ?".
                    MessageLabel2.Text = "Czy chesz usunąć pozycję : " & vbCrLf & param & " ?"
                Else
                    MessageLabel1.Content = "Deleting Ishikawa tree node"
                    MessageLabel2.Text = "Do you want to delete the item : " & vbCrLf & param & " ?"
                End If
            Case "ErrLoadProject"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Komunikat programu"
                    ' param is not used in this case.
                    MessageLabel2.Text = "Zaznacz plik projektu z rozszerzeniem .ish"
                Else
                    MessageLabel1.Content = "Program message"
                    MessageLabel2.Text = "Select the project file with the .ish extension"
                End If
            Case "ExportExcel"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Eksportowanie Projektu do Excel'a"
                    ' The body asks only about exporting. The export choices themselves come from
                    ' the check boxes, not from this text.
                    MessageLabel2.Text = "Czy chesz eksportować Projek do aplikacji Excel ?"

                Else
                    MessageLabel1.Content = "Exporting the Project to Excel"
                    MessageLabel2.Text = "Do you want to export the project to the Excel application ?"

                End If
            Case "RegistrationOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Rejestracja konta"
                    MessageLabel2.Text = "Twoje konto zostało pomyślnie zarejestrowane. Aktywacja konta trwa zazwyczaj do 24h."
                Else
                    MessageLabel1.Content = "Account registration"
                    MessageLabel2.Text = "Your account has been successfully registered. Account activation usually takes up to 24 hours."
                End If
            Case "RegistrationNOK"
                If MainWindow.Language = "pol" Then
                    ' In VB a Nothing string equals "", so a missing param also picks the firewall
                    ' hint. Any other text is shown under the error line.
                    If param = "" Then
                        en = "Możliwe, że program Belvalix jest blokowany przez zaporę sieciową. Spróbuj jeszcze raz, lub skontaktuj sie z administratorem sieci."
                    Else
                        en = "Wystąpił błąd opisany poniżej : " & vbCrLf & param
                    End If
                    MessageLabel1.Content = "Rejestracja konta"
                    ' The fixed failure sentence comes first and en is appended. For example,
                    ' English with param "Timeout" gives the failure sentence, then the
                    ' error-described-below text, a line break, and "Timeout".
                    MessageLabel2.Text = "Nie udało się zarejestrować konta. " & en
                Else
                    If param = "" Then
                        en = "It is possible that Belvalix is blocked by a firewall. Try again, or contact your network administrator."
                    Else
                        en = "An error has occurred described below : " & vbCrLf & param
                    End If
                    MessageLabel1.Content = "Account registration"
                    MessageLabel2.Text = "Account could not be registered. " & en
                End If

            Case "ValidateRegTextNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Walidacja składni tekstu"
                    MessageLabel2.Text = "Wprowadzony tekst zawiera znaki niedozwolone, lub jest za krótki. Popraw dane i ponów próbę."
                Else
                    MessageLabel1.Content = "Syntax validation of text"
                    MessageLabel2.Text = "The entered text contains characters that are not allowed, or it is too short. Correct the data and try again."
                End If
            Case "ValidateTextEmpty"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Walidacja składni tekstu"
                    MessageLabel2.Text = "Wypełnij wszystkie dane, pola nie mogą być puste."
                Else
                    MessageLabel1.Content = "Syntax validation of text"
                    MessageLabel2.Text = "Fill out all data, the fields cannot be empty."
                End If
            Case "LoginNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Logowanie do programu Belvalix"
                    MessageLabel2.Text = "Wprowadzone dane logowania są niepoprawne, popraw je i spróbuj ponownie."
                Else
                    MessageLabel1.Content = "Logging into the Belvalix program"
                    MessageLabel2.Text = "The login details you entered are incorrect, change them and try again."
                End If
            Case "ConnectionNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Połączenie z serwerem"
                    MessageLabel2.Text = "Nie udało się skomunikować z serwerem. Sprawdź połączenie z internetem, oraz upewnij się, że zapora sieciowa nie blokuje połączenia."
                Else
                    MessageLabel1.Content = "Connection to the server"
                    MessageLabel2.Text = "Unable to communicate with the server. Check the internet connection and make sure that the firewall does not block the connection."
                End If
            Case "LogOut"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Wylogowywanie użytkownika"
                    MessageLabel2.Text = "Przed wylogowaniem upewnij się, że obecnie otwarty Projekt nie wymaga zapisania."
                Else
                    MessageLabel1.Content = "User logout"
                    MessageLabel2.Text = "Before logging out, make sure that the currently open project does not need to be saved."
                End If
            Case "ValidPassDiff"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana hasła do programu"
                    MessageLabel2.Text = "Wprowadzone hasła różnią sie od siebie."
                Else
                    MessageLabel1.Content = "Changing the program password"
                    MessageLabel2.Text = "The entered passwords differ from each other."
                End If
            Case "ValidPass"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana hasła do programu"
                    MessageLabel2.Text = "Wprowadzone hasło zawiera znaki niedozwolone, lub jego długość jest mniejsza niż 5. Możliwe do wykorzystania znaki to:  a-z A-Z 0-9 . _ -"
                Else
                    MessageLabel1.Content = "Changing the program password"
                    MessageLabel2.Text = "The entered password contains illegal characters, or its length is less than 5. The characters can be used:  a-z A-Z 0-9 . _ -"
                End If
            Case "ChangePassOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana hasła do programu"
                    ' param is appended after a line break. A Nothing param concatenates as an
                    ' empty string, which leaves the body ending in a bare line break.
                    MessageLabel2.Text = "Hasło zostało pomyślnie zmienione na ciąg : " & vbCrLf & param
                Else
                    MessageLabel1.Content = "Changing the program password"
                    MessageLabel2.Text = "The password has been successfully changed to a string : " & vbCrLf & param
                End If
            Case "ChangePassNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana hasła do programu"
                    MessageLabel2.Text = "Hasło nie zostało zmienione z uwagi na problem z połączeniem z serwerem"
                Else
                    MessageLabel1.Content = "Changing the program password"
                    MessageLabel2.Text = "The password has not been changed due to a connecting problem to the server"
                End If
            Case "SaveProjectNOK"
                ' param goes only to the title's tooltip, so the detail appears on hover and never
                ' in the body.
                MessageLabel1.ToolTip = param
                If MainWindow.Language = "pol" Then
                    ' Only the body and title differ by language. The tooltip set above is the
                    ' same for both.
                    MessageLabel1.Content = "Zapisywanie Projektu"
                    MessageLabel2.Text = "Program napotkał problem podczas zapisu Projektu w docelowej ścieżce."
                Else
                    MessageLabel1.Content = "Saving the Project"
                    MessageLabel2.Text = "The program encountered a problem while saving the Project in the target path."
                End If
            Case "SaveProject1NOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zapisywanie Projektu"
                    MessageLabel2.Text = "Projekt może być zapisywany tylko przez lidera Projektu, lub użytkowników tworzących Zespół."
                Else
                    MessageLabel1.Content = "Saving the Project"
                    MessageLabel2.Text = "The project can be saved only by the project leader, or users forming the Team."
                End If
            Case "ReadProjectNOK"
                ' As with SaveProjectNOK, param is shown only as the title tooltip.
                MessageLabel1.ToolTip = param
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Otwieranie Projektu"
                    MessageLabel2.Text = "Projekt może być obecnie używany przez innego użytkownika, lub został zablokowany przez Administratora."
                Else
                    MessageLabel1.Content = "Opening the Project"
                    MessageLabel2.Text = "The project can now be used by another user or has been blocked by the Administrator."
                End If
            Case "ExitApp"
                If MainWindow.Language = "pol" Then
                    ' In this case the captions are assigned before the texts, but each property
                    ' is independent, so the order has no effect.
                    MessageButtonL.Content = "TAK"
                    MessageButtonR.Content = "NIE"
                    MessageLabel1.Content = "Zamykanie programu"
                    MessageLabel2.Text = "Czy chcesz zakończyć pracę z programem Belvalix?"
                Else
                    MessageButtonL.Content = "YES"
                    MessageButtonR.Content = "NO"
                    MessageLabel1.Content = "Closing the program"
                    MessageLabel2.Text = "Would you like to exit Belvalix ?"
                End If
            Case "DatesNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Niezgodność dat"
                    MessageLabel2.Text = "Data rozpoczęcia działania nie może być starsza od daty zakończenia działania."
                Else
                    MessageLabel1.Content = "Dates mismatch"
                    MessageLabel2.Text = "The start date of the action can not be older than the end date of the action."
                End If
            Case "DeleteFolderNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie katalogu"
                    MessageLabel2.Text = "Usuwany katalog zawiera Projekty, nie można go usunąć !"
                Else
                    MessageLabel1.Content = "Project removal"
                    MessageLabel2.Text = "Removing directory contains Projects, it can not be deleted !"
                End If

            Case "DeleteProjectNOK_ReadOnly"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie Projektu"
                    MessageLabel2.Text = "Zaznaczony Projekt może być obecnie używany przez innego użytkownika, lub został zablokowany przez Administratora."
                Else
                    MessageLabel1.Content = "Project removal"
                    MessageLabel2.Text = "The selected Project can now be used by another user or has been blocked by the Administrator."
                End If
            Case "DeleteProject"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie Projektu"
                    ' param goes on its own line between the question and the question mark.
                    ' ProjectInfoMessage1 and ProjectInfoMessage2 use the same layout.
                    MessageLabel2.Text = "Czy na pewno chcesz usunąć zaznaczony Projekt:" & vbCrLf & param & vbCrLf & "?"
                Else
                    MessageLabel1.Content = "Project removal"
                    MessageLabel2.Text = "Are you sure you want to delete the selected Project:" & vbCrLf & param & vbCrLf & "?"
                End If
            Case "Unblock_ReadOnly"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Odblokowywanie Projektu"
                    MessageLabel2.Text = "Odblokowywanie Projektów może być wykonywane tylko w przypadku, gdy dany Projekt nie został zamknięty prawidłowo. Czy jesteś pewien, że Projekt nie jest obecnie otwarty przez innego użytkownika?"
                Else
                    MessageLabel1.Content = "Unlocking the Project"
                    MessageLabel2.Text = "Project unblocking can be performed only if the Project has not been closed properly. Are you sure that the project is currently not open by another user?"
                End If
            Case "ErrOpenNewProject1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie nowego Projektu"
                    MessageLabel2.Text = "Nazwa która została wybrana dla nowego Projektu już istnieje."
                Else
                    MessageLabel1.Content = "Creation of the new Project"
                    MessageLabel2.Text = "The name that was chosen for the new Project already exists."
                End If
            Case "ErrOpenNewProject2"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie nowego Projektu"
                    MessageLabel2.Text = "Zaznacz katalog w jakim Projekt ma zostać utworzony."
                Else
                    MessageLabel1.Content = "Creation of the new Project"
                    MessageLabel2.Text = "Select the directory in which the project should be created."
                End If
            Case "ErrOpenNewProject3"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie nowego Projektu"
                    MessageLabel2.Text = "Nazwa Projektu jest ciągiem pustym, lub zawiera znaki niedozwolone. Popraw dane i spróbuj ponownie."
                Else
                    MessageLabel1.Content = "Creation of the new Project"
                    MessageLabel2.Text = "The Project name is an empty string or contains characters that are not allowed. Correct the data and try again."
                End If
            Case "ReadTemplateNOK"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie nowego Projektu"
                    MessageLabel2.Text = "Wybrany format pliku szablonu jest niedozwolony"
                Else
                    MessageLabel1.Content = "Creation of the new Project"
                    MessageLabel2.Text = "The selected template file format is not allowed"
                End If
            Case "LoginHelp"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Logowanie do konta"
                    ' Two vbCrLf in a row leave a blank line between the sentence and the two
                    ' account lines.
                    MessageLabel2.Text = "Jeżeli nie posiadasz jeszcze swojego konta zaloguj się anonimowo." & vbCrLf & vbCrLf & "Login : noname@" & vbCrLf & "Hasło : 1111"
                Else
                    MessageLabel1.Content = "Account Logging"
                    MessageLabel2.Text = "If you do not have an Belvalix account yet, please use noname login." & vbCrLf & vbCrLf & "Login : noname@" & vbCrLf & "Password : 1111"
                End If
            Case "DataPanelWindowMsg1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Brak wymaganej daty"
                    ' A doubled quote inside a VB string literal produces one quote character, so
                    ' the status name appears in quotes in the body.
                    MessageLabel2.Text = "Dla statusu ""Closed"" wymagane jest podanie daty zakończenia zadania."
                Else
                    MessageLabel1.Content = "Lack of required date"
                    MessageLabel2.Text = "For the ""Closed"" status the finish date of the task is required."
                End If
            Case "DataPanelWindowMsg2"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Czyszczenie danych diagramu 5Why"
                    MessageLabel2.Text = "Czy chcesz wyczyścić wszystkie pola diagramu 5Why?"
                Else
                    MessageLabel1.Content = "5Why diagram data clearing"
                    MessageLabel2.Text = "Would you like to clear all 5Why diagram fields ?"
                End If
            Case "DataPanelWindowMsg3"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Wklejanie danych do diagramu 5Why"
                    MessageLabel2.Text = "Czy chcesz wkleić wcześniej skopiowane dane do diagramu 5Why ?"
                Else
                    MessageLabel1.Content = "Pasting data into the diagram"
                    MessageLabel2.Text = "Would you like to paste previously copied data into the 5Why diagram ?"
                End If
            Case "ChangeUserPassErr"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana hasła użytkownika"
                    MessageLabel2.Text = "Podany adres email nie został zarejestrowany."
                Else
                    MessageLabel1.Content = "Change user password"
                    MessageLabel2.Text = "Selected email address was not registered."
                End If

            Case "Loginnoname@"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Informacja dla użytkownika"
                    MessageLabel2.Text = "Jesteś zalogowany na konto ""noname@"", które posiada ograniczenia. Przejdź do opcji programu i zarejestruj się, aby korzystać ze wszystkich funkcji programu Belvalix."
                Else
                    MessageLabel1.Content = "Information for user"
                    MessageLabel2.Text = "You are logged into ""noname@"" account, that has got restrictions. Go to the program options and register your account to use all the features of the Belvalix program."
                End If
            ' Only the title is translated. param is shown verbatim, in the smaller fonts set in
            ' the constructor.
            Case "History"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Historia edycji Projektu"
                    ' param is assigned without any trimming or line handling, so the history text
                    ' appears exactly as the caller built it.
                    MessageLabel2.Text = param
                Else
                    MessageLabel1.Content = "The history of the Project edition"
                    MessageLabel2.Text = param
                End If
            Case "WrikeTaskSuccess"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie zadania we Wrike"
                    MessageLabel2.Text = "Nowe zadanie zostało poprawnie utworzone w programie Wrike."
                Else
                    MessageLabel1.Content = "Creating the new task in Wrike"
                    MessageLabel2.Text = "The new task has been properly created in Wrike application."
                End If
            Case "WrikeTaskError"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie zadania we Wrike"
                    MessageLabel2.Text = "Wystąpił problem z dodaniem nowego zadania w programie Wrike."
                Else
                    MessageLabel1.Content = "Creating the new task in Wrike"
                    MessageLabel2.Text = "There was a problem to create the new task in Wrike application."
                End If
            Case "WrikeTaskMessage1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie zadania we Wrike"
                    ' As above, the doubled quotes put the two field names in quotes in the shown
                    ' text.
                    MessageLabel2.Text = "Uzupełnij pola ""Data rozpoczęcia"", oraz ""Planowana data zakończenia"" zadania."
                Else
                    MessageLabel1.Content = "Creating the new task in Wrike"
                    MessageLabel2.Text = "Please define ""Start date"" and ""Due date""."
                End If
            Case "WrikeResetToken"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Dezaktywacja integracji Belvalix i Wrike"
                    MessageLabel2.Text = "Czy na pewno chcesz dezaktywować integrację obu programów ?"
                Else
                    MessageLabel1.Content = "Deactivation of Belvalix and Wrike integration"
                    MessageLabel2.Text = "Are you sure you want to deactivate the integration of both programs ?"
                End If
            Case "WrikeCreateFolderErr"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Tworzenie folderu projektu we Wrike"
                    MessageLabel2.Text = "Nie udało sie utworzyć folderu we Wrike dla zapisywanego projektu"
                Else
                    MessageLabel1.Content = "Creating a project folder in Wrike"
                    MessageLabel2.Text = "Failed to create a folder in Wrike for the saved project"
                End If
            Case "ProjectImageAddErr1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Dodawanie zdjęcia"
                    MessageLabel2.Text = "Zdjęcie o podanej nazwie zostało już dodane do Projektu."
                Else
                    MessageLabel1.Content = "Adding an image"
                    MessageLabel2.Text = "Selected image has already been added to the Project."
                End If
            Case "ProjectImageAddErr2"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Dodawanie zdjęcia"
                    MessageLabel2.Text = "Nie można dodawać zdjęć do niezapisanego Projektu."
                Else
                    MessageLabel1.Content = "Adding an image"
                    MessageLabel2.Text = "You cannot add photos to an unsaved Project."
                End If
            Case "ProjectInfoMessage1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie rekordu tabeli"
                    ' For example, param "Row 3" gives three lines: the question ending in a
                    ' colon, "Row 3", and "?".
                    MessageLabel2.Text = "Czy na pewno chcesz usunąć zaznaczony rekord : " & vbCrLf & param & vbCrLf & "?"
                Else
                    MessageLabel1.Content = "Deleting table record"
                    MessageLabel2.Text = "Would you like to remove selected record : " & vbCrLf & param & vbCrLf & "?"
                End If
            Case "ProjectInfoMessage2"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Zmiana danych rekordu tabeli"
                    ' This uses the same three-line layout as ProjectInfoMessage1, with param on
                    ' the middle line.
                    MessageLabel2.Text = "Czy na pewno chcesz zmienić dane zaznaczonego rekordu : " & vbCrLf & param & vbCrLf & "?"
                Else
                    MessageLabel1.Content = "Change table record"
                    MessageLabel2.Text = "Would you like to change selected record : " & vbCrLf & param & vbCrLf & "?"
                End If
            Case "AddNewUserToListErr1"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Dodawanie użytkownika do listy"
                    MessageLabel2.Text = "Wpisany adres email został już dodany do listy użytkowników."
                Else
                    MessageLabel1.Content = "Adding a new user to the list"
                    MessageLabel2.Text = "The email address entered has already been added to the list of users."
                End If
            Case "AddNewUserToListErr1x"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Dodawanie użytkownika do listy"
                    MessageLabel2.Text = "Wpisany WinLogin został już dodany do listy użytkowników."
                Else
                    MessageLabel1.Content = "Adding a new user to the list"
                    MessageLabel2.Text = "The WinLogin entered has already been added to the list of users."
                End If
            Case "AddNewUserToListErr2"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Usuwanie użytkownika z listy"
                    MessageLabel2.Text = "Nie możesz usunąć zaznaczonego użytkownika z listy, ponieważ należy on do innej Grupy."
                Else
                    MessageLabel1.Content = "Deleting user from the list"
                    MessageLabel2.Text = "You cannot remove the selected user from the list, because he belongs to another Group."
                End If
            Case "Copy5WhyMessage"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Kopiowanie danych diagramu 5Why"
                    MessageLabel2.Text = "Dane wyświetlonego obecnie diagramu 5Why zostały skopiowane. Możesz je wkleić do każdej inne analizy tego projektu."
                Else
                    MessageLabel1.Content = "Copying 5Why diagram data"
                    MessageLabel2.Text = "The data of the currently displayed 5Why diagram has been copied. You can paste them into any other analysis of this project."
                End If
            Case "NoUserInDomain"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Auto-logowanie do programu Belvalix"
                    ' param appears on its own line after the fixed text.
                    MessageLabel2.Text = "Niestety nie posiadasz jeszcze swojego konta w programie Belvalix. Poproś administratora programu o stworzenie konta dla Ciebie." & vbCrLf & param & vbCrLf
                Else
                    MessageLabel1.Content = "Auto-login to the Belvalix program"
                    ' The trailing vbCrLf leaves an empty last line after param in both languages.
                    MessageLabel2.Text = "Unfortunately, you do not have your Belvalix account yet. Ask the program administrator to create your account." & vbCrLf & param & vbCrLf
                End If
            Case "DomainNotRegistered"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Auto-logowanie do programu Belvalix"
                    ' The slashes around the temporary login name are part of the literal text and
                    ' are shown as typed.
                    MessageLabel2.Text = "Nie posiadasz jeszcze konta w programie Belvalix. Przydzielony zostanie login tymczasowy /USER.NoName/"
                Else
                    MessageLabel1.Content = "Auto-login to the Belvalix program"
                    MessageLabel2.Text = "You don't have an Belvalix account yet. A temporary login /USER.NoName/ will be assigned."
                End If
            Case "ReadDomain_List_Error"
                If MainWindow.Language = "pol" Then
                    MessageLabel1.Content = "Auto-logowanie do programu Belvalix"
                    MessageLabel2.Text = "Wystąpił problem z połączeniem internetowym. Przydzielony zostanie login tymczasowy /USER.NoName/"
                Else
                    MessageLabel1.Content = "Auto-login to the Belvalix program"
                    MessageLabel2.Text = "There is a problem with the internet connection. A temporary login /USER.NoName/ will be assigned."
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Shows or hides the export check boxes. They are present on every message and are hidden only
    ''' by their zero row heights.
    ''' </summary>
    Private Sub OptionButton_Click(sender As Object, e As RoutedEventArgs) Handles OptionButton.Click

        ' The window cannot be resized and Height is only ever set to 250 or 320, so this exact
        ' comparison works as an open/closed flag. Opening gives rows 8 and 9 (the four export
        ' check boxes) 30 each. The window grows by 70, so the four star rows gain the remaining
        ' 10.
        If Me.Height = 250 Then
            ' RowDefinitions is zero-based, so indexes 8 and 9 are the ninth and tenth rows. The
            ' grid must have at least ten rows, or this indexing throws
            ' ArgumentOutOfRangeException.
            Grid1.RowDefinitions(8).Height = New GridLength(30)
            Grid1.RowDefinitions(9).Height = New GridLength(30)

            ' The window is enlarged only after both rows get their heights, so the new space goes
            ' to the rows that were just opened.
            Me.Height = 320
        Else
            ' Setting the height to 0 hides the boxes but keeps their IsChecked values. The next
            ' left-button click still reads those values.
            Grid1.RowDefinitions(8).Height = New GridLength(0)
            Grid1.RowDefinitions(9).Height = New GridLength(0)

            ' Going back to 250 restores the closed state, so the next click again takes the
            ' opening branch.
            Me.Height = 250
        End If

    End Sub
End Class
