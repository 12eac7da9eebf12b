' Stand-in for tsl5.Extensiones (tsl5 assembly): the extension methods the screens call on
' strings and dates.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace tsl5.Extensiones

    Public Module StringExtensions

        ''' <summary>"" for Nothing, else the same string.</summary>
        <Extension>
        Public Function NothingAVacio(texto As String) As String
            Return If(texto, "")
        End Function

        ''' <summary>The text cut to at most max characters.</summary>
        <Extension>
        Public Function Acortar(texto As String, max As Integer) As String
            If texto Is Nothing OrElse texto.Length <= max Then Return texto
            Return texto.Substring(0, max)
        End Function

        <Extension>
        Public Function EsEmailValido(texto As String) As Boolean
            If texto Is Nothing Then Return False
            Return Regex.IsMatch(texto.Trim, "^[^@\s]+@[^@\s]+\.[^@\s.]+$")
        End Function

        ''' <summary>
        ''' Date from text. Numerico = True reads the digits of ValorNumerico (yyyyMMdd, optionally
        ''' followed by HHmm or HHmmss); False reads a date written the Spanish way.
        ''' </summary>
        <Extension>
        Public Function FechaStringADate(texto As String, numerico As Boolean) As Date
            texto = texto.NothingAVacio.Trim
            If Not numerico Then Return Date.Parse(texto, New CultureInfo("es-ES"))
            Return Date.ParseExact(texto, {"yyyyMMdd", "yyyyMMddHHmm", "yyyyMMddHHmmss"}, CultureInfo.InvariantCulture, DateTimeStyles.None)
        End Function

    End Module

    Public Module DateExtensions

        ''' <summary>The date as the number yyyyMMdd (20240315), so that /100 gives yyyyMM.</summary>
        <Extension>
        Public Function ValorNumerico(fecha As Date) As Long
            Return fecha.Year * 10000L + fecha.Month * 100 + fecha.Day
        End Function

        ''' <summary>0 when there is no date.</summary>
        <Extension>
        Public Function ValorNumerico(fecha As Date?) As Long
            Return If(fecha.HasValue, fecha.Value.ValorNumerico, 0L)
        End Function

        ''' <summary>The later of the two dates; the other one when there is no date.</summary>
        <Extension>
        Public Function Maximo(fecha As Date?, otra As Date) As Date
            Return If(fecha.HasValue AndAlso fecha.Value > otra, fecha.Value, otra)
        End Function

    End Module

End Namespace
