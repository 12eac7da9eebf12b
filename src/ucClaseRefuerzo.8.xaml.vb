Imports bdGarlaVan
Imports System.Data.Entity
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Scheduler.UI
Imports DevExpress.Printing.Core.PdfExport.Metafile
Imports DevExpress.Pdf
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils
Imports tsl5
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.Data.Spreadsheet
Imports Microsoft.Win32
Imports System.Windows.Resources
Imports AutoUpdaterDotNET
Imports System.Security.Cryptography
Imports tsZIP
Imports DevExpress.Data.Filtering
Imports DevExpress.Printing.Core
Imports DevExpress.Xpf.Scheduler
Imports System.Data.Entity.Core.Objects.DataClasses
Imports PKICOAS

Partial Public Class ucClaseRefuerzo
		Inherits System.Windows.Controls.UserControl
		Implements IApCabLin

		#Region "Panel Detalle Alumno"


#End Region




		#Region "Contactos"

		#End Region

End Class
