' Handles two actions on the student control. Each bills the student for a book of their current
' class and then opens the new invoice. The action handler picks a routine by id. Each routine
' saves, checks the class, finds the book's product and builds a one-product invoice at its price.
' It then adds the invoice to the student, saves again, updates the product and opens a ucFactura
' in the parent window's document group. Any exception in these steps is shown in a message box
' instead of propagating.
Imports System.Data.Objects
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Scheduler
Imports bdGarlaVan

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Bills the text book (idLibroTexto) of the student's current class.
    ''' </summary>
    Private Sub GeneraFacturaLibroTextoActual()
        ' Set before the first save and reset only at the end, outside the Try, so it returns to
        ' False even when an error is shown.
        apCL.DeshabilitarRefrescarOtrasPestañas = True
        ' The billing runs only when Guardar returns False.
        If Not apCL.Guardar() Then
            Try
                Dim cdp As alumnos = DataContext
                If cdp.ClaseActual Is Nothing Then
                    Throw New Exception("No tiene clase asignada")
                End If
                ' A class from any academic year other than Comun.CursoAcademicoActual is
                ' rejected.
                If cdp.ClaseActual.cursos.CursoAcademico <> Comun.CursoAcademicoActual Then
                    Throw New Exception("No tiene clase del curso academico actual asignada")
                End If
                If Not cdp.ClaseActual.idLibroTexto.HasValue Then
                    Throw New Exception("La clase actual no tiene asignado ningún libro de texto")
                End If
                ' First throws when no product has this book id; the Catch below then shows that
                ' message.
                Dim libro As productos = (From x In bd.productos Where x.idLibro = cdp.ClaseActual.idLibroTexto).First
                ' Precio.Value throws when the product has no price, which also ends in the
                ' message box.
                Dim f As facturas = Comun.GenerarFactura1Producto(bd, cdp, libro.idProducto, libro.Precio.Value, "")
                cdp.facturas.Add(f)
                ' The invoice must be saved before f.idFactura is passed to AbrirUcCL below.
                apCL.Guardar(, , True, True)
                libro.ActualizaProducto(bd)
                Dim ucF As New ucFactura
                Dim pw As dxwInicio = System.Windows.Window.GetWindow(Me)
                Comun.AbrirUcCL(ucF, pw.grupodoc, Nothing,
                             apCL.dcfg,
                             apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                apCL.Refrescar = False
                ' Only the text book routine refreshes the other open applications.
                tsWPF.Comun.RefrescaAplicaciones(apCL.GrupoDocumentos.Parent, Nothing, CStr(apCL.DocPanel.Tag), Nothing)
            Catch ex As Exception
                DXMessageBox.Show(ex.Message, "Error")
            End Try

        End If
        apCL.DeshabilitarRefrescarOtrasPestañas = False

    End Sub
    ''' <summary>
    ''' Same steps for the reading book (idLibroLectura1). The first save here passes extra
    ''' arguments, and no tab refresh flag or application refresh is used.
    ''' </summary>
    Private Sub GeneraFacturaLibroLecturaActual()
        If Not apCL.Guardar(, , True, True) Then
            Try
                Dim cdp As alumnos = DataContext
                If cdp.ClaseActual Is Nothing Then
                    Throw New Exception("No tiene clase asignada")
                End If
                If cdp.ClaseActual.cursos.CursoAcademico <> Comun.CursoAcademicoActual Then
                    Throw New Exception("No tiene clase del curso academico actual asignada")
                End If
                If Not cdp.ClaseActual.idLibroLectura1.HasValue Then
                    Throw New Exception("La clase actual no tiene asignado ningún libro de lectura")
                End If
                Dim libro As productos = (From x In bd.productos Where x.idLibro = cdp.ClaseActual.idLibroLectura1).First
                Dim f As facturas = Comun.GenerarFactura1Producto(bd, cdp, libro.idProducto, libro.Precio.Value, "")
                cdp.facturas.Add(f)
                apCL.Guardar(, , True, True)
                libro.ActualizaProducto(bd)
                Dim ucF As New ucFactura
                Dim pw As dxwInicio = System.Windows.Window.GetWindow(Me)
                Comun.AbrirUcCL(ucF, pw.grupodoc, Nothing,
                             apCL.dcfg,
                             apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
                apCL.Refrescar = False
            Catch ex As Exception
                DXMessageBox.Show(ex.Message, "Error")
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Action 1 bills the text book and action 2 the reading book; any other id does nothing.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, ByVal idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                GeneraFacturaLibroTextoActual()
            Case 2
                GeneraFacturaLibroLecturaActual()
        End Select

    End Sub

End Class
