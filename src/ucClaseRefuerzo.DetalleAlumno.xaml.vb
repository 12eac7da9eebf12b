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

    ''' <summary>
    ''' After the save, the class's students are checked against their other lessons with
    ''' CompruebaHorarios (as ucGrupoRefuerzo does for each class of a group). The save is not undone:
    ''' any clash is only shown as a warning.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim ra = CType(apCL.DataContext, clasesrefuerzo)
        ' CompruebaHorarios reads Fecha, HoraInicio and HoraFin without checks.
        If ra.Fecha.HasValue AndAlso ra.HoraInicio.HasValue AndAlso ra.HoraFin.HasValue Then
            Dim r = CompruebaHorarios(ra, bd)
            If r <> "" Then DevExpress.Xpf.Core.DXMessageBox.Show(r, "Atención")
        End If
    End Sub

    ''' <summary>
    ''' Link cells of the student grids (rows alumnosrefuerzos): the student, or its current class.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Try
            Dim ra = CType(Celda.RowData.Row, alumnosrefuerzos)
            Dim w = CType(Window.GetWindow(Me), dxwInicio)
            Select Case Celda.Column.FieldName.ToLower
                Case "alumnos.nombrecompletomayusculas"
                    Comun.AbrirUcCL(New ucAlumno, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ra.idAlumno, True)
                Case "alumnos.claseactual.descripcion"
                    If ra.alumnos.ClaseActual IsNot Nothing Then Comun.AbrirUcCL(New ucClase, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ra.alumnos.ClaseActual.idClase, True)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The end hour must be later than the start hour, checked at the field (AntesGuardar checks it
    ''' again at save). The DateEdits hold a DateTime; only its time of day counts.
    ''' </summary>
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim p As PropiedadesTS = sender.parent.propiedadests
        If p Is Nothing OrElse Not TypeOf e.Value Is DateTime Then Exit Sub
        Dim ra = CType(apCL.DataContext, clasesrefuerzo)
        Dim h As TimeSpan = CDate(e.Value).TimeOfDay
        Dim MalOrden As Boolean
        Select Case p.NombreCampo.ToLower
            Case "horainicio" : MalOrden = ra.HoraFin.HasValue AndAlso h >= ra.HoraFin.Value
            Case "horafin" : MalOrden = ra.HoraInicio.HasValue AndAlso ra.HoraInicio.Value >= h
        End Select
        If MalOrden Then ErrorValidacion = New ErrorValidacion(p.NumeroObjeto, sender, "La Hora de Fin tiene que ser Posterior a la de inicio", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
    End Sub

End Class
