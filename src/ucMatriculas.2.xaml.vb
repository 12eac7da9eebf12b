Imports System.Data.Entity.Core.EntityClient
Imports System.Net.Configuration
Imports AutoUpdaterDotNET
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.XtraReports.UI
Imports tsWPF

Partial Public Class ucMatriculas
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApLineas

    Private sCurso As String
    Private bd As m3academiaEntities

    Public Class CursoAcademico
        Public Property Descripcion As String

    End Class


    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Pushes the value still open in the grid's active cell editor into the bound row first.
        ' Without this, the last cell the user typed in before pressing Save would be left out of
        ' the save.
        tv.CommitEditing()
        ' Writes every change tracked by this context, not only the focused row, so edits made to
        ' earlier rows are saved together here.
        bd.SaveChanges()
    End Sub


#Region "Controles"

    Friend WithEvents lgFiltros As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents liCurso As tsWPF.tsLayoutItem
    Friend WithEvents cbCurso As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents DXTabControl1 As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents tiAlumnos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gc As tsWPF.tsGridControl
    Friend WithEvents gcCodigo As tsWPF.tsGridColumn
    Friend WithEvents gcCodigo2 As tsWPF.tsGridColumn
    Friend WithEvents gcClaseActual As tsWPF.tsGridColumn
    Friend WithEvents gcProfesorActual As tsWPF.tsGridColumn
    Friend WithEvents gcLibroActual As tsWPF.tsGridColumn
    Friend WithEvents gcCursoEscolarActual As tsWPF.tsGridColumn
    Friend WithEvents gcCentroEscolarActual As tsWPF.tsGridColumn
    Friend WithEvents gcObservacionesM As tsWPF.tsGridColumn
    Friend WithEvents gcAulaActual As tsWPF.tsGridColumn
    Friend WithEvents gcClaseAnterior As tsWPF.tsGridColumn
    Friend WithEvents gcLibroAnterior As tsWPF.tsGridColumn
    Friend WithEvents gcProfesorAnterior As tsWPF.tsGridColumn
    Friend WithEvents gcCursoEscolarAnterior As tsWPF.tsGridColumn
    Friend WithEvents gcCentroEscolarAnterior As tsWPF.tsGridColumn
    Friend WithEvents gcAulaAnterior As tsWPF.tsGridColumn
    Friend WithEvents tv As DevExpress.Xpf.Grid.TableView
    Friend WithEvents lgDetalleAlumno As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents tiEnviosCorreos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tbAsuntoCorreo As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents tbCuerpo As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbPlantilla As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents RutaDocumentoAdjunto As DevExpress.Xpf.Editors.ButtonEdit
    Friend WithEvents btEnviarCorreos As System.Windows.Controls.Button
    Friend WithEvents tiEnviosMensaje As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tbAsunto As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents btEnviarMensaje As System.Windows.Controls.Button

#End Region


    ''' <summary>
    ''' This fires on every change of the selected academic year, so the student list is reloaded
    ''' each time a different year is chosen.
    ''' </summary>
    Private Sub cbCurso_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCurso.EditValueChanged
        ObtieneAlumnos()
    End Sub


#Region " INTERFAZ IApLineas "

    Private Property ApLineas As tsWPF.ApLineas

#End Region


End Class
