' Stand-in for DevExpress.Xpf.Core.DXTabControl and DXTabItem (DevExpress.Xpf.Core.v22.1): a plain
' WPF tab control whose tabs can be hidden.
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Core

    Public Class DXTabControl
        Inherits TabControl

        ''' <summary>Hides a tab (item or its container) without removing it; optionally selects the next visible one.</summary>
        Public Sub HideTabItem(item As Object, Optional selectNextItem As Boolean = True)
            Dim pestaña = TryCast(If(TryCast(item, DXTabItem), ItemContainerGenerator.ContainerFromItem(item)), UIElement)
            If pestaña Is Nothing Then Return
            pestaña.Visibility = Visibility.Collapsed
            If selectNextItem AndAlso Equals(SelectedItem, item) Then
                Dim siguiente = Items.OfType(Of UIElement).FirstOrDefault(Function(x) x.Visibility = Visibility.Visible)
                If siguiente IsNot Nothing Then SelectedItem = siguiente
            End If
        End Sub
    End Class

    Public Class DXTabItem
        Inherits TabItem
    End Class

End Namespace
