' Two WPF value converters turn the drop-target state that the DevExpress grid reports during drag
' and drop into a background brush and a visibility. The drop indicator is tinted by the target
' state and shown only when a target exists. Neither supports converting back: both return the
' value unchanged.
Imports System.Windows
Imports System.Windows.Media

Namespace Convertidores
' Convertidor de color del origen de arrastre
Public Class ColorDestinoConverter
    Implements Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
        ' No drop target gives light pink and any other target gives light cyan. A value that
        ' cannot be cast to the enum lands in the catch and shows red.
        Try
            Select Case CType(value, DevExpress.Xpf.Grid.DropTargetType)
                Case DevExpress.Xpf.Grid.DropTargetType.None
                    Return New SolidColorBrush(Colors.LightPink)
                Case Else
                    Return New SolidColorBrush(Colors.LightCyan)
            End Select
        Catch ex As Exception
            Return New SolidColorBrush(Colors.Red)
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
        Return value
    End Function
End Class

' Convertidor de visibilidad del origen de arrastre
Public Class DestinoVisibleConverter
    Implements Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
        ' Null, no target and a failed cast all hide the indicator. Hidden keeps its layout space,
        ' so the grid does not shift as the target changes.
        Try
            If value Is Nothing Then
                Return Visibility.Hidden
            Else
                Select Case CType(value, DevExpress.Xpf.Grid.DropTargetType)
                    Case DevExpress.Xpf.Grid.DropTargetType.None
                        Return Visibility.Hidden
                    Case Else
                        Return Visibility.Visible
                End Select
            End If
        Catch ex As Exception
            Return Visibility.Hidden
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
        Return value
    End Function
End Class


End Namespace
