' WPF binding converter that shows an AlumnosUltimaClase value by its NombreClaseActual and shows
' an empty string otherwise.
Imports System.Globalization
Imports System.Windows.Data

Namespace Convertidores 

Public Class NodoDestinoConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If value IsNot Nothing Then
                Dim au As AlumnosUltimaClase
                ' A value of another type throws here; the catch writes it to debug output and the
                ' binding gets an empty string.
                au = CType(value, AlumnosUltimaClase)
                Return au.NombreClaseActual
            End If
            Return ""
        Catch ex As Exception
            Debug.WriteLine(ex.Message + vbCrLf + ex.StackTrace)
            Return ""
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' ConvertBack hands the value back unchanged.
        Return value
    End Function
End Class

End Namespace
