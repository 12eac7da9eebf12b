Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports tsWPF
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Data

Partial Public Class ucAlumno
    Inherits UserControl
    Implements IApCabLin

End Class
