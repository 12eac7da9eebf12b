Imports System.Windows
Imports bdGarlaVan
Imports System.ComponentModel
Imports DevExpress.Xpf.Bars
Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin

    Friend WithEvents lgDatosClase As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents cbCurso As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbLibroTexto As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbLibroLectura3 As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbLibroLectura1 As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbLibroLectura2 As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lgHorarios As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents tvAlumnos As DevExpress.Xpf.Grid.TableView
    Friend WithEvents lgTotalesClase As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents lgDetalleAlumno As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents tiEnviosCorreos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents btEnviarCorreos As System.Windows.Controls.Button
    Friend WithEvents tiEnviosMensaje As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents btEnviarMensaje As System.Windows.Controls.Button
    Friend WithEvents gcNombre As tsWPF.tsGridColumn
    Friend WithEvents tvConvocatorias As DevExpress.Xpf.Grid.TableView
    Friend WithEvents cbProfesor As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tvProfesores As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcHistorial As tsWPF.tsGridControl
    Friend WithEvents gcHistorialAlumnos As tsWPF.tsGridControl
    Friend WithEvents btFichero As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    Friend WithEvents gcPreevaluaciones As tsWPF.tsGridControl
    Friend WithEvents gcEvaluaciones As tsWPF.tsGridControl
    Friend WithEvents gcEvaluacionesPersonalizadas As tsWPF.tsGridControl
    Public WithEvents btNuevaCalificacionUnidad As DevExpress.Xpf.Bars.BarButtonItem

    ''' <summary>
    ''' Opens the unit grade form for the class in apCL.DataContext, so that context must be a
    ''' clases. If it is Nothing, reading cl.idClase throws.
    ''' </summary>
    Private Sub btNuevaCalificacionUnidad_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim cl As clases = apCL.DataContext
        Dim muc As ucCalificacionUnidad = New ucCalificacionUnidad(cl.idClase)
        ' The host window must be a dxwInicio. Any other window type makes CType throw. If the
        ' control is in no window, GetWindow returns Nothing and reading grupodoc throws.
        Dim g = CType(Window.GetWindow(Me), dxwInicio).grupodoc
        ' The new form shares this screen's apCL.dcfg, apCL.dcn, apCL.dsc and
        ' apCL.OtrosParametros.
        Comun.AbrirUcCL(muc, g, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub
    ''' <summary>
    ''' Runs on every change of the checkbox, whether it is ticked or cleared. It reloads the
    ''' students of the current class, so the grid follows the new setting.
    ''' </summary>
    Private Sub cbMostrarAlumnosBaja_Cambiado(sender As Object, e As RoutedEventArgs)
        Dim cl As clases = apCL.DataContext
        ObtieneAlumnos(cl)
    End Sub
    ''' <summary>
    ''' Only additions are copied into cl.expedientesclases, so the class entity picks up new rows
    ''' added through blexp. Removals, edits and resets are not passed on by this handler.
    ''' </summary>
    Private Sub blexp_ListChanged(sender As Object, e As ListChangedEventArgs) Handles blexp.ListChanged
        If e.ListChangedType = ListChangedType.ItemAdded Then
            Dim cl As clases = apCL.DataContext
            ' e.NewIndex is the position of the added item in blexp. It is read at once, while the
            ' list still holds that item at that index.
            cl.expedientesclases.Add(blexp(e.NewIndex))
        End If
    End Sub
End Class
