' Two WPF binding converters for time values. DateTimeToTimeSpanConverter places a TimeSpan's
' clock part on today's date for editors that need a DateTime, and takes back only the time of
' day. TimeSpanConverter formats a nullable TimeSpan as signed hours:minutes text and parses that
' same text back, so the two directions must keep one format.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization
Imports bdGarlaVan

Public Class DateTimeToTimeSpanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
        As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then Return Nothing
        Dim ts As System.TimeSpan = CType(value, System.TimeSpan)
        Dim dt As Date = Now
        ' Whole days in the TimeSpan are dropped because only its Hours to Milliseconds parts are
        ' used, so 1.02:30 becomes 02:30 today.
        Return New DateTime(dt.Year, dt.Month, dt.Day, ts.Hours, ts.Minutes, ts.Seconds, ts.Milliseconds)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
        As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If value Is Nothing Then Return Nothing
        Return CDate(value).TimeOfDay
    End Function
End Class

Public Class TimeSpanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
        As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim ts As Nullable(Of TimeSpan) = DirectCast(value, Nullable(Of TimeSpan))
        If ts.HasValue Then
            Dim signo As String = If(ts.Value < TimeSpan.Zero, "-", "")
            ' TotalHours folds days into hours and Abs on both parts leaves the sign only in
            ' front, so minus 1 day 2 h 5 min gives "-26:05".
            Return signo & Math.Abs(Fix(ts.Value.TotalHours)).ToString.PadLeft(2, "0") & _
                ":" & Math.Abs(ts.Value.Minutes).ToString.PadLeft(2, "0")
        End If
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, _
        ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) _
        As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Try
            If value Is Nothing Then Return Nothing
            Dim s As String = value
            If s = "" Then Return Nothing
            If s.StartsWith("-") Then
                ' The minus is stripped from the hours and the whole span negated, so "-01:30"
                ' becomes minus 1 h 30 min, not minus 1 h plus 30 min.
                Dim ts As TimeSpan = New TimeSpan(CInt(Math.Abs(CInt(s.Split(":")(0)))), CInt(s.Split(":")(1)), 0)
                Return -ts
            Else
                ' Seconds are always zero, and any text after a second colon is ignored.
                Return New TimeSpan(CInt(s.Split(":")(0)), CInt(s.Split(":")(1)), 0)
            End If
        Catch ex As Exception
            ' Text that does not parse gives UnsetValue, so the binding passes no value to the
            ' source.
            Return DependencyProperty.UnsetValue
        End Try
    End Function
End Class
