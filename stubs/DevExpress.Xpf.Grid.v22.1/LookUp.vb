' Stand-in for DevExpress.Xpf.Grid.LookUp (DevExpress.Xpf.Grid.v22.1): LookUpEdit, an editor that picks
' a value from a list shown as a grid.
Namespace DevExpress.Xpf.Grid.LookUp

    Public Class LookUpEdit
        Inherits DevExpress.Xpf.Editors.LookUpEditBase

        Public Property AutoPopulateColumns As Boolean = True
    End Class

End Namespace
