' Dialog that accepts only when a date limit and a positive amount are entered, returning the
' choice through DialogResult.
Imports DevExpress.Xpf.Editors
Imports System.Windows
Imports DevExpress.Xpf.Core

Public Class dxwGeneraFacturasContado

    Private Sub dxwGenerarFacturaMensual_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub
    Private Sub Si_Click(sender As Object, e As RoutedEventArgs)
        ' OrElse short-circuits, so Double.Parse runs only once the amount is not Nothing.
        If deFechaLimite.EditValue Is Nothing OrElse teImporte.EditValue Is Nothing OrElse Double.Parse(teImporte.EditValue) <= 0 Then
            DXMessageBox.Show("La fecha y el importe son obligatorios", "Error")
            Exit Sub
        End If
        ' Setting DialogResult lets the caller tell acceptance from cancellation after Close.
        Me.DialogResult = True
        Me.Close()
    End Sub
    Private Sub No_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
