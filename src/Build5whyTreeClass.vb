' Builds a read-only panel for one cause's five-why chain and adds it to the main window's
' five-why grid at a given cell. The constructor stacks, top to bottom, a colored cause-type
' label, two name labels, a row with edit and copy buttons, and a disabled TreeView whose nested
' items hold the why texts. Both buttons carry nodeTag in their Tag. The click handlers use that
' tag to find the matching Family or FamilyMember in MainWindow.GroupFamilies, and then either
' open a DataPanelWindow for it or store its WhyList in MainWindow.FiveWhyCopy. Every failure is
' shown in a MessageWindow instead of being rethrown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class Build5whyTreeClass
    ''' <summary>
    ''' Tree of the why chain; each instance owns one tree, and the constructor places it as the
    ''' last child of the panel.
    ''' </summary>
    Public FivewhyTree As New TreeView

    ''' <summary>
    ''' Slist must hold at least five entries, since indexes 0 to 4 are read; with fewer, the index
    ''' error lands in the Catch, an error dialog appears and no panel is added to the grid. Empty
    ''' strings end the visible chain.
    ''' </summary>
    Public Sub New(RootCauseName As String, MainRootCauseName As String, RootCauseType As String,
                   Slist As List(Of String), GridCol As Integer, GridRow As Integer, nodeTag As Integer)
        Try
            ' Assumes the application's first window is the MainWindow; its resources supply every
            ' style used below, and its FiveWhyGrid receives the finished panel.
            Dim W1 As MainWindow = Application.Current.Windows(0)
            FivewhyTree.FontFamily = New FontFamily("./#Segoe UI")
            FivewhyTree.FontSize = My.Settings.MainNodeFontSize
            FivewhyTree.BorderThickness = New Thickness(0)
            FivewhyTree.Focusable = False
            FivewhyTree.FocusVisualStyle = Nothing
            ' Disabling the tree makes it display-only: items cannot be selected or collapsed,
            ' which is why each item is set expanded when it is created.
            FivewhyTree.IsEnabled = False
            FivewhyTree.Margin = New Thickness(5, 10, 0, 0)
            FivewhyTree.HorizontalAlignment = HorizontalAlignment.Stretch
            FivewhyTree.VerticalContentAlignment = VerticalAlignment.Stretch

            ' With horizontal scrolling off, the tree's width follows its column instead of
            ' growing with long why texts.
            ScrollViewer.SetHorizontalScrollBarVisibility(FivewhyTree, ScrollBarVisibility.Disabled)

            ' Used as both width and height of every arrow icon.
            Dim width As Int32 = 30

            Dim HeaderNodes1 As New StackPanel
            HeaderNodes1.Orientation = Orientation.Vertical


            Dim HeaderNodes2 As New StackPanel
            HeaderNodes2.Orientation = Orientation.Horizontal
            HeaderNodes2.Margin = New Thickness(15, 0, 0, 0)
            HeaderNodes2.HorizontalAlignment = System.Windows.HorizontalAlignment.Left

            Dim CauseTypeLabel As New Label
            CauseTypeLabel.Content = RootCauseType
            CauseTypeLabel.Style = W1.FindResource("StyleLabel2")
            ' Any other cause type keeps whatever background StyleLabel2 gives.
            Select Case RootCauseType
                Case "Root Cause"
                    CauseTypeLabel.Background = New SolidColorBrush(Colors.Red)
                Case "Escape Point"
                    CauseTypeLabel.Background = New SolidColorBrush(Colors.DarkOrange)
                Case "Systemic Issue"
                    CauseTypeLabel.Background = New SolidColorBrush(Colors.Blue)
            End Select

            Dim MainCauseLabel As New Label
            MainCauseLabel.FontWeight = FontWeights.Bold
            MainCauseLabel.Content = MainRootCauseName
            MainCauseLabel.Style = W1.FindResource("StyleLabel1")

            Dim CauseLabel As New Label
            CauseLabel.Content = RootCauseName
            CauseLabel.Style = W1.FindResource("StyleLabel1")
            Dim ButtonEdit As New Button
            Dim bitmap = New BitmapImage(New Uri("pack://application:,,,/Images/edit.jpg"))
            Dim img = New Image()
            img.Source = bitmap
            ButtonEdit.Width = 20
            ButtonEdit.Height = 20
            ButtonEdit.Content = img
            ButtonEdit.Style = W1.FindResource("StyleButtonSubMenu")
            ButtonEdit.Margin = New Thickness(5, 10, 0, 0)
            ButtonEdit.HorizontalAlignment = HorizontalAlignment.Left
            ' The click handlers compare this tag with Family.Tag and FamilyMember.Tag to find the
            ' record the panel shows.
            ButtonEdit.Tag = nodeTag
            ButtonEdit.Name = "FiveWhyEditButton"
            AddHandler ButtonEdit.Click, AddressOf FiveWhyEditButton_Click

            Dim ButtonCopy As New Button
            bitmap = New BitmapImage(New Uri("pack://application:,,,/Images/copy.jpg"))
            img = New Image()
            img.Source = bitmap
            ButtonCopy.Width = 20
            ButtonCopy.Height = 20
            ButtonCopy.Content = img
            ButtonCopy.Style = W1.FindResource("StyleButtonSubMenu")
            ButtonCopy.Margin = New Thickness(5, 10, 0, 0)
            ButtonCopy.HorizontalAlignment = HorizontalAlignment.Left
            ButtonCopy.Tag = nodeTag
            AddHandler ButtonCopy.Click, AddressOf FiveWhyCopyButton_Click

            'Why 1
            Dim TN0 As New TreeViewItem
            ' Each why level is a TreeViewItem whose header is an arrow icon next to the why text;
            ' the five blocks differ only in the Slist index they read.
            Dim header = New StackPanel()
            header.Orientation = Orientation.Horizontal
            Dim Pimage0 As New Image()
            Pimage0.Source = New BitmapImage(
   New Uri("pack://application:,,,/Images/WhyArrow1.jpg"))
            Pimage0.Width = width
            Pimage0.Height = width
            Dim Tb0 As New TextBlock
            Tb0.Style = W1.FindResource("StyleTextBlock1")
            Tb0.Text = Slist(0)
            header.Children.Add(Pimage0)
            header.Children.Add(Tb0)
            TN0.Header = header
            TN0.IsExpanded = True
            'Why 2
            Dim TN1 As New TreeViewItem
            Dim header1 = New StackPanel()
            header1.Orientation = Orientation.Horizontal
            Dim Pimage1 As New Image()
            Pimage1.Source = New BitmapImage(
   New Uri("pack://application:,,,/Images/WhyArrow1.jpg"))
            Pimage1.Width = width
            Pimage1.Height = width
            Dim Tb1 As New TextBlock
            Tb1.Style = W1.FindResource("StyleTextBlock1")
            Tb1.Text = Slist(1)
            header1.Children.Add(Pimage1)
            header1.Children.Add(Tb1)
            TN1.Header = header1
            TN1.IsExpanded = True

            'Why 3
            Dim TN2 As New TreeViewItem
            Dim header2 = New StackPanel()
            header2.Orientation = Orientation.Horizontal
            Dim Pimage2 As New Image()
            Pimage2.Source = New BitmapImage(
   New Uri("pack://application:,,,/Images/WhyArrow1.jpg"))
            Pimage2.Width = width
            Pimage2.Height = width
            Dim Tb2 As New TextBlock
            Tb2.Style = W1.FindResource("StyleTextBlock1")
            Tb2.Text = Slist(2)
            header2.Children.Add(Pimage2)
            header2.Children.Add(Tb2)
            TN2.Header = header2
            TN2.IsExpanded = True

            'Why 4
            Dim TN3 As New TreeViewItem
            Dim header3 = New StackPanel()
            header3.Orientation = Orientation.Horizontal
            Dim Pimage3 As New Image()
            Pimage3.Source = New BitmapImage(
   New Uri("pack://application:,,,/Images/WhyArrow1.jpg"))
            Pimage3.Width = width
            Pimage3.Height = width
            Dim Tb3 As New TextBlock
            Tb3.Style = W1.FindResource("StyleTextBlock1")
            Tb3.Text = Slist(3)
            header3.Children.Add(Pimage3)
            header3.Children.Add(Tb3)
            TN3.Header = header3
            TN3.IsExpanded = True

            'Why 5
            Dim TN4 As New TreeViewItem
            Dim header4 = New StackPanel()
            header4.Orientation = Orientation.Horizontal
            Dim Pimage4 As New Image()
            Pimage4.Source = New BitmapImage(
   New Uri("pack://application:,,,/Images/WhyArrow1.jpg"))
            Pimage4.Width = width
            Pimage4.Height = width
            Dim Tb4 As New TextBlock
            Tb4.Style = W1.FindResource("StyleTextBlock1")
            Tb4.Text = Slist(4)
            header4.Children.Add(Pimage4)
            header4.Children.Add(Tb4)
            TN4.Header = header4
            TN4.IsExpanded = True

            ' Each level is nested under the previous one only when its own text is non-empty. A
            ' level shows only if every level above it is attached too, so the visible chain stops
            ' at the first empty entry. For example, {"a","b","","d",""} shows only "a" and "b".
            If Tb1.Text <> "" Then
                TN0.Items.Add(TN1)
            End If

            If Tb2.Text <> "" Then
                TN1.Items.Add(TN2)
            End If

            If Tb3.Text <> "" Then
                TN2.Items.Add(TN3)
            End If

            If Tb4.Text <> "" Then
                TN3.Items.Add(TN4)
            End If

            ' If the first why is empty, the tree stays empty, even when later entries have text.
            If Tb0.Text <> "" Then
                FivewhyTree.Items.Add(TN0)
            End If
            ' Marks the highest-numbered non-empty why in blue, checking from the fifth down to
            ' the first. For {"a","b","c","",""}, "c" is colored.
            If Tb4.Text <> "" Then
                Tb4.Foreground = New SolidColorBrush(Colors.Blue)
            ElseIf Tb3.Text <> "" Then
                Tb3.Foreground = New SolidColorBrush(Colors.Blue)
            ElseIf Tb2.Text <> "" Then
                Tb2.Foreground = New SolidColorBrush(Colors.Blue)
            ElseIf Tb1.Text <> "" Then
                Tb1.Foreground = New SolidColorBrush(Colors.Blue)
            ElseIf Tb0.Text <> "" Then
                Tb0.Foreground = New SolidColorBrush(Colors.Blue)
            End If

            ' The order of these Add calls sets the vertical layout: type label, main cause,
            ' cause, button row, then tree.
            HeaderNodes2.Children.Add(ButtonEdit)
            HeaderNodes2.Children.Add(ButtonCopy)
            HeaderNodes1.Children.Add(CauseTypeLabel)
            HeaderNodes1.Children.Add(MainCauseLabel)
            HeaderNodes1.Children.Add(CauseLabel)
            HeaderNodes1.Children.Add(HeaderNodes2)
            HeaderNodes1.Children.Add(FivewhyTree)

            ' Grid attached properties only take effect because the panel is added to FiveWhyGrid
            ' on the next line; GridCol and GridRow pick its cell there.
            HeaderNodes1.SetValue(Grid.ColumnProperty, GridCol)
            HeaderNodes1.SetValue(Grid.RowProperty, GridRow)
            W1.FiveWhyGrid.Children.Add(HeaderNodes1)
        Catch ex As Exception
            Dim msg As New MessageWindow("GeneralErr", ex.Message)
            msg.ShowDialog()
        End Try
    End Sub

    ''' <summary>
    ''' Searches every group, and within each family checks the family's own tag before its members'
    ''' tags. The first match opens a modal DataPanelWindow in "FiveWhyEditButton" mode with that
    ''' record's fields, and Exit Sub stops the search. If nothing matches, nothing happens.
    ''' </summary>
    Private Sub FiveWhyEditButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            For Each group In MainWindow.GroupFamilies
                For Each fam As Family In group
                    ' sender is typed Object, so .tag is resolved late-bound at run time; a
                    ' mismatch or a missing property lands in the Catch.
                    If sender.tag = fam.Tag Then
                        ' For a family, the member-name argument is passed as an empty string.
                        Dim X As New DataPanelWindow("FiveWhyEditButton", fam.CategoryName, fam.Tag, fam.Name, "", fam.Weight, fam.Action,
                     fam.CorrectiveAction, fam.StartDate, fam.CaImplementedDate, fam.CloseDate, fam.Owner, fam.Status,
                     fam.Mark, fam.Priority, fam.WhyList, fam.CaDescription, fam.CaResponsible, fam.CauseMechanism, fam.CauseMechanismImage)
                        X.ShowDialog()
                        Exit Sub
                    Else

                        For Each Member As FamilyMember In fam.Members
                            If sender.tag = Member.Tag Then
                                ' For a member, both the owning family's name and the member's own
                                ' name are passed.
                                Dim X As New DataPanelWindow("FiveWhyEditButton", Member.CategoryName, Member.Tag, fam.Name, Member.Name, Member.Weight, Member.Action,
                        Member.CorrectiveAction, Member.StartDate, Member.CaImplementedDate, Member.CloseDate, Member.Owner, Member.Status,
                        Member.Mark, Member.Priority, Member.WhyList, Member.CaDescription, Member.CaResponsible, Member.CauseMechanism, Member.CauseMechanismImage)
                                X.ShowDialog()
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            Next

        Catch ex As Exception
            Dim msg As New MessageWindow("GeneralErr", ex.Message)
            msg.ShowDialog()
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same search order as the edit handler, but on a match it puts that record's WhyList
    ''' into the shared MainWindow.FiveWhyCopy and shows a confirmation dialog; only the first match
    ''' is used.
    ''' </summary>
    Private Sub FiveWhyCopyButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            For Each group In MainWindow.GroupFamilies
                For Each fam As Family In group
                    If sender.tag = fam.Tag Then
                        ' The value in FiveWhyCopy replaces any earlier one; nothing in this
                        ' handler reads it back.
                        MainWindow.FiveWhyCopy = fam.WhyList
                        Dim X As New MessageWindow("Copy5WhyMessage", "")
                        X.ShowDialog()
                        Exit Sub
                    Else
                        For Each Member As FamilyMember In fam.Members
                            If sender.tag = Member.Tag Then
                                MainWindow.FiveWhyCopy = Member.WhyList
                                Dim X As New MessageWindow("Copy5WhyMessage", "")
                                X.ShowDialog()
                                Exit Sub
                            End If
                        Next
                    End If
                Next
            Next
        Catch ex As Exception
            ' Errors from the search or from the dialogs are shown to the user and not passed on
            ' to the caller.
            Dim msg As New MessageWindow("GeneralErr", ex.Message)
            msg.ShowDialog()
        End Try
    End Sub

End Class
