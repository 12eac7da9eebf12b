Partial Public Class ucNivelesTrinity

    Friend WithEvents grid As Global.System.Windows.Controls.Grid

    Friend WithEvents gc As Global.tsWPF.tsGridControl

    Friend WithEvents tvniveles As Global.DevExpress.Xpf.Grid.TableView

    Friend WithEvents gcClases As Global.tsWPF.tsGridControl
End Class
