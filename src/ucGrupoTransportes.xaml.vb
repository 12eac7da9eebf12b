' A WPF user control that edits one transport route group and its students inside the ApCabLin
' header/lines host. The host must call ObtieneContexto first, because it creates the entity
' context in bd and every later query, permission check and send uses that context.
' ObtieneDataContext loads or creates the group, fills the stops grid and fills the students grid
' through ObtieneAlumnos. The weekday columns of the students grid are computed from the route's
' stop ids. Handlers on apCL events validate before a save, reload after a save, hide sending tabs
' the user may not use, and open student or stop editors from grid links.
Imports System.Windows
Imports tsWPF
Imports tsl5.Extensiones

Public Class ucGrupoTransportes
    Implements IApCabLin

    ''' <summary>
    ''' Entity context shared by every database call in the control. It stays Nothing until
    ''' ObtieneContexto assigns it.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities


    ''' <summary>
    ''' Host set through EstableceApCabLin. WithEvents is what attaches the Handles apCL handlers
    ''' once the host is assigned.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Rutas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return "idGrupo"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "grupostransportes"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a new context on the first database of the connection data and replaces any
        ' earlier one in bd, so all later queries go to the newest context.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        ObtieneContexto = bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user, read through
        ' bd, so the context must already exist.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function
    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim gr As bdGarlaVan.grupostransportes
        gr = apCL.DataContext
        ' The tab shows the group's numeric id.
        ObtieneTituloPestaña = gr.idGrupo.ToString
    End Function

    ''' <summary>
    ''' Runs when a linked cell is activated. The lowercased field name of the column picks the
    ''' editor: the student name column opens ucAlumno for the row's student id, and the
    ''' idtransporte column opens ucTransporte for the stop's id. Both open in the document group of
    ''' the window that holds this control, which must be a dxwInicio or the cast throws.
    ''' </summary>
    Private Sub Ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnos.nombrecompletomayusculas"
                Dim clase As bdGarlaVan.alumnosclases = Celda.RowData.Row

                Dim uc = New ucAlumno
                Dim Contenedor = CType(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(uc, Contenedor.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, clase.idAlumno, True)
            Case "idtransporte"
                Dim parada As bdGarlaVan.transportes = Celda.RowData.Row
                Comun.AbrirUcCL(New ucTransporte, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, parada.idTransporte, True)

        End Select
    End Sub


    ''' <summary>
    ''' Emails the selected students using the subject, body, template and attachment path, and
    ''' files the send under "GRUPOSTRANSPORTES" with this group's id. Every error, including an
    ''' empty selection, ends up in a message box and is not passed on.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim gr As bdGarlaVan.grupostransportes = apCL.DataContext

            Dim alcl = gcAlumnos.ElementosSeleccionados.Cast(Of bdGarlaVan.alumnosclases).ToList
            ' The grid holds one enrollment per student (see ObtieneAlumnos), so each selected row
            ' yields one student.
            Dim alumnos = alcl.Select(Function(x) x.alumnos).ToList
            If alumnos.Count = 0 Then
                ' Throwing here sends the empty-selection case to the same catch and message box
                ' as a failed send.
                Throw New Exception("Seleccione al menos un alumno.")
            End If

            Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, alumnos, apCL.dsc.idUsuario, Nothing,
                                "GRUPOSTRANSPORTES", gr.idGrupo, True)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same selection flow as the email button, but sends only the subject text as a message under
    ''' "TRANSPORTE".
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim alcl = gcAlumnos.ElementosSeleccionados.Cast(Of bdGarlaVan.alumnosclases).ToList
            Dim alumnos = alcl.Select(Function(x) x.alumnos).ToList
            If alumnos.Count = 0 Then
                Throw New Exception("Seleccione al menos un alumno.")
            End If
            Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, alumnos, "TRANSPORTE", Nothing, True)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Once the host has loaded, hides the messaging and email tabs when the user's "Otros" flag is
    ''' false for "ENVIOS.MENSAJES" or "ENVIOS.CORREOS".
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If
    End Sub

    ''' <summary>
    ''' Fills the type combo with the enumerations of group "TIPTRANS" and the template combo with
    ''' templates of the two listed categories.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        cbTipo.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "TIPTRANS").ToList()
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
    End Sub

    ''' <summary>
    ''' A Nothing key builds a new group whose type defaults to the enumeration coded "TIPTRANS.R".
    ''' Otherwise the key is converted to Integer and the matching group is loaded. First throws if
    ''' there is no match, and the Catch rethrows, so the error reaches the host. Both grids are
    ''' filled as a side effect before the group is returned.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Try
            Dim ValIn As Integer
            Dim gr As bdGarlaVan.grupostransportes
            If ValorCampoIndice Is Nothing Then
                gr = New bdGarlaVan.grupostransportes
                gr.idTipo = bd.enumeraciones.First(Function(x) x.Codigo = "TIPTRANS.R").idEnumeracion
            Else
                ' The key is copied into a typed local so the query lambda compares against an
                ' Integer.
                ValIn = ValorCampoIndice
                gr = bd.grupostransportes.First(Function(x) x.idGrupo = ValIn)
            End If
            gcParadas.ItemsSource = gr.transportes.ToList
            ObtieneAlumnos(gr)

            Return gr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the students grid. For each stop on the route it queries active enrollments (no
    ''' FechaBaja) where any of the ten weekday pick-up or drop-off slots equals that stop, then
    ''' unions the results. Example: with stops 5 and 7, an enrollment with Monday pick-up 5 and
    ''' Friday drop-off 7 comes back from both queries.
    ''' </summary>
    Public Sub ObtieneAlumnos(gr As bdGarlaVan.grupostransportes)
        Dim alcl As New List(Of bdGarlaVan.alumnosclases)
        For Each pa In gr.transportes
            ' One database query runs per stop. ToList materializes each result while pa still
            ' holds that iteration's stop.
            alcl = alcl.Union(bd.alumnosclases.Where(Function(x) (x.FechaBaja.HasValue = False) And
                                                                (x.idTransporteRecogidaLunes = pa.idTransporte Or
                                                                 x.idTransporteRecogidaMartes = pa.idTransporte Or
                                                                 x.idTransporteRecogidaMiercoles = pa.idTransporte Or
                                                                 x.idTransporteRecogidaJueves = pa.idTransporte Or
                                                                 x.idTransporteRecogidaViernes = pa.idTransporte Or
                                                                 x.idTransporteEntregaLunes = pa.idTransporte Or
                                                                 x.idTransporteEntregaMartes = pa.idTransporte Or
                                                                 x.idTransporteEntregaMiercoles = pa.idTransporte Or
                                                                 x.idTransporteEntregaJueves = pa.idTransporte Or
                                                                 x.idTransporteEntregaViernes = pa.idTransporte
                                                        )).ToList).ToList
        Next
        ' Grouping by idAlumno keeps only the first enrollment per student, so a student with two
        ' enrollments on this route shows one row.
        gcAlumnos.ItemsSource = (From x In alcl Group By x.idAlumno Into Group Select Group.First).ToList
    End Sub


    ''' <summary>
    ''' Supplies the unbound weekday columns. Each cell reads that day's raw pick-up and drop-off
    ''' ids from the row, and a Nothing slot counts as no match. Example: stops {5,7}, Tuesday
    ''' pick-up Nothing and drop-off 7 gives False OrElse True, so the Tuesday box is ticked.
    ''' </summary>
    Private Sub gcAlumnos_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gcAlumnos.CustomUnboundColumnData
        Dim gr As bdGarlaVan.grupostransportes = apCL.DataContext
        ' A day is ticked when the student's pick-up or drop-off that day is one of this route's stops.
        Dim ids = gr.transportes.Select(Function(t) t.idTransporte).ToList
        Select Case e.Column.FieldName.ToLower
            Case "lunes"
                Dim IdTransporteRecogida As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaLunes")
                Dim IdTransporteEntrega As Integer? = e.GetListSourceFieldValue("idTransporteEntregaLunes")
                Dim coincide As Boolean? = If(IdTransporteRecogida Is Nothing, False, ids.Contains(IdTransporteRecogida.Value))
                Dim coincidee As Boolean? = If(IdTransporteEntrega Is Nothing, False, ids.Contains(IdTransporteEntrega.Value))
                e.Value = coincide OrElse coincidee
            Case "martes"
                Dim IdTransporteRecogida As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaMartes")
                Dim IdTransporteEntrega As Integer? = e.GetListSourceFieldValue("idTransporteEntregaMartes")
                Dim coincidee As Boolean? = If(IdTransporteRecogida Is Nothing, False, ids.Contains(IdTransporteRecogida.Value))
                Dim coincide As Boolean? = If(IdTransporteEntrega Is Nothing, False, ids.Contains(IdTransporteEntrega.Value))
                e.Value = coincidee OrElse coincide
            Case "miercoles"
                Dim IdTransporteRecogida As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaMiercoles")
                Dim IdTransporteEntrega As Integer? = e.GetListSourceFieldValue("idTransporteEntregaMiercoles")
                Dim coincide As Boolean? = If(IdTransporteRecogida Is Nothing, False, ids.Contains(IdTransporteRecogida.Value))
                Dim coincidee As Boolean? = If(IdTransporteEntrega Is Nothing, False, ids.Contains(IdTransporteEntrega.Value))
                e.Value = coincide OrElse coincidee
            Case "jueves"
                Dim IdTransporteRecogida As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaJueves")
                Dim IdTransporteEntrega As Integer? = e.GetListSourceFieldValue("idTransporteEntregaJueves")
                Dim coincidee As Boolean? = If(IdTransporteRecogida Is Nothing, False, ids.Contains(IdTransporteRecogida.Value))
                Dim coincide As Boolean? = If(IdTransporteEntrega Is Nothing, False, ids.Contains(IdTransporteEntrega.Value))
                e.Value = coincidee OrElse coincide
            Case "viernes"
                Dim IdTransporteRecogida As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaViernes")
                Dim IdTransporteEntrega As Integer? = e.GetListSourceFieldValue("idTransporteEntregaViernes")
                Dim coincide As Boolean? = If(IdTransporteRecogida Is Nothing, False, ids.Contains(IdTransporteRecogida.Value))
                Dim coincidee As Boolean? = If(IdTransporteEntrega Is Nothing, False, ids.Contains(IdTransporteEntrega.Value))
                e.Value = coincide OrElse coincidee
        End Select
    End Sub

    ''' <summary>
    ''' Cancels the save when none of the five weekday flags is set. It replaces any incoming
    ''' MensajesError with a new table holding the single "Almacenar-SinDias" message.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim gr As bdGarlaVan.grupostransportes = apCL.DataContext
        If Not (gr.Lunes Or
           gr.Martes Or
           gr.Miercoles Or
           gr.Jueves Or
           gr.Viernes) Then
            MensajesError = New Hashtable
            MensajesError.Add("Almacenar-SinDias", "Debe seleccionar al menos un día de la semana")
            Cancelar = True
        End If
    End Sub

    Private Sub gcAlumnos_AntesEliminar(gc As tsWPF.tsGridControl, ByRef Cancelar As Boolean) Handles gcAlumnos.AntesEliminar
        ' The grid delete is cancelled so the enrollment itself survives. Removing a student means
        ' clearing the weekday transport slots that point to this route's stops instead.
        Cancelar = True
        ' Acts on the grid's current row, not on the multi-row selection.
        Dim cl As bdGarlaVan.alumnosclases = gc.CurrentItem
        Dim ids = CType(apCL.DataContext, bdGarlaVan.grupostransportes).transportes.Select(Function(t) t.idTransporte).ToList
        ' Only slots that point to one of this route's stops are cleared. Example: Monday pick-up
        ' 5 on this route and Monday drop-off 9 on another route clears only the pick-up.
        If cl.idTransporteRecogidaLunes.HasValue AndAlso ids.Contains(cl.idTransporteRecogidaLunes.Value) Then cl.idTransporteRecogidaLunes = Nothing
        If cl.idTransporteRecogidaMartes.HasValue AndAlso ids.Contains(cl.idTransporteRecogidaMartes.Value) Then cl.idTransporteRecogidaMartes = Nothing
        If cl.idTransporteRecogidaMiercoles.HasValue AndAlso ids.Contains(cl.idTransporteRecogidaMiercoles.Value) Then cl.idTransporteRecogidaMiercoles = Nothing
        If cl.idTransporteRecogidaJueves.HasValue AndAlso ids.Contains(cl.idTransporteRecogidaJueves.Value) Then cl.idTransporteRecogidaJueves = Nothing
        If cl.idTransporteRecogidaViernes.HasValue AndAlso ids.Contains(cl.idTransporteRecogidaViernes.Value) Then cl.idTransporteRecogidaViernes = Nothing
        If cl.idTransporteEntregaLunes.HasValue AndAlso ids.Contains(cl.idTransporteEntregaLunes.Value) Then cl.idTransporteEntregaLunes = Nothing
        If cl.idTransporteEntregaMartes.HasValue AndAlso ids.Contains(cl.idTransporteEntregaMartes.Value) Then cl.idTransporteEntregaMartes = Nothing
        If cl.idTransporteEntregaMiercoles.HasValue AndAlso ids.Contains(cl.idTransporteEntregaMiercoles.Value) Then cl.idTransporteEntregaMiercoles = Nothing
        If cl.idTransporteEntregaJueves.HasValue AndAlso ids.Contains(cl.idTransporteEntregaJueves.Value) Then cl.idTransporteEntregaJueves = Nothing
        If cl.idTransporteEntregaViernes.HasValue AndAlso ids.Contains(cl.idTransporteEntregaViernes.Value) Then cl.idTransporteEntregaViernes = Nothing
        ' Saves at once, then rebuilds the students grid, so a student with no slot left on this
        ' route drops out of the list.
        apCL.Guardar(Nothing, Nothing, False, False)
        ObtieneAlumnos(apCL.DataContext)

    End Sub

    ''' <summary>
    ''' After every save the host reloads the control through RefrescaUC, so grids and bindings
    ''' reflect the stored data.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        apCL.RefrescaUC(False, False)
    End Sub

End Class
