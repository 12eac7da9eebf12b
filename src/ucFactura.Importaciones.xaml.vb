Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Office.Utils
Imports DevExpress.Xpf.Dialogs
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Helpers
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.LookUp
Imports DevExpress.XtraPrinting.Shape.Native
Imports DevExpress.XtraReports.UI
Imports System.Data.Entity
Imports tsWPF

Partial Public Class ucFactura
    Inherits System.Windows.Controls.UserControl

End Class
