' Event handlers for this class control: one opens a ucCalificacionUnidad for the bound clases
' record through Comun.AbrirUcCL, one reloads students when the checkbox changes, and one copies
' items added to blexp into that record's expedientesclases.
Imports System.Windows
Imports bdGarlaVan
Imports System.ComponentModel
Imports DevExpress.Xpf.Bars
Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin


    Private Sub btNuevaCalificacionUnidad_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim cl As clases = apCL.DataContext
        Dim muc As ucCalificacionUnidad = New ucCalificacionUnidad(cl.idClase)
        ' CType throws unless the hosting window is a dxwInicio.
        Dim g = CType(Window.GetWindow(Me), dxwInicio).grupodoc
        Comun.AbrirUcCL(muc, g, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub
    Private Sub cbMostrarAlumnosBaja_Cambiado(sender As Object, e As RoutedEventArgs)
        If apCL Is Nothing Then Exit Sub ' IsChecked="True" of the XAML raises Checked inside InitializeComponent
        Dim cl As clases = apCL.DataContext
        ObtieneAlumnos(cl)
    End Sub
    Private Sub blexp_ListChanged(sender As Object, e As ListChangedEventArgs) Handles blexp.ListChanged
        If e.ListChangedType = ListChangedType.ItemAdded Then
            Dim cl As clases = apCL.DataContext
            ' Only additions are copied, so removals or edits in blexp leave expedientesclases
            ' unchanged.
            cl.expedientesclases.Add(blexp(e.NewIndex))
        End If
    End Sub
End Class
