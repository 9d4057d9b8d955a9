' Turns a bound string into a foreground brush. It gives light coral when the string contains any
' of the three CauseType settings, and alice blue for everything else, including null or
' non-string values.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Public Class ForegroundConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim val = TryCast(value, String)
        If val IsNot Nothing AndAlso (val.Contains(My.Settings.CauseType1) Or val.Contains(My.Settings.CauseType2) Or val.Contains(My.Settings.CauseType3)) Then
            Return Brushes.LightCoral
        Else
            Return Brushes.AliceBlue

        End If
    End Function

    ''' <summary>
    ''' Only Convert is supported, so bindings using this converter must not write back.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
