' Maps a Status string to a status picture from the packaged Images folder. "Open", "Closed" and
' "Suspended" each get their own image, and any other value, null or non-string, gets none.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class ImageStatusConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Status = TryCast(value, String)
        ' The Image is never shown itself; it only carries the BitmapImage whose Source is
        ' returned, and its Source stays Nothing when no status matches.
        Dim ImgSource As Image = New Image
        If Status IsNot Nothing AndAlso Status = "Open" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/openStatus.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return status img with value - open
        ElseIf Status IsNot Nothing AndAlso Status = "Closed" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/closeStatus.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return status img with value - closed
        ElseIf Status IsNot Nothing AndAlso Status = "Suspended" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/suspendedStatus.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return status img with value - suspended
        Else
            Return (ImgSource.Source)

        End If

    End Function

    ''' <summary>
    ''' Binding is one-way only; any attempt to convert back throws.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
