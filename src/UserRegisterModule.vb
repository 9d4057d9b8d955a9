Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls

Module UserRegisterModule

    ''' <summary>
    ''' Trims the four registration textboxes, validates them, then sends everything as one
    ''' synchronous GET whose data parameter is a '*'-joined list; free-text fields go through
    ''' Encode first, and since the Base64 alphabet has no '*', typed text cannot split a field.
    ''' </summary>
    Sub RegisterID()
        ' Assumes the first open window is the MainWindow; any other window type makes this
        ' conversion throw, and it sits outside the Try.
        Dim StartWin As MainWindow = Application.Current.Windows(0)

        Try
            ' The request carries the login and domain of the current Windows session; the typed
            ' RegWindowsLogin is only validated, never sent.
            Dim CUserDomain As String = System.Environment.UserDomainName
            Dim CUserName As String = System.Environment.UserName

            'Remove leading and trailing whitespace in all textboxes 
            StartWin.RegName.Text = Trim(StartWin.RegName.Text)
            StartWin.RegSurename.Text = Trim(StartWin.RegSurename.Text)
            StartWin.RegEmail.Text = Trim(StartWin.RegEmail.Text)
            StartWin.RegWindowsLogin.Text = Trim(StartWin.RegWindowsLogin.Text)

            'Validate all info inserted in registration fields before proceeding
            If ValidateRegTextWrong(StartWin.RegName) = True Or ValidateRegTextWrong(StartWin.RegSurename) = True Or ValidateRegTextWrongWithSpace(StartWin.RegCompany) = True Or ValidateRegTextSpaceNotAllowed(StartWin.RegWindowsLogin) = True Then
                Dim msgwin As New MessageWindow("ValidateRegTextNOK", "")
                msgwin.ShowDialog()
                Exit Sub
            End If

            ' Email is checked only after the other fields pass, so with a bad name and a bad
            ' email only the name is outlined on the first attempt.
            If IsValidEmail(StartWin.RegEmail) = False Then
                Dim msgwin As New MessageWindow("ValidateRegTextNOK", "")
                msgwin.ShowDialog()
                Exit Sub
            End If

            'Send User Info to ID Database and get reply:
            StartWin.DoRegisterButton.IsEnabled = False
            ' Shape of the data value:
            ' ID*date*B64(name)*B64(surname)*B64(login)*B64(company)*B64(email)*B64(domain)*version*endstring*;
            ' login, email and domain are lowercased before encoding, and GetResponse blocks the
            ' UI thread until the server replies.
            Dim RegResponse As HttpWebResponse = WebRequest.Create("http://registration.example/register.php?data=" & StartWin.ProgramID.Content & "*" & Format(Date.Today, My.Settings.DateFormat) & "*" & Encode(StartWin.RegName.Text) & "*" & Encode(StartWin.RegSurename.Text) & "*" & Encode(LCase(CUserName)) & "*" & Encode(StartWin.RegCompany.Text) & "*" & Encode(LCase(StartWin.RegEmail.Text)) & "*" & Encode(LCase(CUserDomain)) & "*" & StartWin.ProgramVersion.Text & "*" & "endstring" & "*").GetResponse
            ' Compares the HTTP reason phrase; error status codes make GetResponse throw a
            ' WebException, so those arrive in the Catch instead of this Else.
            If RegResponse.StatusDescription = "OK" Then
                Dim msgwin As New MessageWindow("RegistrationOK", "")
                msgwin.ShowDialog()
                ' On success the button stays disabled and is greyed, so registration cannot be
                ' repeated in this session; both failure paths re-enable it.
                StartWin.DoRegisterButton.Foreground = New Media.SolidColorBrush(Media.Colors.Silver)

            Else
                Dim msgwin As New MessageWindow("RegistrationNOK", "")
                msgwin.ShowDialog()
                StartWin.DoRegisterButton.IsEnabled = True

            End If
            RegResponse.Close()
        Catch ex As Exception
            ' The exception text is passed as the second MessageWindow argument so the user sees
            ' the cause.
            Dim msgwin As New MessageWindow("RegistrationNOK", ex.Message)
            msgwin.ShowDialog()
            StartWin.DoRegisterButton.IsEnabled = True

        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when no line matches the session domain, "1" when domain and login match (filling
    ''' the main window as admin), "2" when the first domain-matching line has another login, and
    ''' "3" on any exception.
    ''' </summary>
    Private Function ReadDomain_List() As String
        Dim StartWin As MainWindow = Application.Current.Windows(0)
        Dim InfoFromList As String = ""

        Try
            Dim CUserDomain As String = System.Environment.UserDomainName
            Dim CUserDomainLcase As String = LCase(CUserDomain)
            Dim CUserName As String = System.Environment.UserName
            Dim CUserNameLcase As String = LCase(CUserName)

            Dim address As String = "http://registration.example/domainlist"
            Dim client As New WebClient()
            Dim reader As New StreamReader(client.OpenRead(address))
            Dim arr() As String = reader.ReadToEnd.ToString.Split(Chr(13))
            For Each s In arr
                ' Skips empty pieces and leftovers such as a lone LF; a longer line with fewer
                ' than six '*'-fields throws IndexOutOfRange here and ends as "3".
                If s.ToString.Length > 3 Then
                    Dim splitstr() As String = s.Split("*")
                    splitstr(0) = splitstr(0).Replace(Chr(10), "")
                    splitstr(0) = splitstr(0).Replace(Chr(13), "")
                    ' Field 5 holds the domain and field 3 the login, both Base64; the decoded
                    ' text is not lowercased, so a match needs lowercase entries in the list.
                    If CUserDomainLcase = Decode(splitstr(5)) Then
                        If CUserNameLcase = Decode(splitstr(3)) Then
                            StartWin.UserNameTextBlock.Content = Decode(splitstr(1))
                            StartWin.UserSurnameTextBlock.Content = Decode(splitstr(2))
                            StartWin.WindowsLoginLabel.Content = Decode(splitstr(3))
                            StartWin.UserEmailTextBlock.Content = Decode(splitstr(4))
                            StartWin.UserTypeTextBlock.Content = "admin"

                            StartWin.UserStatusTextBlock.Content = "active"

                            StartWin.RegLicenseExp.Content = "perpetual"
                            StartWin.RegLicense.Content = "Valid"
                            StartWin.UserStatusTextBlock.Content = "Status: registered"

                            StartWin.AdminCrownImage.Visibility = Visibility.Visible
                            InfoFromList = "1"
                            Exit For

                        Else

                            ' The loop exits at the first line whose domain matches, so later
                            ' lines for the same domain are never compared against the login.
                            InfoFromList = "2"
                            Exit For

                        End If

                    End If

                End If

            Next
            reader.Close()
            client.Dispose()
            Return InfoFromList

        Catch ex As Exception
            ' Network failures, malformed lines and invalid Base64 (FormatException from Decode)
            ' all collapse into this one code.
            InfoFromList = "3"
            Return InfoFromList
        End Try
    End Function
    ''' <summary>
    ''' Maps ReadDomain_List's code to the local user list and CurrentUser, then fills the name
    ''' labels and admin controls from CurrentUser.
    ''' </summary>
    Function CheckUserDomain() As Boolean
        Dim StartWin As MainWindow = Application.Current.Windows(0)
        Dim CUserName As String = LCase(System.Environment.UserName)
        ' The query is deferred, so each Count or index re-runs it against ListOfUsers; the login
        ' match ignores case on both sides.
        Dim UserDP As IEnumerable(Of UsersClass) = From usr In StartWin.ListOfUsers
                                                   Where LCase(usr.NewWinLogin) = CUserName

        Dim NewUserID As Integer = 0

        'get list info (or skip) then proceed to add credentials to list (or skip)

        Dim RealName As String = ""
        Dim RealSurname As String = ""
        Dim ReadListResult As String = ReadDomain_List()
        Select Case ReadListResult
            Case Is = ""
                StartWin.CurrentUser.NewUserName = "USER"
                StartWin.CurrentUser.NewUserSurname = "Noname"
                StartWin.CurrentUser.NewUserNameAndSurname = "USER Noname"
                Dim msgwin As New MessageWindow("DomainNotRegistered", "")
                msgwin.ShowDialog()

            Case Is = "1"
                If UserDP.Count <> 0 Then UserDP(0).NewUserAccountType = "admin"
                If StartWin.ListOfUsers.Count = 0 Or UserDP.Count = 0 Then
                    If StartWin.ListOfUsers.Count = 0 Then
                        NewUserID = 1
                    Else
                        ' New entries go in at index 0, so the first entry carries the latest ID;
                        ' with first ID 7 the new user gets 8.
                        NewUserID = StartWin.ListOfUsers.First.NewUserID + 1
                    End If
                    Dim filewrite As UsersClass = New UsersClass()
                    With filewrite
                        .NewUserID = NewUserID
                        .NewUserName = StartWin.UserNameTextBlock.Content
                        .NewUserSurname = StartWin.UserSurnameTextBlock.Content
                        .NewUserNameAndSurname = StartWin.UserNameTextBlock.Content & " " & StartWin.UserSurnameTextBlock.Content
                        .NewUserEmail = StartWin.UserEmailTextBlock.Content
                        .NewUserGroup = ""
                        .NewWinLogin = StartWin.WindowsLoginLabel.Content
                        .NewUserAccountType = "admin"
                        .NewUserImagePath = ""
                        .NewUserFeature = ""
                    End With
                    StartWin.ListOfUsers.Insert(0, filewrite)
                    StartWin.GeneralUsersDataGrid.Items.Refresh()
                    ' Persists the list only after the new entry was inserted and the grid
                    ' refreshed.
                    StartWin.SaveUserListToFile(MainWindow.AppPath & "\System\usl")

                End If

                My.Settings.LicenseAgreement = True
                ' Re-queried so the entry just inserted at index 0 can be found and made
                ' CurrentUser.
                UserDP = From usr In StartWin.ListOfUsers
                         Where LCase(usr.NewWinLogin) = CUserName

                If UserDP.Count <> 0 Then StartWin.CurrentUser = UserDP(0)

                StartWin.IsTrialLabel.Content = ""

            Case Is = "2"

                StartWin.IsTrialLabel.Content = ""

                If UserDP.Count <> 0 Then

                    StartWin.UserNameTextBlock.Content = UserDP(0).NewUserName
                    StartWin.UserSurnameTextBlock.Content = UserDP(0).NewUserSurname
                    StartWin.WindowsLoginLabel.Content = UserDP(0).NewWinLogin
                    StartWin.UserEmailTextBlock.Content = UserDP(0).NewUserEmail
                    StartWin.UserTypeTextBlock.Content = UserDP(0).NewUserAccountType
                    StartWin.UserGroupTextBlock.Content = UserDP(0).NewUserGroup

                    StartWin.UserStatusTextBlock.Content = "active"

                    StartWin.RegLicenseExp.Content = "perpetual"
                    StartWin.RegLicense.Content = "Valid"
                    StartWin.UserStatusTextBlock.Content = "Status: registered"
                    My.Settings.LicenseAgreement = True

                    'Search for current user in the list and register it !
                    UserDP = From usr In StartWin.ListOfUsers
                             Where LCase(usr.NewWinLogin) = CUserName

                    StartWin.CurrentUser = UserDP(0)

                Else
                    ' Placeholder names keep the initials code below working when the login is
                    ' missing from the local list.
                    StartWin.CurrentUser.NewUserName = "USER"
                    StartWin.CurrentUser.NewUserSurname = "Noname"
                    StartWin.CurrentUser.NewUserNameAndSurname = "USER Noname"
                    Dim msgwin As New MessageWindow("NoUserInDomain", CUserName)
                    msgwin.ShowDialog()

                End If

            Case Is = "3"
                StartWin.CurrentUser.NewUserName = "USER"
                StartWin.CurrentUser.NewUserSurname = "Noname"
                StartWin.CurrentUser.NewUserNameAndSurname = "USER Noname"
                Dim msgwin As New MessageWindow("ReadDomain_List_Error", "")
                msgwin.ShowDialog()

        End Select
        RealName = StartWin.CurrentUser.NewUserName
        RealSurname = StartWin.CurrentUser.NewUserSurname
        StartWin.UserNameSurname.Content = RealName & "." & RealSurname
        ' Initials are the first letter of name and surname in capitals, e.g. "USER"/"Noname"
        ' gives "USER.Noname" and "UN"; Substring(0, 1) throws if either value is empty.
        StartWin.UserNameSurnamePrefix.Text = UCase(RealName.Substring(0, 1)) & UCase(RealSurname.Substring(0, 1))

        StartWin.UserNameSurnameTop.Content = RealName & "." & RealSurname
        StartWin.UserNameSurnamePrefixTop.Text = UCase(RealName.Substring(0, 1)) & UCase(RealSurname.Substring(0, 1))


        ' "admin" reaches this label only via ReadDomain_List's match or, in case "2", from the
        ' stored account type of a listed user.
        If StartWin.UserTypeTextBlock.Content = "admin" Then
            StartWin.AdminButton.IsEnabled = True
            StartWin.AdminButton.Foreground = New Media.SolidColorBrush(Media.Colors.DodgerBlue)
            StartWin.UserPathTextBox.Foreground = New Media.SolidColorBrush(Media.Colors.Silver)
        Else
            StartWin.AdminButton.IsEnabled = False
            StartWin.AdminButton.Foreground = New Media.SolidColorBrush(Media.Colors.Silver)
            StartWin.UserPathTextBox.Foreground = New Media.SolidColorBrush(Media.Colors.White)
        End If
    End Function

    ''' <summary>
    ''' Hides the password change, reset and logout controls on the main window.
    ''' </summary>
    Sub HideObsoleteObjects()
        Dim StartWin As MainWindow = Application.Current.Windows(0)
        StartWin.ChangePassButton.Visibility = Visibility.Hidden
        StartWin.ResetPassStackPanel.Visibility = Visibility.Hidden
        StartWin.LogoutButton.Visibility = Visibility.Hidden
        StartWin.AdminChangeUserPassButton.Visibility = Visibility.Hidden
        StartWin.Pass1Title.Visibility = Visibility.Hidden
        StartWin.NewPass1TextBox.Visibility = Visibility.Hidden
        StartWin.Pass2Title.Visibility = Visibility.Hidden
        StartWin.NewPass2TextBox.Visibility = Visibility.Hidden

    End Sub

    ''' <summary>
    ''' UTF-8 bytes to Base64, e.g. "Anna" gives "QW5uYQ==". Empty input reaches no Return, so the
    ''' result is Nothing, which concatenates into the URL as an empty field.
    ''' </summary>
    Friend Function Encode(pass As String)
        Dim encoded As String
        If pass <> "" Then
            Dim ToEncode As String = pass
            Dim Bytes_ As Byte() = System.Text.Encoding.UTF8.GetBytes(ToEncode)
            encoded = Convert.ToBase64String(Bytes_)
            Return encoded
        End If
    End Function

    ''' <summary>
    ''' Inverse of Encode; empty input returns Nothing, and non-Base64 text throws FormatException.
    ''' </summary>
    Friend Function Decode(pass As String)
        Dim decoded As String
        If pass <> "" Then
            Dim Bytes_ As Byte() = Convert.FromBase64String(pass)
            decoded = System.Text.Encoding.UTF8.GetString(Bytes_)
            Return decoded
        End If


    End Function
    ''' <summary>
    ''' True means invalid: any non-letter or fewer than two characters ("J" and "Ann-Marie" fail,
    ''' "Jo" passes). Falling off the end returns False, the Boolean default.
    ''' </summary>
    Function ValidateRegTextWrong(t As TextBox) As Boolean


        Dim CheckString As String = t.Text
        If (From c In CheckString Where Not Char.IsLetter(c)).Count <> 0 Or t.Text.Length < 2 Then
            t.BorderBrush = New Media.SolidColorBrush(Media.Colors.Red)
            Return True

        End If
    End Function
    Function ValidateRegTextWrongWithSpace(t As TextBox) As Boolean
        ' Spaces are removed for the letter test, but the length check uses the original text, so
        ' "A " passes.
        Dim CheckString As String = t.Text.Replace(" ", "")
        If (From c In CheckString Where Not Char.IsLetter(c)).Count <> 0 Or t.Text.Length < 2 Then
            t.BorderBrush = New Media.SolidColorBrush(Media.Colors.Red)
            Return True
        End If
    End Function

    Function ValidateRegTextSpaceNotAllowed(t As TextBox) As Boolean
        ' Only spaces are rejected; an empty box passes.
        If t.Text.Contains(" ") Then
            t.BorderBrush = New Media.SolidColorBrush(Media.Colors.Red)
            Return True

        End If
    End Function
    Function IsValidEmail(t As TextBox)
        Dim sPattern As String = "^[a-zA-Z0-9_.-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,3}$"
        If Regex.Match(t.Text, sPattern).Success = True Then
            Return True
        Else
            t.BorderBrush = New Media.SolidColorBrush(Media.Colors.Red)
            Return False
        End If
    End Function
    Function IsValidPass(t As PasswordBox)
        ' At least one character from the set is required, so an empty password fails; no border
        ' is coloured.
        Dim sPattern As String = "^[a-zA-Z0-9!_.-]+$"
        If Regex.Match(t.Password, sPattern).Success = True Then
            Return True
        Else
            Return False
        End If
    End Function
End Module
