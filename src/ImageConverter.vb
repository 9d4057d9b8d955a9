' Maps a NodeLevel string to an icon loaded from the application's packaged Images resources. "0"
' gives N0.ico, "1" gives N1.ico, and any other value yields no image.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class ImageConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim NodeLevel = TryCast(value, String)
        ' The Image control only serves as a holder; its Source starts as Nothing, which is what
        ' the final branch returns.
        Dim imgSource As Image = New Image
        If NodeLevel IsNot Nothing AndAlso NodeLevel = "0" Then
            ' A new BitmapImage is built on every call, so each bound row loads its own instance.
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/N0.ico"))
            imgSource.Source = img1
            Return (imgSource.Source) 'Return front control icon (N0)
        ElseIf NodeLevel IsNot Nothing AndAlso NodeLevel = "1" Then
            Dim img2 As New BitmapImage(New Uri("pack://application:,,,/Images/N1.ico"))
            imgSource.Source = img2
            Return (imgSource.Source) 'Return front control icon (N1)
        Else
            Return (imgSource.Source)

        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
