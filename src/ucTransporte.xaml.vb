' Edits one transport record (a stop) and its list of students, as a control that plugs into the
' ApCabLin header/lines framework through IApCabLin. The framework passes in its ApCabLin through
' EstableceApCabLin, then asks for a context, permissions, lookup lists and the record to show.
' The entity context created in ObtieneContexto is kept in bd and reused by every later query and
' save, so it must be created before the other members run. Loading a record fills a grid with
' active student-class rows tied to this transport on any weekday, and computed day columns show
' which days use it. Selected students can be sent mail or messages, and deleting a grid row only
' detaches the student from this transport.
Imports System.Data.Objects
Imports System.Data.Objects.SqlClient
Imports System.Linq
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports bdGarlaVan
Imports DevExpress.Xpf.Editors
Imports tsl5
Imports tsl5.Extensiones
Imports tsZIP
Imports tsUtilsPDF
Imports DevExpress.Xpf.Core

Public Class ucTransporte
    Implements IApCabLin
    ''' <summary>
    ''' Entity context shared by all queries here, so entities edited in the grid are tracked by the
    ''' same context that apCL saves.
    ''' </summary>
    Private bd As m3academiaEntities
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to the framework's events once
    ''' EstableceApCabLin assigns it.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    'Acceso a propiedades ApCabLin
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Parada"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idTransporte"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "transportes"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a new context on the first database in the connection data and stores it in bd
        ' before returning it to the framework.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Both bd and apCL must already be set; the rights are read for the "AP.ADMINISTRATIVOS"
        ' key and the current user.
        Dim p = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim tr = CType(apCL.DataContext, bdGarlaVan.transportes)
        Return tr.idTransporte.ToString
    End Function

    Private Sub Ap_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Only the student-name link column reacts; any other linked column does nothing.
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnos.nombrecompletomayusculas"
                'Abre ventana de aps del alumno
                Dim alc = CType(Celda.RowData.Row, bdGarlaVan.alumnosclases)
                Dim ucAlumno As New ucAlumno
                ' Assumes the host window is a dxwInicio; any other host makes CType throw.
                Dim wPapa = CType(Window.GetWindow(Me), dxwInicio)
                ' Opens the student's own control in the host window's document group, keyed by
                ' the row's idAlumno.
                AbrirUcCL(ucAlumno, wPapa.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, alc.idAlumno, True)
        End Select
    End Sub

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim tr = CType(apCL.DataContext, bdGarlaVan.transportes)
            ' Works on the selected grid rows, then takes each row's student.
            Dim alsC = (From c In gcAlumnos.ElementosSeleccionados).Cast(Of bdGarlaVan.alumnosclases).ToList
            Dim als = (From c In alsC Select c.alumnos).ToList
            ' An empty selection is reported by throwing into the Catch below, which shows the
            ' text in a message box.
            If als.Count = 0 Then Throw New Exception("Seleccione al menos un alumno.")

            ' Text fields pass through NothingAVacio; the send is tagged "TRANSPORTES" with this
            ' transport's id.
            EnviaCorreos2(bd, NothingAVacio(tbAsuntoCorreo.Text),
                          NothingAVacio(tbCuerpo.Text), cbPlantilla.EditValue,
                          NothingAVacio(RutaDocumentoAdjunto.Text), als,
                          apCL.dsc.idUsuario, Nothing, "TRANSPORTES", tr.idTransporte, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim alsC = (From c In gcAlumnos.ElementosSeleccionados).Cast(Of bdGarlaVan.alumnosclases).ToList
            Dim als = (From c In alsC Select c.alumnos).ToList
            If als.Count = 0 Then Throw New Exception("Seleccione al menos un alumno.")

            ' The message send is tagged "TRANSPORTE", which differs from the mail tag above.
            EnviaMensaje(bd, NothingAVacio(tbAsunto.Text), als, "TRANSPORTE", Nothing, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Each send tab stays visible only if the user has the Otros right for that send type.
        If Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros = False Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        If Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros = False Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Lookup lists come from enumeration groups; stops are sorted by description, and
        ' templates come from two template groups.
        cbTipo.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPTRANS").ToList
        cbParada.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "PARADAS" Order By x.Descripcion).ToList
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
    End Sub

    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Try
            Dim tr As transportes

            ' A Nothing key means a new record, whose type defaults to the enumeration coded
            ' "TIPTRANS.R"; First throws if that code is absent.
            If ValorCampoIndice Is Nothing Then
                tr = New transportes
                tr.idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPTRANS.R").First.idEnumeracion
            Else
                Dim idTransporte As Integer = CInt(ValorCampoIndice)
                ' First throws when the id does not exist; the Catch rethrows it unchanged to the
                ' framework.
                tr = (From x In bd.transportes Where x.idTransporte = idTransporte).First
            End If

            ' The grid is reloaded with every record load, so it always matches the shown
            ' transport.
            ObtieneAlumnos(tr)

            Return tr
        Catch ex As Exception
            Throw
        End Try
    End Function

    Sub ObtieneAlumnos(tr As bdGarlaVan.transportes)
        ' Returns rows with no FechaBaja where any of the ten pickup or delivery weekday fields
        ' equals this id, so a student who only has a Thursday delivery on this route is still
        ' listed.
        gcAlumnos.ItemsSource = (From x In bd.alumnosclases Where (x.FechaBaja.HasValue = False) _
                                   And (x.idTransporteRecogidaLunes = tr.idTransporte _
                                        Or x.idTransporteRecogidaMartes = tr.idTransporte _
                                        Or x.idTransporteRecogidaMiercoles = tr.idTransporte _
                                        Or x.idTransporteRecogidaJueves = tr.idTransporte _
                                        Or x.idTransporteRecogidaViernes = tr.idTransporte _
                                        Or x.idTransporteEntregaLunes = tr.idTransporte _
                                        Or x.idTransporteEntregaMartes = tr.idTransporte _
                                        Or x.idTransporteEntregaMiercoles = tr.idTransporte _
                                        Or x.idTransporteEntregaJueves = tr.idTransporte _
                                        Or x.idTransporteEntregaViernes = tr.idTransporte)).ToList
    End Sub

    ''' <summary>
    ''' Fills the unbound weekday columns for each grid row from that row's underlying transport
    ''' fields.
    ''' </summary>
    Private Sub gcAlumnos_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs) Handles gcAlumnos.CustomUnboundColumnData
        Dim tr = CType(apCL.DataContext, bdGarlaVan.transportes)
        Select Case e.Column.FieldName.ToLower
            Case "lunes"
                Dim RecogidaLunes As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaLunes")
                Dim EntregaLunes As Integer? = e.GetListSourceFieldValue("idTransporteEntregaLunes")
                ' Comparing a Nothing slot with the id yields Nothing, and If turns that into
                ' False, so Or always gets plain Booleans. Example: pickup 7, delivery Nothing,
                ' route 7 gives True.
                e.Value = ((If(RecogidaLunes = tr.idTransporte, True, False)) Or (If(EntregaLunes = tr.idTransporte, True, False)))
            Case "martes"
                Dim RecogidaMartes As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaMartes")
                Dim EntregaMartes As Integer? = e.GetListSourceFieldValue("idTransporteEntregaMartes")
                e.Value = ((If(RecogidaMartes = tr.idTransporte, True, False)) Or (If(EntregaMartes = tr.idTransporte, True, False)))
            Case "miercoles"
                Dim RecogidaMiercoles As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaMiercoles")
                Dim EntregaMiercoles As Integer? = e.GetListSourceFieldValue("idTransporteEntregaMiercoles")
                e.Value = ((If(RecogidaMiercoles = tr.idTransporte, True, False)) Or (If(EntregaMiercoles = tr.idTransporte, True, False)))
            Case "jueves"
                Dim RecogidaJueves As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaJueves")
                Dim EntregaJueves As Integer? = e.GetListSourceFieldValue("idTransporteEntregaJueves")
                e.Value = ((If(RecogidaJueves = tr.idTransporte, True, False)) Or (If(EntregaJueves = tr.idTransporte, True, False)))
            Case "viernes"
                Dim RecogidaViernes As Integer? = e.GetListSourceFieldValue("idTransporteRecogidaViernes")
                Dim EntregaViernes As Integer? = e.GetListSourceFieldValue("idTransporteEntregaViernes")
                e.Value = ((If(RecogidaViernes = tr.idTransporte, True, False)) Or (If(EntregaViernes = tr.idTransporte, True, False)))
        End Select
    End Sub

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim tr = CType(apCL.DataContext, bdGarlaVan.transportes)
        ' Saving is refused when none of the five weekday flags is set.
        If tr.Lunes = False And tr.Martes = False And tr.Miercoles = False And tr.Jueves = False And tr.Viernes = False Then
            ' A new table replaces any message table passed in by the caller.
            MensajesError = New Hashtable
            MensajesError.Add("Almacenar-SinDias", "Debe seleccionar al menos un día de la semana")
            Cancelar = True
        End If
    End Sub

    Private Sub gcAlumnos_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcAlumnos.AntesEliminar
        ' Deleting a row would remove the student's class record, so the delete is cancelled and
        ' only the transport fields pointing to this route are cleared; slots on other routes
        ' are kept.
        Cancelar = True
        ' Acts on the focused row only, not on the selection.
        Dim alc = CType(gc.CurrentItem, bdGarlaVan.alumnosclases)
        Dim idT = CType(apCL.DataContext, bdGarlaVan.transportes).idTransporte
        ' Slots holding Nothing compare as Nothing and are left alone; only slots equal to this
        ' route are cleared.
        If alc.idTransporteRecogidaLunes = idT Then alc.idTransporteRecogidaLunes = Nothing
        If alc.idTransporteRecogidaMartes = idT Then alc.idTransporteRecogidaMartes = Nothing
        If alc.idTransporteRecogidaMiercoles = idT Then alc.idTransporteRecogidaMiercoles = Nothing
        If alc.idTransporteRecogidaJueves = idT Then alc.idTransporteRecogidaJueves = Nothing
        If alc.idTransporteRecogidaViernes = idT Then alc.idTransporteRecogidaViernes = Nothing
        If alc.idTransporteEntregaLunes = idT Then alc.idTransporteEntregaLunes = Nothing
        If alc.idTransporteEntregaMartes = idT Then alc.idTransporteEntregaMartes = Nothing
        If alc.idTransporteEntregaMiercoles = idT Then alc.idTransporteEntregaMiercoles = Nothing
        If alc.idTransporteEntregaJueves = idT Then alc.idTransporteEntregaJueves = Nothing
        If alc.idTransporteEntregaViernes = idT Then alc.idTransporteEntregaViernes = Nothing
        ' The change is saved at once, outside the normal save command.
        apCL.Guardar(Nothing, Nothing, False, False)
        ' Reloading drops the row from the grid, because none of its slots now points here.
        ' Example: Monday pickup 7 and Wednesday delivery 9 on route 7 leaves only Wednesday set,
        ' so the row disappears.
        ObtieneAlumnos(CType(apCL.DataContext, bdGarlaVan.transportes))
    End Sub

    Private Sub ButtonEdit_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim tr = CType(apCL.DataContext, bdGarlaVan.transportes)

        Dim w As New dxwGruposTransportes(bd, tr)

        ' The group dialog opens only when this save call returns False.
        If apCL.Guardar(Nothing, Nothing, True, False) = False Then
            Dim r = w.ShowDialog
            ' Taken as a whole, this passes only when the dialog returns True and a group was
            ' chosen; a Nothing result makes r = True Nothing, which If treats as False.
            If (r Is Nothing OrElse r = True) AndAlso (w.Grupo IsNot Nothing AndAlso r = True) Then
                ' Both the navigation property and the editor text are set, because the editor
                ' shows the description and not the entity.
                tr.grupostransportes = w.Grupo
                beRuta.EditValue = w.Grupo.Descripcion
            End If
        End If
    End Sub
End Class
