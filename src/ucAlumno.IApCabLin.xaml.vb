Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.Xpf.LayoutControl
Imports tsWPF

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

End Class
