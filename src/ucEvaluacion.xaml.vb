' Declares part of a WPF user control that implements IApCabLin and holds a single
' calnoriaEntities field.
Imports tsWPF
Imports bdGarlaVan
Imports tsLibreria
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Office.Utils
Imports GarlaVan.Modulos
Imports Microsoft.Win32

Partial Public Class ucEvaluacion
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin, System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Not initialized here, so it stays Nothing until assigned.
    ''' </summary>
    Dim bd As calnoriaEntities


End Class
