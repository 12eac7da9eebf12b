Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl

End Class
