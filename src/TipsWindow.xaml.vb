' Shows a dialog of five usage tips, built in code when the window is constructed. Languages first
' picks Polish or English strings from MainWindow.Language and stores them in the private tip
' fields. The constructor loop then turns each title/text pair into two TextBlocks plus an image
' from the application's resources. It appends all three to TheStackPanel in tip order. Both
' buttons close the window the same way, by setting DialogResult to False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

Public Class TipsWindow
    Public Result As String

    ''' <summary>
    ''' Tip titles and texts in the chosen language. Only Languages writes them, and only the
    ''' constructor loop reads them, matching the pair to the loop number 1 to 5.
    ''' </summary>
    Dim TipTitle1 As String
    Dim TipText1 As String
    Dim TipTitle2 As String
    Dim TipText2 As String
    Dim TipTitle3 As String
    Dim TipText3 As String
    Dim TipTitle4 As String
    Dim TipText4 As String
    Dim TipTitle5 As String
    Dim TipText5 As String
    Public Sub New()
        InitializeComponent()
        ' Languages fills the tip fields that the loop reads, and it sets MainTitle and
        ' MessageButtonR, so it must run after InitializeComponent and before the loop.
        Languages()

        Dim tip As Integer
        ' The bound of 5 must match the five field pairs and the images tip1.jpg through tip5.jpg.
        ' A tip number with no Case branch leaves that block's text at its default.
        For tip = 1 To 5
            Dim TipTitleBlock As New TextBlock
            TipTitleBlock.Margin = New Thickness(0, 0, 5, 5)
            ' The height is fixed, so a title that wraps to more than one line is clipped rather
            ' than growing the block.
            TipTitleBlock.Height = 20
            TipTitleBlock.FontFamily = New Media.FontFamily("./#Segoe UI")
            TipTitleBlock.FontWeight = FontWeights.Bold
            TipTitleBlock.FontSize = 14
            TipTitleBlock.TextWrapping = TextWrapping.Wrap
            Select Case tip
                Case 1
                    TipTitleBlock.Text = TipTitle1
                Case 2
                    TipTitleBlock.Text = TipTitle2
                Case 3
                    TipTitleBlock.Text = TipTitle3
                Case 4
                    TipTitleBlock.Text = TipTitle4
                Case 5
                    TipTitleBlock.Text = TipTitle5
            End Select
            TheStackPanel.Children.Add(TipTitleBlock)

            Dim TipTextBlock As New TextBlock
            TipTextBlock.Margin = New Thickness(0, 0, 5, 5)
            ' Body text also wraps inside a fixed 70-unit height, so longer text is cut off
            ' instead of pushing the image down.
            TipTextBlock.Height = 70
            TipTextBlock.FontFamily = New Media.FontFamily("./#Segoe UI")
            TipTextBlock.FontSize = 14
            TipTextBlock.TextWrapping = TextWrapping.Wrap
            Select Case tip
                Case 1
                    TipTextBlock.Text = TipText1
                Case 2
                    TipTextBlock.Text = TipText2
                Case 3
                    TipTextBlock.Text = TipText3
                Case 4
                    TipTextBlock.Text = TipText4
                Case 5
                    TipTextBlock.Text = TipText5
            End Select
            TheStackPanel.Children.Add(TipTextBlock)

            Dim image As New Image
            image.Height = 200
            ' Fill stretches the picture to the fixed 200-unit height and the panel's width,
            ' ignoring its aspect ratio.
            image.Stretch = Media.Stretch.Fill
            image.Margin = New Thickness(0, 0, 0, 20)
            Dim bitmap As New BitmapImage(New Uri("pack://application:,,,/Images/tip" & tip & ".jpg"))
            image.Source = bitmap
            TheStackPanel.Children.Add(image)
        Next

    End Sub

    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        ' Setting DialogResult closes the window, and ShowDialog returns False to the caller. WPF
        ' accepts this only when the window was opened with ShowDialog.
        Me.DialogResult = False
    End Sub

    Private Sub MessageButtonR_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonR.Click
        ' Same result as the close control, so the caller cannot tell which one was used.
        Me.DialogResult = False
    End Sub

    Sub Languages()
        ' Only the exact value "pol" selects Polish. Any other value, including Nothing, falls
        ' through to English.
        If MainWindow.Language = "pol" Then
            MainTitle.Content = "Przydatne wskazówki"
            MessageButtonR.Content = "Zamknij"
            TipTitle1 = "Szybkie dodawanie głównych gałęzi drzewa Ishikawy"
            TipText1 = "Kliknij ""+"", aby dodać nową pozycję do drzewa. Dodana komórka zostanie automatycznie podświetlona, w celu bezpośredniego wpisania w niej tekstu. Po zakończeniu edycji, naciśnij 2x Enter, jeżeli ma zostać dodana kolejna pozycja. Jeżeli podświetlenie komórki nie jest widoczne, kliknij na nią dwa razy, aby rozpocząć edycję."
            TipTitle2 = "Rozszerzanie pionowe drzewa Ishikawy"
            TipText2 = "W celu rozszerzenia widoku drzewa Ishikawy, zmień położenie środkowej osi diagramu przy pomocy myszki przesuwając ją do góry, lub w dół."
            TipTitle3 = "Szybkie usuwanie dat zadania"
            TipText3 = "Aby wyczyścić pola ""Data rozpoczęcia"" zadania, oraz ""Data zakończenia"", kliknij dwukrotnie na wybrane wcześniej daty."
            TipTitle4 = "Zmiana wielkości czcionki"
            TipText4 = "Klikając dwukrotnie na głowę ryby Ishikawy, zmniejszysz czcionkę tekstu komórek drzewa. Zwiększenie czcionki następuje poprzez kliknięcie na ogon ryby."
            TipTitle5 = "Otwieranie okna edycji"
            TipText5 = "W celu otwarcia okna edycji danych, kliknij dwukrotnie na wybraną przyczynę na liście zadań."
        Else
            MainTitle.Content = "Useful tips"
            MessageButtonR.Content = "Close"
            TipTitle1 = "Quick addition of main nodes to the Ishikawa tree"
            TipText1 = "Click "" + "" to add a new item to the tree. The added cell will be automatically highlighted to directly insert the text in it. After editing, press 2x Enter if you would like to add another item. If the cell highlight is not visible, double-click it to start editing again."
            TipTitle2 = "Vertical expansion of the Ishikawa tree"
            TipText2 = "To extend the Ishikawa tree view, change the position of the central axis of the diagram with the mouse, moving it up or down."
            TipTitle3 = "Quick removal of task dates"
            TipText3 = "To clear the fields ""Start date"" of the task, and ""Finish date"", double-click on previously selected dates."
            TipTitle4 = "Changing the font size"
            TipText4 = "By double clicking on Ishikawa's fish head, you will reduce the text font of the tree's cells. The font is increased by clicking on the fish's tail."
            TipTitle5 = "Open the edit window"
            TipText5 = "To open the data editing window, double-click on the selected cause in the task list."
        End If
    End Sub
End Class
