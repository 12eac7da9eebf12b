' Edits a course record inside the generic header/lines host ApCabLin. The host passes itself in
' through EstableceApCabLin, takes the entity context from ObtieneContexto, fills the lookup lists
' and loads or creates the cursos entity, then raises the events handled here. The shared context
' bd is assigned only in ObtieneContexto, so every method that queries it depends on that call
' having run first. Handled events derive the academic-year label before saving, recalculate
' totals when editing begins, hide tabs by permission on load, and open related records from grid
' links.
Imports System.Windows
Imports tsl5
Imports tsl5.Datos
Imports tsl5.Extensiones
Imports bdGarlaVan
Imports tsWPF
Imports System.Data.Entity
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Data
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Core
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses

Public Class ucCurso
    Implements IApCabLin

    Private bd As calnoriaEntities

    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' Builds CursoAcademico as "startYear-endYear". If both dates fall in one year and the start
    ''' month is after August, 2023-09 to 2023-12 gives "2023-2024"; otherwise 2024-02 to 2024-06
    ''' gives "2023-2024". Dates in different years give 2023-09 to 2024-06, which is "2023-2024".
    ''' Both dates must hold values, because .Value on an empty Nullable throws.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim Curso As cursos = apCL.DataContext
        If Curso.FechaInicio.Value.Year = Curso.FechaFin.Value.Year Then
            If Curso.FechaInicio.Value.Month > 8 Then
                Curso.CursoAcademico = Curso.FechaInicio.Value.Year.ToString + "-" + (Curso.FechaInicio.Value.Year + 1).ToString
            Else
                Curso.CursoAcademico = (Curso.FechaInicio.Value.Year - 1).ToString + "-" + Curso.FechaFin.Value.Year.ToString
            End If
        Else
            Curso.CursoAcademico = Curso.FechaInicio.Value.Year.ToString + "-" + Curso.FechaFin.Value.Year.ToString
        End If
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        ' Only EnModificacion triggers a recalculation; Nuevo is matched but does nothing.
        Select Case EstadoNuevo
            Case EstadosCablin.Nuevo
            Case EstadosCablin.EnModificacion
                CalculaTotales()
        End Select
    End Sub

    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Curso"
        End Get
    End Property

    ''' <summary>
    ''' ObtieneDataContext treats the value of this key field as the integer idCurso.
    ''' </summary>
    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idCurso"
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "cursos"
        End Get
    End Property

    Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a context on the first configured database and keeps it in bd for all later
        ' queries in this control.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.CURSOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' Uses the course description as the tab caption.
        Dim alu As cursos = apCL.DataContext
        Return alu.Descripcion
    End Function


    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        ' Recipients are the students of every enrolment of the course, whether or not it has a
        ' FechaBaja. The send is tagged with "CURSO" and the course id.
        Dim cur As cursos = Me.DataContext
        Dim lst As List(Of alumnos) = cur.matriculas.Select(Function(m) m.alumnos).ToList
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, lst, apCL.dsc.idUsuario, Nothing, "CURSO", cur.idCurso, True)
    End Sub


    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim cur As cursos = Me.DataContext
        Dim lst As List(Of alumnos) = cur.matriculas.Select(Function(m) m.alumnos).ToList
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, lst, "CURSO", cur.idCurso, True)
    End Sub


    ''' <summary>
    ''' Each block checks one permission key through its Otros flag and hides the matching tab or
    ''' the invoiced-total field when that flag is off.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If
        If Not Comun.ObtienePermisos(bd, "DATECOGLOB", apCL.dsc.idUsuario).Otros Then
            liTotalFacturado.Visibility = Visibility.Hidden
        End If
    End Sub


    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Payment methods are the enumerations in the "FORCOB" group; templates come from the two
        ' student template groups.
        cbFormaCobro.ItemsSource = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "FORCOB" Select e).ToList
        cbCentroAcademico.ItemsSource = bd.centrosacademicos.ToList
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim cur As cursos
        Dim idCurso As Integer
        ' A new course leaves idCurso at 0, so the invoice and receipt grids below are queried
        ' with idCurso 0.
        If ValorCampoIndice Is Nothing Then
            cur = New cursos
            cur.IncluyeExamenTrinity = False
        Else
            idCurso = ValorCampoIndice
            ' First throws if no course has this id.
            cur = (From c In bd.cursos Where c.idCurso = idCurso).First

        End If
        gcAlumnos.ItemsSource = cur.matriculas

        ' Invoices and receipts reach the course through their enrolment, ordered by issue date
        ' and by payment date.
        gcFacturas.ItemsSource = bd.facturas.Where(Function(x) x.matriculas.idCurso = idCurso).OrderBy(Function(x) x.FechaEmision).ToList
        gcRecibos.ItemsSource = bd.recibos.Where(Function(x) x.facturas.matriculas.idCurso = idCurso).OrderBy(Function(x) x.FechaPago).ToList

        Return cur
    End Function

    Private Sub ApCablin_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Dispatches on the lowercased field name of the clicked cell and opens the linked record
        ' in a new editor inside the main window's document group.
        Select Case Celda.Column.FieldName.ToLower
            Case "idfactura", "numerofactura"
                Dim fctOriginal As facturas = Celda.RowData.Row

                Dim ucFctTemp As New ucFactura
                Call Comun.AbrirUcCL(ucFctTemp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, fctOriginal.idFactura, True)
            Case "razonsocial", "alumnos.nombrecompletomayusculas"
                ' In the students view the row is an enrolment; in any other view it is an
                ' invoice.
                If Celda.View.Name = "tvAlumnos" Then
                    Dim mat As matriculas = Celda.RowData.Row
                    Dim ucAluTemp As New ucAlumno
                    Call Comun.AbrirUcCL(ucAluTemp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, mat.idAlumno, True)
                Else
                    Dim fct As facturas = Celda.RowData.Row
                    ' An invoice opens its student first, then its client, and shows a warning
                    ' when it has neither.
                    If fct.idAlumno IsNot Nothing Then
                        Dim ucAluTemp As New ucAlumno
                        Call Comun.AbrirUcCL(ucAluTemp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, fct.idAlumno, True)
                    ElseIf fct.idCliente IsNot Nothing Then
                        Dim uccliTemp As New ucCliente
                        Call Comun.AbrirUcCL(uccliTemp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, fct.idCliente, True)
                    Else
                        DXMessageBox.Show("La factura no pertenece a ningún alumno", "Atención")
                    End If
                End If
            Case "facturas.numerofactura", "facturas.idfactura", "idrecibo"
                ' Receipt links open the receipt's parent invoice, not the receipt itself.
                Dim rec As recibos = Celda.RowData.Row

                Dim ucFctTemp As New ucFactura
                Call Comun.AbrirUcCL(ucFctTemp, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, rec.idFactura, True)
        End Select
    End Sub

    Private Sub CalculaTotales()
        Dim cur As cursos = apCL.DataContext
        ' Active students are enrolments without a FechaBaja.
        teTotalAlumnos.EditValue = cur.matriculas.Where(Function(x) x.FechaBaja Is Nothing).Count
        ' The If coalesces a null comparison to False, so invoices without a matching enrolment
        ' are excluded.
        Dim q = bd.facturas.Where(Function(f) If(f.matriculas.idCurso = cur.idCurso, False))
        ' The Count check yields 0 for a course with no invoices instead of running Sum over an
        ' empty set.
        teTotalFacturado.EditValue = If(q.Count = 0, 0, q.Sum(Function(f) f.Importe))
    End Sub
End Class
