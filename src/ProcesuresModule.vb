' Holds shared helpers that all reach the main window through Application.Current.Windows(0), so
' they rely on a MainWindow being the first open window. They reset the new-project object,
' rebuild the five-why grid, save the current project after a confirmation dialog, and report a
' project opening to a usage log over HTTP. CreateListof5Why attaches SaveButton_Click to the save
' button it creates, so the grid's save button always goes through that confirmation. Errors in
' the grid and save code are shown in a MessageWindow, while failures in the usage log are
' silently ignored.
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module ProcesuresModule
    ''' <summary>
    ''' A public module-level field, so any code in the project can read or replace this service
    ''' address.
    ''' </summary>
    Public KEPServicePath As String = "http://kepshost.example:8732/KEPSAuthorizationService/"

    Public Sub ClearNewProjectBelvalixClass()
        Dim myWindow As MainWindow = CType(Application.Current.Windows(0), MainWindow)
        myWindow.NewBelvalixProject = Nothing
        myWindow.NewBelvalixProject = New NewBelvalixProjectClass

        ' The fields are reset even after construction, so they end up empty or False whatever
        ' defaults the constructor sets; the two Clear calls would throw if the constructor left
        ' either collection as Nothing.
        myWindow.NewBelvalixProject.ProjectUsers.Clear()
        myWindow.NewBelvalixProject.ProjectCreationDate = Nothing
        myWindow.NewBelvalixProject.ProjectHistory.Clear()
        myWindow.NewBelvalixProject.ProjectName = ""
        myWindow.NewBelvalixProject.ProjectOwner = Nothing
        myWindow.NewBelvalixProject.ProjectCAnumber = ""
        myWindow.NewBelvalixProject.ProjectCAnumberLink = ""
        myWindow.NewBelvalixProject.ProjectSubGroup = ""
        myWindow.NewBelvalixProject.ProjectWrikeTaskFolder = ""
        myWindow.NewBelvalixProject.ProjectPlantName = ""
        myWindow.NewBelvalixProject.ProjectIsFinished = False
        myWindow.NewBelvalixProject.ProjectIsEnglish = False
        myWindow.NewBelvalixProject.ProjectIsCustomerReturn = False
        myWindow.NewBelvalixProject.ProjectIsOtherType = False
    End Sub

    ''' <summary>
    ''' Rebuilds the five-why grid from scratch: a header row with a save button, two column
    ''' splitters, and one tree for each family or member whose first why entry is filled in.
    ''' </summary>
    Public Sub CreateListof5Why()
        Try
            Dim myWindow As MainWindow = CType(Application.Current.Windows(0), MainWindow)
            myWindow.FiveWhyGrid.Children.Clear()
            ' Keeps the first three row definitions (rows 0 to 2) and removes the rest; with 5
            ' rows it removes 2 starting at index 3. With fewer than three rows, the count is
            ' negative, and the exception is caught and shown below.
            myWindow.FiveWhyGrid.RowDefinitions.RemoveRange(3, myWindow.FiveWhyGrid.RowDefinitions.Count - 3)

            ' The header background spans all seven columns of row 0.
            Dim border1 As New Border
            border1.Background = New SolidColorBrush(Colors.AliceBlue)
            border1.SetValue(Grid.ColumnProperty, 0)
            border1.SetValue(Grid.RowProperty, 0)
            border1.SetValue(Grid.ColumnSpanProperty, 7)
            myWindow.FiveWhyGrid.Children.Add(border1)
            Dim btn As New Controls.Button
            Dim btnImage As New Uri("pack://application:,,,/Images/save.jpg")
            Dim bitmapImage As New Imaging.BitmapImage(btnImage)
            Dim myImage As New Controls.Image
            myImage.Source = bitmapImage
            btn.Width = 20.0
            btn.Height = 20.0
            btn.Content = myImage
            btn.Style = CType(myWindow.FindResource("StyleButtonSubMenu"), Style)
            btn.HorizontalAlignment = HorizontalAlignment.Left
            btn.SetValue(Grid.ColumnProperty, 1)    ' Set column to 1
            btn.SetValue(Grid.RowProperty, 0)      ' Set row to 0
            btn.ToolTip = "Save Project"
            ' The save button follows the enabled state of StackPanel0, so saving is blocked
            ' whenever that panel is disabled.
            If myWindow.StackPanel0.IsEnabled = False Then
                btn.IsEnabled = False
            End If
            AddHandler btn.Click, AddressOf SaveButton_Click
            myWindow.FiveWhyGrid.Children.Add(btn)


            ' Both splitters span rows 0 to 2, so they resize columns for the header and the first
            ' two tree rows; rows added later are not covered.
            Dim gridSplitter1 As New GridSplitter
            gridSplitter1.SetValue(Grid.ColumnProperty, 2)
            gridSplitter1.SetValue(Grid.RowProperty, 0)
            gridSplitter1.SetValue(Grid.RowSpanProperty, 3)
            gridSplitter1.Width = 5
            gridSplitter1.ResizeDirection = GridResizeDirection.Columns
            gridSplitter1.HorizontalAlignment = HorizontalAlignment.Left
            myWindow.FiveWhyGrid.Children.Add(gridSplitter1)
            Dim gridSplitter3 As New GridSplitter
            gridSplitter3.SetValue(Grid.ColumnProperty, 3)
            gridSplitter3.SetValue(Grid.RowProperty, 0)
            gridSplitter3.SetValue(Grid.RowSpanProperty, 3)
            gridSplitter3.Width = 5
            gridSplitter3.ResizeDirection = GridResizeDirection.Columns
            gridSplitter3.HorizontalAlignment = HorizontalAlignment.Left
            myWindow.FiveWhyGrid.Children.Add(gridSplitter3)

            ' treeColumn (1 to 3) and treeRow (from 1) place each tree. Example: the sixth
            ' tree goes to column 3, row 2; then treeRow becomes 3 and a 450 pixel row is added, even
            ' if no tree follows.
            Dim treeRow As Integer = 1
            Dim treeColumn As Integer = 1
            ' Each family's tree is placed before the trees of its members, so families and their
            ' members fill the grid in one running sequence.
            For Each group In MainWindow.GroupFamilies
                For Each fam As Family In group

                    ' An empty first entry skips only the family's own tree; its members are still
                    ' checked. A WhyList with no elements throws here and stops the whole build.
                    If fam.WhyList(0) <> "" Then
                        Dim why5 As New Build5whyTreeClass(fam.Name, "", fam.Mark, fam.WhyList, treeColumn, treeRow, fam.Tag)
                        treeColumn = treeColumn + 1
                        If treeColumn = 4 Then
                            treeColumn = 1
                            treeRow = treeRow + 1
                            If treeRow > 2 Then
                                Dim newRow As New RowDefinition
                                newRow.Height = New GridLength(450)
                                myWindow.FiveWhyGrid.RowDefinitions.Add(newRow)
                            End If
                        End If
                    End If
                    For Each member As FamilyMember In fam.Members
                        If member.WhyList(0) <> "" Then
                            ' Members pass their family's name as the second argument, while
                            ' families pass an empty string; the new instance is not kept, and
                            ' only the constructor call with the computed position runs.
                            Dim why5 As New Build5whyTreeClass(member.Name, fam.Name, member.Mark, member.WhyList, treeColumn, treeRow, member.Tag)
                            treeColumn = treeColumn + 1
                            If treeColumn = 4 Then
                                treeColumn = 1
                                treeRow = treeRow + 1
                                If treeRow > 2 Then
                                    Dim newRow As New RowDefinition
                                    newRow.Height = New GridLength(450)
                                    myWindow.FiveWhyGrid.RowDefinitions.Add(newRow)
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            Dim newForm1 As New MessageWindow("GeneralErr", ex.Message)
            newForm1.ShowDialog()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Saves to CurrentProjectFullPath only when the dialog returns "OK"; any other result leaves
    ''' the project unsaved.
    ''' </summary>
    Friend Sub SaveButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try

            Dim mywindow As MainWindow = CType(Application.Current.Windows(0), MainWindow)
            Dim TempResultWindow1 As New MessageWindow("SaveProject", "")
            TempResultWindow1.ShowDialog()
            If TempResultWindow1.Result = "OK" Then
                mywindow.Save(MainWindow.CurrentProjectFullPath)
            End If
        Catch ex As Exception
            Dim newForm1 As New MessageWindow("GeneralErr", ex.Message)
            newForm1.ShowDialog()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Being Async Sub, callers cannot await it, and every error, including a network failure, is
    ''' swallowed by the empty Catch.
    ''' </summary>
    Public Async Sub LogServerOpenFile(projectName As String)
        Try
            ' The query value joins today's date, the user name, the project name and the domain,
            ' each followed by "*"; only the project name is escaped, so spaces or an ampersand in
            ' it cannot break the query.
            Dim logUrl As String = "http://usagelog.example/belvalix/Reg/90438049384343904390.php?djslkdjsdjsldksjldkjsdsdhsoiduysoid=" & Format(Date.Today, "yyyy-MM-dd") & "*" & Environment.UserName & "*" & Uri.EscapeDataString(projectName) & "*" & Environment.UserDomainName & "*"
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(logUrl)
            ' The response body is never read; closing it releases the connection.
            Dim response As WebResponse = Await request.GetResponseAsync()
            response.Close()
        Catch
        End Try

    End Sub
End Module
