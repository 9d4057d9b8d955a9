' Picks a row background for a bound string by checking, in order, which configured setting value
' it contains. The six MainNode settings alternate between a white brush and the hex string
' "#FAFAFA". Any of three CauseType settings gives light coral, and anything else, including
' non-string values, is transparent.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Public Class BackgroundConverter : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

        Dim val = TryCast(value, String)
        ' The first matching branch wins, so a string containing both a MainNode value and a
        ' CauseType value gets the MainNode colour.
        If val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode1) Then
            Return Brushes.White

        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode2) Then
            Return "#FAFAFA"

        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode3) Then
            Return Brushes.White

        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode4) Then
            Return "#FAFAFA"

        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode5) Then
            Return Brushes.White

        ElseIf val IsNot Nothing AndAlso val.Contains(My.Settings.MainNode6) Then
            Return "#FAFAFA"

        ElseIf val IsNot Nothing AndAlso (val.Contains(My.Settings.CauseType1) Or val.Contains(My.Settings.CauseType2) Or val.Contains(My.Settings.CauseType3)) Then
            Return Brushes.LightCoral
        Else
            Return Brushes.Transparent

        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

End Class
