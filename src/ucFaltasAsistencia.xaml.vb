' Code-behind for a WPF screen, hosted by a tsWPF.ApCabLin container, where a teacher marks which
' enrolled students missed a class on a given date and edits a second grid of attendees without
' enrolment. The host first calls ObtieneContexto to create the database context, then
' ObtieneDataContext to fill the class list and bind the grid. Changing the class, or moving
' keyboard focus on the date, runs RellenaDatos. RellenaDatos swaps in a fresh context and
' rebuilds one AlumnoFaltaAsistencia row per active student. Guardar_ItemClick turns those rows
' into inserts, updates or deletes on that same context and then forces a reload.
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones

Public Class ucFaltasAsistencia
    Implements tsWPF.IApCabLin

#Region "Variables"
    ''' <summary>
    ''' Working context: replaced on every reload by RellenaDatos, and the one whose tracked
    ''' entities Guardar_ItemClick saves.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities
    ''' <summary>
    ''' Context returned to the host by ObtieneContexto; RellenaDatos never disposes this one when
    ''' it replaces bd.
    ''' </summary>
    Private bdContexto As bdGarlaVan.calnoriaEntities
    Private WithEvents apCL As tsWPF.ApCabLin
    ''' <summary>
    ''' One row per active student of the loaded class. The grid keeps this same instance as its
    ''' ItemsSource, so it is cleared and refilled, never reassigned.
    ''' </summary>
    Private ListadoFaltasAsistencia As New List(Of AlumnoFaltaAsistencia)
    ''' <summary>
    ''' Class and date of the last load, compared in RellenaDatos to skip reloads when nothing
    ''' changed.
    ''' </summary>
    Private idClase As Integer?
    Private Fecha As Date?
    ''' <summary>
    ''' Re-entrancy flag so a second click cannot start another save while one is running.
    ''' </summary>
    Private Guardando As Boolean
#End Region
#Region "Inicialización e Implementación de Interfaz"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Faltas de Asistencia"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            ' Empty key field and base table, since the screen is not tied to one record and
            ' builds its own data in ObtieneDataContext.
            Return ""
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        bdContexto = bd
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' Uses the context created in ObtieneContexto, so the host must call that first.
        Return GarlaVan.Comun.ObtienePermisos(bd, "AP.FALTASASISTENCIA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Return "Faltas Asistencia"
    End Function

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The standard save, delete, new and state items are hidden; saving runs only through the
        ' custom button built below.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

        Dim btGuardarFaltas As New DevExpress.Xpf.Bars.BarButtonItem

        btGuardarFaltas.Name = "btGuardarFaltas"
        btGuardarFaltas.Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png"))
        btGuardarFaltas.Hint = "Guardar"
        btGuardarFaltas.IsEnabled = True
        apCL.ContenedorCL.BarraBotones.Items.Add(btGuardarFaltas)

        Dim ilGuardar As New DevExpress.Xpf.Bars.BarButtonItemLink

        ilGuardar.Name = "ilGuardar"
        ' The link finds its item by name, so BarItemName must match btGuardarFaltas.Name.
        ' Inserting at index 0 of the first bar puts Guardar first.
        ilGuardar.BarItemName = btGuardarFaltas.Name
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Insert(0, ilGuardar)

        AddHandler btGuardarFaltas.ItemClick, AddressOf Guardar_ItemClick
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.EstadosCablin.Insertar
                ' In insert state the date is reset to the database server's current time rather
                ' than the local clock.
                teFecha.EditValue = GarlaVan.Comun.AhoraMysql(bd)
        End Select
    End Sub
#End Region
#Region "Rellena Datos"
    ''' <summary>
    ''' Introduciremos en las variables idClase y Fecha la clase y el día que se ha escogido. 
    ''' Estas variables servirán para no continuar el proceso cuando se vuelve a disparar a 
    ''' causa de un cambio en la fecha. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RellenaDatos(ByVal FuerzaRelleno As Boolean)
        Try
            ' Runs when the selected class or the date's day differs from the cached
            ' idClase/Fecha, or when the caller forces it, as Guardar does after saving.
            If idClase <> leClase.EditValue Or Fecha <> teFecha.EditValue.Date Or FuerzaRelleno Then
                If Not leClase.EditValue Is Nothing Then
                    Dim bdAnterior As bdGarlaVan.calnoriaEntities = bd
                    ' A new context makes queries return current database values instead of
                    ' entities already tracked by the previous one. Row entities then belong to
                    ' this new bd, which Guardar must use.
                    bd = bdGarlaVan.Utilidades.NuevaConexion(apCL.dcn.BasesDatos(0), False, False)
                    idClase = leClase.EditValue
                    Fecha = teFecha.EditValue.Date
                    ListadoFaltasAsistencia.Clear()

                    'Obtenemos los datos de la clase. Para datos como el horario
                    Dim ListadoAlumnos As List(Of bdGarlaVan.alumnosclases) = (From ac In bd.alumnosclases.Include("alumnos")
                                                                                Where ac.idClase = idClase And
                                                                                      ac.FechaBaja = Nothing And ac.alumnos.FechaBaja = Nothing
                                                                                Select ac).ToList()
                    ' First throws if the class id does not exist; the outer Catch shows the
                    ' message.
                    Dim Clase As bdGarlaVan.clases = (From c In bd.clases Where c.idClase = idClase).First

#Region "Datos de la clase para rellenar"
                    teHorario.EditValue = Clase.DescripcionHorariaCorta
                    teAula.EditValue = Clase.aulas.Identificador
                    teCentroAcademico.EditValue = Clase.centrosacademicos.Descripcion
                    teCurso.EditValue = Clase.cursos.Descripcion
                    ' A class may have no teacher, so any failure building the name leaves the
                    ' field blank.
                    Try
                        teProfesor.EditValue = Clase.profesores.Apellidos & ", " & Clase.profesores.Nombre
                    Catch ex As Exception
                        teProfesor.EditValue = ""
                    End Try
#End Region
                    For Each Al As bdGarlaVan.alumnosclases In ListadoAlumnos
                        Dim mv As New AlumnoFaltaAsistencia
                        mv.alumnosclases = Al
                        Dim ListadoFaltas As List(Of bdGarlaVan.faltasasistencias) =
                            (From f In bd.faltasasistencias
                             Where f.idAlumnoClase = Al.idalumnoclase And
                                   f.Fecha = Fecha
                             Select f).ToList()

                        ' Only the first absence record for the student and date is used, even if
                        ' several match.
                        If ListadoFaltas.Count > 0 Then
                            Dim FechaAviso As Date? = Nothing
                            ' Picks the earliest of the four notice timestamps via their numeric
                            ' form. For example, email 1 at 10:00 and message 1 at 09:30 gives
                            ' 09:30. A non-empty result later locks HaFaltado.
                            If ListadoFaltas.First.FechaAvisoEmail1.HasValue Then FechaAviso = ListadoFaltas.First.FechaAvisoEmail1
                            If ListadoFaltas.First.FechaAvisoEmail2.HasValue Then FechaAviso = If(Not FechaAviso.HasValue, ListadoFaltas.First.FechaAvisoEmail2, Math.Min(FechaAviso.ValorNumerico, ListadoFaltas.First.FechaAvisoEmail2.ValorNumerico).ToString.FechaStringADate(True))
                            If ListadoFaltas.First.FechaAvisoMensaje1.HasValue Then FechaAviso = If(Not FechaAviso.HasValue, ListadoFaltas.First.FechaAvisoMensaje1, Math.Min(FechaAviso.ValorNumerico, ListadoFaltas.First.FechaAvisoMensaje1.ValorNumerico).ToString.FechaStringADate(True))
                            If ListadoFaltas.First.FechaAvisoMensaje2.HasValue Then FechaAviso = If(Not FechaAviso.HasValue, ListadoFaltas.First.FechaAvisoMensaje2, Math.Min(FechaAviso.ValorNumerico, ListadoFaltas.First.FechaAvisoMensaje2.ValorNumerico).ToString.FechaStringADate(True))
                            If FechaAviso.HasValue Then
                                mv.FechaHoraPrimerAviso = FechaAviso.Value.ToShortDateString & " " & FechaAviso.Value.ToShortTimeString
                            Else
                                mv.FechaHoraPrimerAviso = ""
                            End If

                            mv.Observaciones = ListadoFaltas.First.Observaciones
                            mv.idFaltaAsistencia = ListadoFaltas.First.idfaltasasistencia
                            mv.HaFaltado = ListadoFaltas.First.HaFaltado
                        Else
                            ' Students with no record get id 0, which Guardar treats as "insert if
                            ' anything was marked".
                            mv.idFaltaAsistencia = 0
                            mv.FechaHoraPrimerAviso = ""
                            mv.HaFaltado = False
                            mv.Observaciones = ""
                        End If
                        ListadoFaltasAsistencia.Add(mv)
                    Next
                    ' The list raises no change notifications, so the grid must be told to re-read
                    ' it.
                    gcFaltasAsistencia.RefreshData()

                    ' Bound to a query on bd, so the entities this grid shows are tracked by the
                    ' same context and are saved with the absences.
                    gcAsistenciaSM.ItemsSource = (From asm In bd.asistenciassinmatricula
                                                  Where asm.Fecha = Me.Fecha And
                                                        asm.idClase = Me.idClase)
                    ' Disposes the replaced context unless it is the one owned by the host.
                    If bdAnterior IsNot Nothing AndAlso bdAnterior IsNot bdContexto Then bdAnterior.Dispose()
                End If
            End If
        Catch ex As Exception
            ' Errors are shown and not rethrown, leaving the previous grid contents in place.
            DXMessageBox.Show(ex.Message, "Error en RellenaDatos")
        End Try
    End Sub
#End Region
#Region "Eventos EditValueChanged"
    Private Sub teFecha_IsKeyboardFocusedChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles teFecha.IsKeyboardFocusedChanged
        ' Reloads on focus gain and loss rather than on every keystroke; the cached idClase/Fecha
        ' check stops repeat loads.
        RellenaDatos(False)
    End Sub

    Private Sub leClase_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles leClase.EditValueChanged
        RellenaDatos(False)
    End Sub
#End Region
#Region "Guardar"
    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        If Not Guardando Then
            Try
                Guardando = True
                ' Pushes pending cell edits in both grids into their row objects before they are
                ' read.
                tvFaltasAsistencia.CommitEditing()
                tvAsistenciaSM.CommitEditing()

                ' Local variables shadow the fields and take the current editor values.
                Dim idClase As Integer = leClase.EditValue
                Dim fechaActual As Date = teFecha.EditValue.Date


                Dim Clase = bd.clases.First(Function(x) x.idClase = idClase)
                Dim ExisteHorarioParaFecha = False

                ' Saturday and Sunday have no case, so those dates always trigger the
                ' confirmation.
                Select Case fechaActual.DayOfWeek
                    Case DayOfWeek.Monday
                        If Clase.HoraInicioLunes.HasValue Then ExisteHorarioParaFecha = True
                    Case DayOfWeek.Tuesday
                        If Clase.HoraInicioMartes.HasValue Then ExisteHorarioParaFecha = True
                    Case DayOfWeek.Wednesday
                        If Clase.HoraInicioMiercoles.HasValue Then ExisteHorarioParaFecha = True
                    Case DayOfWeek.Thursday
                        If Clase.HoraInicioJueves.HasValue Then ExisteHorarioParaFecha = True
                    Case DayOfWeek.Friday
                        If Clase.HoraInicioViernes.HasValue Then ExisteHorarioParaFecha = True
                End Select

                Dim AceptaGuardar = True

                If Not ExisteHorarioParaFecha Then
                    AceptaGuardar = DXMessageBox.Show("Atención la fecha escogida no está en el horario de la clase. ¿Desea Continuar?", "Atención", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes
                End If

                If AceptaGuardar Then
                    ' One server timestamp is shared by every record created in this save.
                    Dim FechaAhora As Date = GarlaVan.Comun.AhoraMysql(bd)
                    For Each f In ListadoFaltasAsistencia
                        ' A row with no observations and no absence: its existing record is
                        ' deleted only if no notice was sent, otherwise it is kept.
                        If f.Observaciones.NothingAVacio() = "" And f.HaFaltado = False Then
                            If f.idFaltaAsistencia > 0 And f.FechaHoraPrimerAviso = "" Then
                                bd.faltasasistencias.DeleteObject(bd.faltasasistencias.First(Function(x) x.idfaltasasistencia = f.idFaltaAsistencia))
                            End If
                        Else
                            If f.idFaltaAsistencia = 0 Then
                                If f.HaFaltado Or Not f.Observaciones.NothingAVacio() = "" Then
                                    Dim Telefono1, Telefono2 As String
                                    ' A 9-character phone is kept only if it starts with 6 or 7,
                                    ' and an 11-character one is kept as is. Anything else becomes
                                    ' empty and is stored as Nothing. For example, "612345678" is
                                    ' kept and "912345678" is dropped.
                                    If f.alumnosclases.alumnos.Tlf1.NothingAVacio().Length = 9 Then
                                        If f.alumnosclases.alumnos.Tlf1.StartsWith("6") Or f.alumnosclases.alumnos.Tlf1.StartsWith("7") Then
                                            Telefono1 = f.alumnosclases.alumnos.Tlf1
                                        Else
                                            Telefono1 = ""
                                        End If
                                    ElseIf f.alumnosclases.alumnos.Tlf1.NothingAVacio().Length = 11 Then
                                        Telefono1 = f.alumnosclases.alumnos.Tlf1
                                    Else
                                        Telefono1 = ""
                                    End If

                                    If f.alumnosclases.alumnos.Tlf2.NothingAVacio().Length = 9 Then
                                        If f.alumnosclases.alumnos.Tlf2.StartsWith("6") Or f.alumnosclases.alumnos.Tlf2.StartsWith("7") Then
                                            Telefono2 = f.alumnosclases.alumnos.Tlf2
                                        Else
                                            Telefono2 = ""
                                        End If
                                    ElseIf f.alumnosclases.alumnos.Tlf2.NothingAVacio().Length = 11 Then
                                        Telefono2 = f.alumnosclases.alumnos.Tlf2
                                    Else
                                        Telefono2 = ""
                                    End If

                                    ' New record copying the student's emails and filtered phones
                                    ' as they are now, with empty values stored as Nothing.
                                    Dim faltaNew As New bdGarlaVan.faltasasistencias With
                                        {
                                            .FechaCreacion = FechaAhora,
                                            .idAlumnoClase = f.alumnosclases.idalumnoclase,
                                            .Fecha = teFecha.EditValue,
                                            .Email1 = If(f.alumnosclases.alumnos.email1.NothingAVacio() = "", Nothing, f.alumnosclases.alumnos.email1),
                                            .Email2 = If(f.alumnosclases.alumnos.email2.NothingAVacio() = "", Nothing, f.alumnosclases.alumnos.email2),
                                            .Tlf1 = If(Telefono1 = "", Nothing, Telefono1),
                                            .Tlf2 = If(Telefono2 = "", Nothing, Telefono2),
                                            .Observaciones = f.Observaciones,
                                            .HaFaltado = f.HaFaltado
                                        }
                                    bd.faltasasistencias.AddObject(faltaNew)
                                End If
                            Else
                                ' Existing record: observations always update, but HaFaltado only
                                ' changes while no notice has been sent, matching the editor lock
                                ' in tvFaltasAsistencia_ShowingEditor.
                                Dim faltaBD = bd.faltasasistencias.First(Function(x) x.idfaltasasistencia = f.idFaltaAsistencia)
                                faltaBD.Observaciones = f.Observaciones
                                If f.FechaHoraPrimerAviso = "" Then faltaBD.HaFaltado = f.HaFaltado
                            End If
                        End If
                    Next
                    ' Saves everything bd tracks, including edits made in the
                    ' attendance-without-enrolment grid.
                    bd.SaveChanges()

                    ' The forced reload reads back new ids, so a second save updates these records
                    ' instead of inserting them again.
                    RellenaDatos(True)
                End If
            Catch ex As Exception
                ' The error is passed to the host's handler and also shown to the user.
                GarlaVan.Comun.ErrorNoControladoApCL(apCL, ex)
                DXMessageBox.Show(ex.Message, "Error")
            Finally
                ' Runs on success, cancel or error, so the button works again.
                Guardando = False
            End Try
        End If
    End Sub
#End Region
#Region "Inicializar Datos"
    ''' <summary>
    ''' Empty: the class lookup is filled in ObtieneDataContext instead.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        ' A single server timestamp serves as the initial date and as the reference for which
        ' courses are active.
        Dim Context = New With {
            .Fecha = GarlaVan.Comun.AhoraMysql(bd)
        }


        Dim Consulta As IQueryable(Of bdGarlaVan.clases) = Nothing

        ' The screen only supports opening without a key value; any key value throws.
        If ValorCampoIndice Is Nothing Then
            Select Case GarlaVan.Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    ' Classes in the user's academic centres or taught by the user's teacher id,
                    ' whose course dates include today and which have no leave date.
                    Consulta = (From c In bd.clases
                                Where
                                    (GarlaVan.Comun.idCentros.Contains(CInt(c.idCentroAcademico)) Or c.idProfesor = GarlaVan.Comun.idProfesor) And
                                    c.cursos.FechaInicio <= Context.Fecha And c.cursos.FechaFin >= Context.Fecha And
                                    c.FechaBaja.HasValue = False)
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    Consulta = (From c In bd.clases
                                Where
                                    c.idProfesor = GarlaVan.Comun.idProfesor And c.FechaBaja.HasValue = False And
                                    c.cursos.FechaInicio <= Context.Fecha And c.cursos.FechaFin >= Context.Fecha And
                                    c.FechaBaja.HasValue = False)
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    Consulta = (From c In bd.clases
                                Where
                                    c.cursos.FechaInicio <= Context.Fecha And c.cursos.FechaFin >= Context.Fecha And
                                    c.FechaBaja.HasValue = False)
            End Select
        Else
            Throw New Exception("Error no controlado")
        End If



        ' Only sets the date; the grid fills when a class is chosen in leClase.
        teFecha.EditValue = Context.Fecha


        leClase.ItemsSource = Consulta.OrderBy(Function(x) x.Descripcion).ToList()

        gcFaltasAsistencia.ItemsSource = ListadoFaltasAsistencia
        ' Controls are bound directly above, so no data context object is returned to the host.
        Return Nothing
    End Function
#End Region
#Region "Evento ShowingEditor"
    Private Sub tvFaltasAsistencia_ShowingEditor(sender As Object, e As ShowingEditorEventArgs) Handles tvFaltasAsistencia.ShowingEditor
        ' Once a row shows a notice date, its absence flag cannot be edited. This keeps the grid
        ' consistent with the save rules.
        If e.Column.FieldName.ToLower = "hafaltado" Then
            Dim RowView As AlumnoFaltaAsistencia = gcFaltasAsistencia.GetRow(e.RowHandle)
            If RowView.FechaHoraPrimerAviso <> "" Then
                e.Cancel = True
                e.Handled = True
            End If
        End If
    End Sub
#End Region
#Region "Eventos de InitTableView"
    Private Sub tvAsistenciaSM_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvAsistenciaSM.InitNewRow
        Dim fechaActual As Date = teFecha.EditValue.Date
        Dim idClase As Integer = leClase.EditValue

        ' New rows in the attendance-without-enrolment grid take the screen's current date (day
        ' only) and selected class.
        gcAsistenciaSM.SetCellValue(e.RowHandle, "Fecha", fechaActual)
        gcAsistenciaSM.SetCellValue(e.RowHandle, "idClase", idClase)
    End Sub
#End Region
#Region "AntesGuardar y EliminarConsulta"
    ''' <summary>
    ''' Empty: the standard save is hidden, and saving is done in Guardar_ItemClick.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
    End Sub
#End Region
End Class
