' A yes/no dialog with no data of its own. Si_Click closes it with DialogResult True and No_Click
' with False, so the caller gets the choice as the return of ShowDialog.
Imports System.Windows
Imports System.Xml.Serialization
Imports DevExpress.Xpf.Core

Public Class dxwGenerarFacturaMensual

    Private Sub dxwGenerarFacturaMensual_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub


    Private Sub Si_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub
 
    Private Sub No_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub
End Class
