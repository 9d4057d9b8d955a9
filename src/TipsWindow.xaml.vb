Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

''' <summary>
''' Help dialog that builds its five tips in code, since the text depends on the language setting.
''' </summary>
Public Class TipsWindow
    Public Result As String

    Dim s1 As String
    Dim s11 As String
    Dim s2 As String
    Dim s22 As String
    Dim s3 As String
    Dim s33 As String
    Dim s4 As String
    Dim s44 As String
    Dim s5 As String
    Dim s55 As String
    Dim s6 As String
    Dim s66 As String
    Public Sub New()
        InitializeComponent()
        ' Languages fills the s fields that the loop reads, and it sets MainTitle and
        ' MessageButtonR, so it must run after InitializeComponent and before the loop.
        Languages()

        Dim ii As Integer
        ' Each pass adds three children in order: heading, body, picture.
        For ii = 1 To 5
            Dim message7a As New TextBlock
            message7a.Margin = New Thickness(0, 0, 5, 5)
            message7a.Height = 20
            message7a.FontFamily = New Media.FontFamily("./#Segoe UI")
            message7a.FontWeight = FontWeights.Bold
            message7a.FontSize = 14
            message7a.TextWrapping = TextWrapping.Wrap
            Select Case ii
                Case 1
                    message7a.Text = s1
                Case 2
                    message7a.Text = s2
                Case 3
                    message7a.Text = s3
                Case 4
                    message7a.Text = s4
                Case 5
                    message7a.Text = s5
            End Select
            TheStackPanel.Children.Add(message7a)

            Dim message7 As New TextBlock
            message7.Margin = New Thickness(0, 0, 5, 5)
            ' The fixed height does not grow with wrapped text, so lines beyond 70 pixels are not
            ' shown.
            message7.Height = 70
            message7.FontFamily = New Media.FontFamily("./#Segoe UI")
            message7.FontSize = 14
            message7.TextWrapping = TextWrapping.Wrap
            message7.TextWrapping = TextWrapping.Wrap
            Select Case ii
                Case 1
                    message7.Text = s11
                Case 2
                    message7.Text = s22
                Case 3
                    message7.Text = s33
                Case 4
                    message7.Text = s44
                Case 5
                    message7.Text = s55
            End Select
            TheStackPanel.Children.Add(message7)

            Dim image As New Image
            image.Height = 200
            ' With Fill, the picture is stretched to 200 pixels high by the panel width and does
            ' not keep its aspect ratio.
            image.Stretch = Media.Stretch.Fill
            image.Margin = New Thickness(0, 0, 0, 20)
            ' The loop counter picks the picture, so the bound of 5 must match both the tip1.jpg
            ' to tip5.jpg resources and the five heading and body string pairs.
            Dim bitmap As New BitmapImage(New Uri("pack://application:,,,/Images/tip" & ii & ".jpg"))
            image.Source = bitmap
            TheStackPanel.Children.Add(image)
        Next

    End Sub

    Private Sub CloseWindow_Click(sender As Object, e As RoutedEventArgs) Handles CloseWindow.Click
        ' In WPF, setting DialogResult closes a window opened with ShowDialog. Both buttons set
        ' False, so the caller cannot tell which one was pressed.
        Me.DialogResult = False
    End Sub

    Private Sub MessageButtonR_Click(sender As Object, e As RoutedEventArgs) Handles MessageButtonR.Click
        Me.DialogResult = False
    End Sub

    Sub Languages()
        ' Only the exact value "pol" selects Polish, and any other language setting falls back to
        ' English.
        If MainWindow.Language = "pol" Then
            MainTitle.Content = "Przydatne wskazówki"
            MessageButtonR.Content = "Zamknij"
            s1 = "Szybkie dodawanie głównych gałęzi drzewa Ishikawy"
            s11 = "Kliknij ""+"", aby dodać nową pozycję do drzewa. Dodana komórka zostanie automatycznie podświetlona, w celu bezpośredniego wpisania w niej tekstu. Po zakończeniu edycji, naciśnij 2x Enter, jeżeli ma zostać dodana kolejna pozycja. Jeżeli podświetlenie komórki nie jest widoczne, kliknij na nią dwa razy, aby rozpocząć edycję."
            s2 = "Rozszerzanie pionowe drzewa Ishikawy"
            s22 = "W celu rozszerzenia widoku drzewa Ishikawy, zmień położenie środkowej osi diagramu przy pomocy myszki przesuwając ją do góry, lub w dół."
            s3 = "Szybkie usuwanie dat zadania"
            s33 = "Aby wyczyścić pola ""Data rozpoczęcia"" zadania, oraz ""Data zakończenia"", kliknij dwukrotnie na wybrane wcześniej daty."
            s4 = "Zmiana wielkości czcionki"
            s44 = "Klikając dwukrotnie na głowę ryby Ishikawy, zmniejszysz czcionkę tekstu komórek drzewa. Zwiększenie czcionki następuje poprzez kliknięcie na ogon ryby."
            s5 = "Otwieranie okna edycji"
            s55 = "W celu otwarcia okna edycji danych, kliknij dwukrotnie na wybraną przyczynę na liście zadań."
        Else
            MainTitle.Content = "Useful tips"
            MessageButtonR.Content = "Close"
            s1 = "Quick addition of main nodes to the Ishikawa tree"
            s11 = "Click "" + "" to add a new item to the tree. The added cell will be automatically highlighted to directly insert the text in it. After editing, press 2x Enter if you would like to add another item. If the cell highlight is not visible, double-click it to start editing again."
            s2 = "Vertical expansion of the Ishikawa tree"
            s22 = "To extend the Ishikawa tree view, change the position of the central axis of the diagram with the mouse, moving it up or down."
            s3 = "Quick removal of task dates"
            s33 = "To clear the fields ""Start date"" of the task, and ""Finish date"", double-click on previously selected dates."
            s4 = "Changing the font size"
            s44 = "By double clicking on Ishikawa's fish head, you will reduce the text font of the tree's cells. The font is increased by clicking on the fish's tail."
            s5 = "Open the edit window"
            s55 = "To open the data editing window, double-click on the selected cause in the task list."
        End If
    End Sub
End Class
