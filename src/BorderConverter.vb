' Maps a bound string to a border brush using the same ordered setting checks as
' BackgroundConverter. Each of the six MainNode settings gets its own colour, any CauseType
' setting gives light pink, and everything else gets white smoke.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Public Class BorderConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim val = TryCast(value, String)
        ' Checks run top to bottom and stop at the first setting the string contains; a null or
        ' non-string value skips every branch and falls to the last one.
        If val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode1) Then
            Return Brushes.Lavender
        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode2) Then
            Return Brushes.LightBlue
        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode3) Then
            Return Brushes.PapayaWhip
        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode4) Then
            Return Brushes.Violet
        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode5) Then
            Return Brushes.PaleGreen
        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode6) Then
            Return Brushes.Gainsboro
        ElseIf val IsNot Nothing AndAlso (val.Contains(My.Settings.CauseType1) Or val.Contains(My.Settings.CauseType2) Or val.Contains(My.Settings.CauseType3)) Then
            Return Brushes.LightPink
        Else
            Return Brushes.WhiteSmoke
        End If
    End Function

    ''' <summary>
    ''' Conversion is one-way only; a two-way binding that writes back would hit this exception.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
