Imports System.Drawing
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls

Imports AutoUpdaterDotNET
Imports DevExpress.Mvvm
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Serialization
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Docking.Base
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.Hierarchy
Imports DevExpress.Xpf.NavBar
Imports DevExpress.Xpf.PropertyGrid
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Xpo
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.iCalendar.Components
Imports DevExpress.XtraSpreadsheet
Imports tsScheduler5.Classes

Imports Forms = System.Windows.Forms
Imports Spreadsheet = DevExpress.Spreadsheet
Imports tsZIP = tsZIP5.Classes.Zip.Global

Partial Public Class ucAlumno
    Inherits UserControl
    Implements tsWPF.IApCabLin

#Region "Asistentes"

#End Region

End Class
