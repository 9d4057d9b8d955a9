' Chooses a priority picture for a bound string by exact match. "Low", "Normal" and "High" map to
' the priority1, priority2 and priority3 images from the packaged Images folder.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

Public Class ImagePriorityConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Priority = TryCast(value, String)
        ' Only the Source of this throwaway Image is returned; for unmatched values it is still
        ' Nothing, so the bound image shows nothing.
        Dim ImgSource As Image = New Image
        ' Matching uses the = operator on the whole string, so values with extra spaces, such as
        ' "Low ", fall through to the empty result.
        If Priority IsNot Nothing AndAlso Priority = "Low" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/priority1.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return priority img1
        ElseIf Priority IsNot Nothing AndAlso Priority = "Normal" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/priority2.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return priority img2
        ElseIf Priority IsNot Nothing AndAlso Priority = "High" Then
            Dim img1 As New BitmapImage(New Uri("pack://application:,,,/Images/priority3.jpg"))
            ImgSource.Source = img1
            Return (ImgSource.Source) 'return priority img 3
        Else
            Return (ImgSource.Source)

        End If

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
