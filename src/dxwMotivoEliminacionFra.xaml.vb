' Asks for a required reason text. The window closes with DialogResult True only when teMotivo
' holds a non-empty value, and with False on cancel.
Imports System.Windows
Imports System.Xml.Serialization
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core
Imports tsl5
Imports tsl5.Extensiones
Public Class dxwMotivoEliminacionFra

    Private Sub dxwMotivoEliminacionFra_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' The text box gets focus each time the window is activated, so typing can start at once.
        teMotivo.Focus()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Close()
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' OrElse keeps ToString from being called on Nothing. An empty value shows a warning
            ' and returns, leaving the dialog open.
            If teMotivo.EditValue Is Nothing OrElse teMotivo.EditValue.ToString.NothingAVacio = "" Then
                DXMessageBox.Show("El motivo es obligatorio", "Atención")
                Return
            End If
            Me.DialogResult = True
            Close()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
