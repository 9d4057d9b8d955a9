' Formats a bound value with the date format pattern kept in the application settings, and shows
' an empty string when there is no value.
Imports System.Globalization
Imports System.Windows.Data

Public Class DateFormatConv : Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The comparison is late-bound, so an empty string also counts as Nothing here and takes
        ' this branch.
        If value = Nothing Then
            Return ""
        Else
            Return Format(value, My.Settings.DateFormat)
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
