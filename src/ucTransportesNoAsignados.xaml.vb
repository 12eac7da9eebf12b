' Lists students who need transport for a running course and have active classes, but no pickup or
' drop-off transport on any weekday. It also offers actions over those students: opening linked
' records, sending mail, sending messages, printing templates and reassigning transports
' automatically. The control plugs into a tsWPF.ApLineas host through IApLineas: EstableceApLin
' hands over the host, ObtieneContexto creates the bd context, and the host's Cargado, Enlazar,
' ImprimirPlantilla and EjecutarAccion events drive the handlers below. bd is set only in
' ObtieneContexto, so every member that queries or saves needs that call to have run first. Mail,
' message and print actions all take their students from ObtieneDataSource.
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports DevExpress.Xpf.Editors
Imports Microsoft.Win32
Imports DevExpress.Office.Utils
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Bars
Imports GarlaVan.CombinacionCorrespondencia
Imports DevExpress.Xpf.Layout.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Ribbon
Imports System.Data.Entity

Partial Public Class ucTransportesNoAsignados
    Implements IApLineas

    ''' <summary>
    ''' Entity context shared by every query and save in this control; it stays Nothing until
    ''' ObtieneContexto assigns it.
    ''' </summary>
    Dim bd As calnoriaEntities
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach once EstableceApLin assigns the
    ''' host.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Alumnos con transporte no asignado"
        End Get
    End Property

    ''' <summary>
    ''' Runs when the host has loaded: hides the sending tabs the user may not use, then fills both
    ''' template combos.
    ''' </summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Each tab depends on the Otros flag of its own permission code for the current user;
        ' without it the tab is hidden rather than disabled.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosMensaje, True)
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosCorreos, True)
        ' Plantillas de los grupos que trata ApLineas_ImprimirPlantilla; las del correo, por alumno.
        Dim plantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"})
        ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = plantillas
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
        ' Guarded by Count because First throws on an empty list; with no templates nothing is
        ' preselected.
        If plantillas.Count > 0 Then ApLineas.ContenedorL.bePlantilla.EditValue = plantillas.First.idPlantilla
    End Sub

    ''' <summary>
    ''' Defecto selects between the row's default link and a link chosen by the clicked column.
    ''' </summary>
    Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        If Defecto Then
            ' This opens the clicked row's student.
            Dim idAlumno As Integer = Celda.RowData.Row.idAlumno
            Comun.AbrirUcCL(New ucAlumno, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idAlumno, True)
        Else
            ' The field name is lower-cased, so each Case label must be written in lower case to
            ' match.
            Select Case Celda.Column.FieldName.ToLower
                Case "email1"
                    ' An empty email cell does nothing; Exit Select leaves the handler without
                    ' trying to open a mail client.
                    If Celda.Value Is Nothing Then Exit Select
                    Dim mailto_string As String = "mailto:" & Celda.Value.ToString()
                    ' Process.Start on a mailto: string hands the address to the system's mail
                    ' handler; any failure is swallowed, so the user sees no error.
                    Try
                        System.Diagnostics.Process.Start(mailto_string)
                    Catch
                    End Try
                Case "nombrecompletomayusculas"
                    ' The row is used untyped here, so idAlumno is resolved on the row object at
                    ' run time.
                    Dim registro = Celda.RowData.Row
                    Comun.AbrirUcCL(New ucAlumno, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, registro.idAlumno, True)
                Case "claseactual.descripciondetallada"
                    Dim Registro = CType(Celda.RowData.Row, alumnos)
                    ' Students with no ClaseActual get no navigation from this column.
                    If Not Registro.ClaseActual Is Nothing Then
                        Comun.AbrirUcCL(New ucClase, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Registro.ClaseActual.idClase, True)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Both parameters go unread; each call reloads the grid and rebuilds the action list.
    ''' </summary>
    Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ObtieneAlumnos()
        Dim Accione As New List(Of Accion)
        ' Id 1 is the value EjecutarAccion switches on, so the two must stay in step.
        Accione.Add(New Accion With {.idAccion = 1, .Descripcion = "ASIGNA TRANSPORTES AUTOMÁTICAMENTE"})
        ApLineas.ContenedorL.cbAcciones.ItemsSource = Accione
        ' Preselects the only action, so the host can run it without the user picking one first.
        ApLineas.ContenedorL.beAcciones.EditValue = Accione.First.idAccion

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "alumnos"
        End Get
    End Property

    ''' <summary>
    ''' Left empty, so asking the host for a new record has no effect on this list.
    ''' </summary>
    Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function
    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub
    ''' <summary>
    ''' Opens a new context on the first database of the connection data and keeps it in bd, which
    ''' every other member then uses.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
        Return bd
    End Function
    Public Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
        ' Permissions come from the student code AP.ALUMNOS, not from a transport-specific one.
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", ApLineas.dsc.idUsuario)
    End Function
    ''' <summary>
    ''' Checking and unchecking both reload the list the same way, through EstableceDataContext.
    ''' </summary>
    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(Me.DataContext)
    End Sub
    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(Me.DataContext)
    End Sub
    ''' <summary>
    ''' idAlumno is also the key that ObtieneDataSource collects from visible rows.
    ''' </summary>
    Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idAlumno"
    End Function

    ''' <summary>
    ''' Recipients come from ObtieneDataSource, whose exception for an empty selection is not caught
    ''' here. The fixed tag TRANSPORTES goes along with the send.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Dim Aln As List(Of alumnos) = ObtieneDataSource()
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, Aln, ApLineas.dsc.idUsuario, Nothing, "TRANSPORTES", Nothing, True)
    End Sub
    ''' <summary>
    ''' When btSeleccionar is checked, returns the whole grid source, which is the list built in
    ''' ObtieneAlumnos, whatever the filters. Otherwise it gathers only visible data rows and
    ''' reloads those students from bd.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of alumnos)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Return gc.ItemsSource
        Else
            Dim anh As List(Of Integer) = New List(Of Integer)
            Dim a As alumnos
            'Obtiene un listado de identificadores
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim RowHandle As Integer = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(RowHandle) Then
                    a = gc.GetRow(RowHandle)
                    anh.Add(a.idAlumno)
                End If
            Next
            ' If every group is collapsed, only group rows are visible, the list stays empty and
            ' this exception reaches the caller.
            If anh.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If
            ' The query has no OrderBy, so students need not come back in the grid's order.
            Dim Aln As List(Of alumnos) = (From x In bd.alumnos Where anh.Contains(x.idAlumno)).ToList
            Return Aln
        End If
    End Function

    ''' <summary>
    ''' Opens a file picker for the attachment; cancelling leaves the current path as it was.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim d As New Microsoft.Win32.OpenFileDialog
        d.CheckPathExists = True
        d.Filter = "Todos los archivos|*.*"
        If d.ShowDialog Then
            RutaDocumentoAdjunto.EditValue = d.FileName
        End If
    End Sub

    ''' <summary>
    ''' Same recipient rule as the mail button, through ObtieneDataSource, with its exception left
    ''' uncaught.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim Aln As List(Of alumnos) = ObtieneDataSource()
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, Aln, "TRANSPORTES", Nothing, True)
    End Sub

    ''' <summary>
    ''' Prints the chosen template over the students from ObtieneDataSource; the template's category
    ''' code picks the printing route.
    ''' </summary>
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        ' OverwriteChanges makes the following query take the template as stored in the database
        ' instead of a copy already cached in bd.
        bd.plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        ' First throws if no template has this id.
        Dim p As plantillas = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
        ' Only the two codes loaded in ApLineas_Cargado are handled; a template of any other code
        ' prints nothing.
        Select Case p.enumeraciones.Codigo
            Case "GRUPLA.AV-ALUMNOS"
                Informes.ImprimeInforme(p, ObtieneDataSource)
            Case "GRUPLA.ALUMNOS"
                GarlaVan.CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, GarlaVan.CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(ObtieneDataSource), False)
        End Select
    End Sub

    ''' <summary>
    ''' Prototype is never read; it only lets T be inferred, so a caller can get an empty typed list
    ''' even for an anonymous type.
    ''' </summary>
    Public Function CreateTypedList(Of T)(ByVal Prototype As T) As Collections.Generic.List(Of T)
        Return New List(Of T)
    End Function
    ''' <summary>
    ''' Builds the grid source in two stages: the database filters enrolments, and the class-row
    ''' checks run in memory.
    ''' </summary>
    Private Sub ObtieneAlumnos()
        Try
            Dim ListaAlumnos As New List(Of alumnos)
            ' Keeps enrolments that require transport, whose student and enrolment have no
            ' FechaBaja, and whose course ends after now.
            Dim ListaMatriculas As List(Of matriculas) = (From x In bd.matriculas Where x.alumnos.FechaBaja Is Nothing _
                                                    And x.cursos.FechaFin > Now _
                                                    And x.FechaBaja Is Nothing _
                                                    And x.RequiereTransporte).ToList
            For Each ma In ListaMatriculas
                ' At least one class row without FechaBaja is needed; enrolments with no active
                ' class never appear.
                If ma.alumnosclases.Any(Function(z) Not z.FechaBaja.HasValue) Then
                    ' This test spans every class row, including withdrawn ones, so any transport
                    ' id left on a withdrawn row keeps the student off the list.
                    If Not ma.alumnosclases.Any(Function(z) z.idTransporteRecogidaLunes.HasValue _
                                                        Or z.idTransporteRecogidaMartes.HasValue _
                                                        Or z.idTransporteRecogidaMiercoles.HasValue _
                                                        Or z.idTransporteRecogidaJueves.HasValue _
                                                        Or z.idTransporteRecogidaViernes.HasValue _
                                                        Or z.idTransporteEntregaLunes.HasValue _
                                                        Or z.idTransporteEntregaMartes.HasValue _
                                                        Or z.idTransporteEntregaMiercoles.HasValue _
                                                        Or z.idTransporteEntregaJueves.HasValue _
                                                        Or z.idTransporteEntregaViernes.HasValue) Then
                        ' Students are added per enrolment, so a student with two qualifying
                        ' enrolments appears twice.
                        ListaAlumnos.Add(ma.alumnos)
                    End If
                End If
            Next
            gc.ItemsSource = ListaAlumnos
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Action 1 first clears transport ids on active class rows of qualifying enrolments, then
    ''' assigns new ones from the transports valid today.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    'borrar todas las asignaciones de transporte
                    Dim ListaTransportes = bd.transportes.Include(Function(x) x.enumeraciones).ToList.Where(Function(x) tsl5.Utilidades.IntervalosFechasCoincidentes(x.FechaInicio, x.FechaFin, Date.Today, Date.Today) And Not x.FechaBaja.HasValue And x.idLugar.HasValue).ToList
                    ' Errors while clearing are swallowed and assignment still runs. If this save
                    ' fails, the cleared values stay pending in bd and go out with the final save.
                    Try
                        Dim ListaMatriculas As List(Of matriculas) = (From x In bd.matriculas.Include(Function(x) x.alumnosclases) Where x.alumnos.FechaBaja Is Nothing _
                                                                                                                                      And x.cursos.FechaFin > Now _
                                                                                                                                      And x.FechaBaja Is Nothing _
                                                                                                                                      And x.RequiereTransporte).ToList
                        For Each ma In ListaMatriculas
                            If ma.alumnosclases.Any(Function(z) Not z.FechaBaja.HasValue) Then
                                ' Every active class row of each enrolment is cleared here.
                                For Each ac In ma.alumnosclases.Where(Function(z) Not z.FechaBaja.HasValue)
                                With ac
                                    .idTransporteRecogidaLunes = Nothing
                                    .idTransporteRecogidaMartes = Nothing
                                    .idTransporteRecogidaMiercoles = Nothing
                                    .idTransporteRecogidaJueves = Nothing
                                    .idTransporteRecogidaViernes = Nothing
                                    .idTransporteEntregaLunes = Nothing
                                    .idTransporteEntregaMartes = Nothing
                                    .idTransporteEntregaMiercoles = Nothing
                                    .idTransporteEntregaJueves = Nothing
                                    .idTransporteEntregaViernes = Nothing
                                End With
                                Next
                            End If
                        Next
                        bd.SaveChanges()
                    Catch ex As Exception

                    End Try

                    ' Same enrolment filter as the clearing step, plus a required place, since
                    ' matching compares transport and enrolment places.
                    Dim ListaMatriculas2 As List(Of matriculas) = (From x In bd.matriculas.Include(Function(x) x.alumnosclases) Where x.alumnos.FechaBaja Is Nothing _
                                                                                                                                  And x.cursos.FechaFin > Now _
                                                                                                                                  And x.FechaBaja Is Nothing _
                                                                                                                                  And x.RequiereTransporte _
                                                                                                                                  And (x.idLugar <> Nothing)).ToList
                    For Each matricula In ListaMatriculas2
                        ' Only the active class row with the latest FechaInscripcion receives
                        ' transports; other active rows stay cleared.
                        Dim idAlumnoClase = matricula.alumnosclases.Where(Function(z) Not z.FechaBaja.HasValue).OrderByDescending(Function(x) x.FechaInscripcion).FirstOrDefault
                        If idAlumnoClase Is Nothing Then Continue For
                        With idAlumnoClase
                            ' A pickup matches on weekday, the enrolment's place and type
                            ' RECOGIDA, leaving 0 to under 35 minutes before class start; the
                            ' latest one wins. Example: class at 9:00 with pickups at 8:20, 8:30
                            ' and 8:50 gives gaps of 40, 30 and 10, so 8:50 is chosen.
                            If .clases.HoraInicioLunes IsNot Nothing Then
                                ' The Any test and the Where below repeat the same condition; a
                                ' change to one must be made to the other, or First will throw.
                                If ListaTransportes.Any(Function(x) x.Lunes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioLunes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioLunes.Value - x.Hora).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Lunes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioLunes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioLunes.Value - x.Hora).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteRecogidaLunes = u.idTransporte
                                End If
                            End If
                            ' Same pickup rule for Tuesday.
                            If .clases.HoraInicioMartes IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Martes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioMartes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioMartes.Value - x.Hora).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Martes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioMartes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioMartes.Value - x.Hora).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteRecogidaMartes = u.idTransporte
                                End If
                            End If
                            ' Same pickup rule for Wednesday.
                            If .clases.HoraInicioMiercoles IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Miercoles And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioMiercoles.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioMiercoles.Value - x.Hora).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Miercoles And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioMiercoles.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioMiercoles.Value - x.Hora).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteRecogidaMiercoles = u.idTransporte
                                End If
                            End If
                            ' Same pickup rule for Thursday.
                            If .clases.HoraInicioJueves IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Jueves And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioJueves.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioJueves.Value - x.Hora).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Jueves And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioJueves.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioJueves.Value - x.Hora).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteRecogidaJueves = u.idTransporte
                                End If
                            End If
                            ' Same pickup rule for Friday.
                            If .clases.HoraInicioViernes IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Viernes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioViernes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioViernes.Value - x.Hora).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Viernes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "RECOGIDA" And (.clases.HoraInicioViernes.Value - x.Hora).TotalMinutes < 35 And (.clases.HoraInicioViernes.Value - x.Hora).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteRecogidaViernes = u.idTransporte
                                End If
                            End If

                            ' A drop-off matches type ENTREGA, leaving 0 to under 35 minutes after
                            ' class end. The descending order picks the latest match: class ending
                            ' 14:00 with drop-offs at 14:10 and 14:30 gives 14:30.
                            If .clases.HoraFinLunes IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Lunes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinLunes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinLunes.Value).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Lunes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinLunes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinLunes.Value).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteEntregaLunes = u.idTransporte
                                End If
                            End If
                            ' Same drop-off rule for Tuesday.
                            If .clases.HoraFinMartes IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Martes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinMartes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinMartes.Value).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Martes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinMartes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinMartes.Value).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteEntregaMartes = u.idTransporte
                                End If
                            End If
                            ' Same drop-off rule for Wednesday.
                            If .clases.HoraFinMiercoles IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Miercoles And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinMiercoles.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinMiercoles.Value).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Miercoles And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinMiercoles.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinMiercoles.Value).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteEntregaMiercoles = u.idTransporte
                                End If
                            End If
                            ' Same drop-off rule for Thursday.
                            If .clases.HoraFinJueves IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Jueves And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinJueves.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinJueves.Value).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Jueves And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinJueves.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinJueves.Value).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteEntregaJueves = u.idTransporte
                                End If
                            End If
                            ' Same drop-off rule for Friday.
                            If .clases.HoraFinViernes IsNot Nothing Then
                                If ListaTransportes.Any(Function(x) x.Viernes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinViernes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinViernes.Value).TotalMinutes > -1) Then
                                    Dim u = ListaTransportes.Where(Function(x) x.Viernes And x.idLugar = matricula.idLugar And x.enumeraciones.Descripcion = "ENTREGA" And (x.Hora - .clases.HoraFinViernes.Value).TotalMinutes < 35 And (x.Hora - .clases.HoraFinViernes.Value).TotalMinutes > -1).OrderByDescending(Function(x) x.Hora).First
                                    .idTransporteEntregaViernes = u.idTransporte
                                End If
                            End If

                        End With
                    Next
                    ' A single save stores every assignment; a failure is shown in a message box
                    ' and the grid is not reloaded.
                    bd.SaveChanges()
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
                End Try


        End Select
    End Sub


End Class
