Imports DevExpress.Xpf.Editors.Settings
Imports tsWPF

Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin

#Region "Variables"

#End Region

End Class
