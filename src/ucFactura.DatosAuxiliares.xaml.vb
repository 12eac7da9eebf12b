' Fills the invoice control's lookup lists from bd: print templates, VAT and IRPF rates, students
' with no leaving date, invoice series, cash boxes and reasons. It then builds the "collect
' invoice" actions from the cash boxes the current user may use. Those boxes are first filtered by
' the invoice's student and that student's academic centre, then pruned by permission. The
' selected action is Comun.idCajaPredeterminada when it is among them.
Imports DevExpress.Portable.Input
Imports DevExpress.Printing.ExportHelpers
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpo.DB.Helpers
Imports tsZIP
Imports System.IO.Compression
Imports tsWPF
Imports bdGarlaVan

Partial Public Class ucFactura
    Inherits UserControl
    Implements IApCabLin
    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' A background call fills nothing, since every step below sets UI controls.
        If BackGround Then Return
        Try
            Dim Plantillas As List(Of Plantilla) = Comun.ObtienePlantillas(bd, New String() {"GRUPLA.FACTURAS", "GRUPLA.AV-FACTURAS"}, False)
            apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = Plantillas
            ' Count acts as a Boolean here: any nonzero count selects the first template, and an
            ' empty list leaves the editor's value as it was.
            If Plantillas.Count Then apCL.ContenedorCL.bePlantilla.EditValue = Plantillas.First.idPlantilla
            cbIVA.ItemsSource = bd.enumeraciones.Where(Function(e) e.gruposenumeraciones.Grupo = "TIPIVA").Select(Function(e) e.ValorNumerico1).ToList
            cbIRPF.ItemsSource = bd.enumeraciones.Where(Function(e) e.gruposenumeraciones.Grupo = "TIPIRPF").Select(Function(e) e.ValorNumerico1).ToList
            leNIF.ItemsSource = bd.alumnos.Where(Function(a) a.FechaBaja = Nothing)
            cbSerieFactura.ItemsSource = bd.seriesfacturas.Select(Function(s) s).ToList
            cbCaja.ItemsSource = bd.cajas.OrderBy(Function(c) c.Descripcion).ToList
            cbMotivo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "CD").OrderBy(Function(X) X.Descripcion).ToList
            Dim bvn = CType(apCL.DataContext, facturas)
            Dim cajas As List(Of cajas)
            ' With no student on the invoice, every active cash box is offered except those whose
            ' type code is TIPCAJ.DIRECTIVOS, sorted by the type's ValorNumerico1 and then by
            ' description.
            If Not bvn.idAlumno.HasValue Then
                cajas = bd.cajas.Where(Function(c) c.FechaBaja = Nothing And c.enumeraciones.Codigo <> "TIPCAJ.DIRECTIVOS").OrderBy(Function(c) c.enumeraciones.ValorNumerico1).ThenBy(Function(c) c.Descripcion).ToList
            Else
                ' The check runs on the upper-cased description, so a centre name matching any of
                ' these five in any case also allows boxes of the "LOS PALACIOS" centre. First
                ' throws if no centre has exactly that description.
                If bvn.alumnos.centrosacademicos IsNot Nothing AndAlso (bvn.alumnos.centrosacademicos.Descripcion.ToUpper.Contains("MARIBAÑEZ") Or
                    bvn.alumnos.centrosacademicos.Descripcion.ToUpper.Contains("TROBAL") Or
                    bvn.alumnos.centrosacademicos.Descripcion.ToUpper.Contains("LA NANA") Or
                    bvn.alumnos.centrosacademicos.Descripcion.ToUpper.Contains("MARISMILLAS") Or
                    bvn.alumnos.centrosacademicos.Descripcion.ToUpper.Contains("ISIDRO")) Then
                    Dim vlocioCodigoLocalidad = bd.centrosacademicos.First(Function(X) X.Descripcion = "LOS PALACIOS").idCentroAcademico
                    cajas = bd.cajas.Where(Function(c) c.FechaBaja = Nothing And c.enumeraciones.Codigo <> "TIPCAJ.DIRECTIVOS" And (c.idCentroAcademico Is Nothing Or c.idCentroAcademico = vlocioCodigoLocalidad Or c.idCentroAcademico = bvn.alumnos.idCentroAcademico)).OrderBy(Function(c) c.enumeraciones.ValorNumerico1).ThenBy(Function(c) c.Descripcion).ToList
                Else
                    ' Other students get only boxes with no centre or with their own centre.
                    cajas = bd.cajas.Where(Function(c) c.FechaBaja = Nothing And c.enumeraciones.Codigo <> "TIPCAJ.DIRECTIVOS" And (c.idCentroAcademico Is Nothing Or c.idCentroAcademico = bvn.alumnos.idCentroAcademico)).OrderBy(Function(c) c.enumeraciones.ValorNumerico1).ThenBy(Function(c) c.Descripcion).ToList
                End If
            End If
            ' The loop walks backwards so each removal cannot shift a box that has not been
            ' checked yet. With three boxes it visits 2, 1, 0, and removing 1 leaves 0 in place.
            For vint = cajas.Count - 1 To 0 Step -1
                Dim Permisos = Comun.ObtienePermisos(bd, cajas(vint).idPermiso, apCL.dsc.idUsuario)
                If Not Permisos.Otros Then cajas.Remove(cajas(vint))
            Next
            ' When no box survives, the action list and its selection are left untouched.
            If cajas.Count Then
                Dim Acciones As New List(Of Accion)
                For Each Caja In cajas
                    Acciones.Add(New Accion With {.idAccion = Caja.idCaja, .Descripcion = String.Concat("COBRAR FACTURA. CAJA: ", Caja.Descripcion)})
                Next
                apCL.ContenedorCL.cbAcciones.ItemsSource = Acciones
                ' Falls back to the first action when no default box is set or the user is not
                ' allowed that box.
                If Not Comun.idCajaPredeterminada.HasValue OrElse Not Acciones.Any(Function(x) x.idAccion = Comun.idCajaPredeterminada) Then
                    apCL.ContenedorCL.beAcciones.EditValue = Acciones.First.idAccion
                Else
                    apCL.ContenedorCL.beAcciones.EditValue = Comun.idCajaPredeterminada
                End If
            End If
        Catch vex As Exception
            ' Throw alone rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Sub
End Class
