Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl

End Class
