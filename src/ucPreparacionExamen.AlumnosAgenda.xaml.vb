' Backs an exam-preparation editor: it adds students to the preparation through a selection
' dialog, manages documents attached in a detail grid, prints a template, emails or messages the
' teacher, and keeps a scheduler in step with the preparation's date and times. The scheduler's
' source, RegistrosAgenda, is rebuilt from the teacher's and the students' agendas, and
' ModificaRegistroActual then adds the preparation itself as the event with id 0. Creating,
' editing, dragging or resizing that event writes its start and end back into Fecha, HoraInicio
' and HoraFin of apCL.DataContext. Entering the Modificando state reloads the agenda. Actions that
' add students or send messages first call apCL.Guardar and continue only when it returns False.
Imports System.ComponentModel
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports tsWPF
Imports bdGarlaVan.ModuloAdministracion
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.Xpf.Bars
Imports bdGarlaVan

Partial Public Class ucPreparacionExamen
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "Declaraciones"

#End Region

#Region "Funciones Privadas"
    ''' <summary>
    ''' The student ids already in the preparation are passed to the dialog. Only rows the user
    ''' marks Seleccionado become new alumnospreparacionesexamenes entries, and the agenda is then
    ''' rebuilt so their appointments appear.
    ''' </summary>
    Private Sub AñadirAlumnos(Optional Todos As Boolean = False)
        If Not apCL.Guardar(Nothing, Nothing, True, False) Then
            Dim PreparacionEx As preparacionesexamenes = apCL.DataContext
            Dim ListaAlumnosEx As List(Of Integer) = PreparacionEx.alumnospreparacionesexamenes.Select(Function(ac) ac.idAlumno).ToList
            Dim dx As dxwAgregarAlumnos

            If Todos Then
                dx = New dxwAgregarAlumnos(apCL.dcn, ListaAlumnosEx, 0, 0, PreparacionEx.idCentroEstudios, PreparacionEx.CursoEscolar, PreparacionEx.LetraCursoEscolar,
                                          PreparacionEx.FechaExamen, False, False)
            Else
                dx = New dxwAgregarAlumnos(apCL.dcn, ListaAlumnosEx, 0, PreparacionEx.idCentroAcademico, PreparacionEx.idCentroEstudios, PreparacionEx.CursoEscolar, PreparacionEx.LetraCursoEscolar,
                                          PreparacionEx.FechaExamen, False, False)
            End If
            dx.Title = "Agregar alumnos a la preparación de examen"
            If dx.ShowDialog Then
                If dx.NuevosAlumnos IsNot Nothing Then
                    Dim NuevosAlumnos As List(Of AlumnosUltimaClase) = dx.NuevosAlumnos.Where(Function(n) n.Seleccionado).ToList

                    For Each asg In NuevosAlumnos
                        Dim ap As New alumnospreparacionesexamenes
                        ' First throws if the student id is not found in bd.
                        Dim Al As alumnos = bd.alumnos.First(Function(x) x.idAlumno = asg.idAlumno)

                        ap.idAlumno = asg.idAlumno
                        ap.idMatricula = asg.idMatricula
                        ap.alumnos = Al
                        ap.HaFaltado = False

                        ' The phones are copied from the student record at the moment of adding,
                        ' so later edits to the student do not reach this entry.
                        ap.Tlf1 = Al.Tlf1
                        ap.Tlf2 = Al.Tlf2
                        PreparacionEx.alumnospreparacionesexamenes.Add(ap)
                    Next
                    ObtieneTodosRegistrosAgenda()
                End If
            End If
        End If
    End Sub

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            ' With no focused row, doc is Nothing and the resulting exception is shown in the
            ' message box.
            Dim doc As documentospreparacionesexamenes = gcDetalle.GetFocusedRow
            IniciaFichero(doc.Fichero, doc.NombreFichero)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim doc As documentospreparacionesexamenes = gcDetalle.GetFocusedRow
            Dim dlg As New Microsoft.Win32.OpenFileDialog
            If dlg.ShowDialog Then
                ' The whole file is read into memory. NombreFichero keeps only the file name,
                ' without its folder.
                Dim bt As Byte() = IO.File.ReadAllBytes(dlg.FileName)
                doc.NombreFichero = IO.Path.GetFileName(dlg.FileName)
                doc.Fichero = bt
                ' The edit is committed and the row refreshed so the grid shows the new name and
                ' content at once.
                gcDetalle.View.CommitEditing()
                gcDetalle.RefreshRow(gcDetalle.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim ConsultaPlantillas As ObjectQuery(Of plantillas) = bd.plantillas
        ' OverwriteChanges makes the query reload the template from the database instead of
        ' reusing a cached entity. First throws if the id is missing.
        ConsultaPlantillas.MergeOption = MergeOption.OverwriteChanges
        Dim Pl As plantillas = ConsultaPlantillas.Where(Function(x) x.idPlantilla = idPlantilla).First
        Dim cd As String = Pl.enumeraciones.Codigo
        Dim DataContext As preparacionesexamenes = apCL.DataContext

        ' Only this template code prints, with the current preparation as a one-item list. Any
        ' other code does nothing.
        Select Case cd
            Case "GRUPLA.AV-PREPARACIONEXAMEN"
                Dim ls As New List(Of preparacionesexamenes)
                ls.Add(DataContext)

                Informes.ImprimeInforme(Pl, ls)
        End Select
    End Sub

    ''' <summary>
    ''' Order matters: a fresh list is filled first with the teacher's agenda, then with the
    ''' students' agenda, then with the current preparation's event, and only then set as the
    ''' scheduler's source.
    ''' </summary>
    Private Sub ObtieneTodosRegistrosAgenda()
        Dim PreparacionEx As preparacionesexamenes = apCL.DataContext

        RegistrosAgenda = New BindingList(Of CustomEvent)

        Call AgendaAcademia.ObtieneAgendaProfesor(bd, PreparacionEx.idProfesor, RegistrosAgenda, schctrl, PreparacionEx.idPreparacionExamen, Nothing)

        Dim LAlum As List(Of Integer) = PreparacionEx.alumnospreparacionesexamenes.Select(Function(x) x.idAlumno).ToList
        Call AgendaAcademia.ObtieneAgendaAlumnos(bd, LAlum, PreparacionEx.idProfesor, RegistrosAgenda, schctrl, PreparacionEx.idPreparacionExamen, Nothing)
        ' ModificaRegistroActual may already set the data source, but the assignment below runs in
        ' every case.
        Call ModificaRegistroActual()

        schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
    End Sub

    ''' <summary>
    ''' The event with id 0 stands for this preparation. Any existing one is removed first, and a
    ''' new one is added only when the date and both times are set and the start is before the end.
    ''' For example, 10:30 to 11:45 gives an event on Fecha from 10:30 to 11:45 with seconds
    ''' dropped. With 11:00 to 10:00 the old event is removed and no new one is added.
    ''' </summary>
    Private Sub ModificaRegistroActual()
        Try
            Dim PrepExam As preparacionesexamenes = apCL.DataContext

            Dim Modificado As Boolean = False

            If RegistrosAgenda IsNot Nothing AndAlso RegistrosAgenda.Any(Function(x) x.id = 0) Then
                RegistrosAgenda.Remove(RegistrosAgenda.First(Function(x) x.id = 0))
                Modificado = True
            End If

            If PrepExam.Fecha.HasValue AndAlso PrepExam.HoraInicio.HasValue AndAlso PrepExam.HoraFin.HasValue AndAlso PrepExam.HoraInicio < PrepExam.HoraFin Then
                Dim txtObv As String = preparacionesexamenes.ObtieneListaAlumnos(PrepExam, Nothing)

                ' A missing centre or teacher becomes an empty string. A set id that does not
                ' exist makes First throw.
                Dim CentroAcademico As String = If(PrepExam.idCentroAcademico Is Nothing, "", bd.centrosacademicos.First(Function(x) x.idCentroAcademico = PrepExam.idCentroAcademico).Descripcion)
                Dim Profesor As String = If(PrepExam.idProfesor Is Nothing, "", bd.profesores.First(Function(x) x.idProfesor = PrepExam.idProfesor).NombreCompleto)
                RegistrosAgenda.Add(AgendaAcademia.CreaEvento("Preparación Exámen", txtObv, CentroAcademico, Profesor, 2, CustomEvent.TipoAgenda.PreparacionExamen,
                                               New Date(PrepExam.Fecha.Value.Year, PrepExam.Fecha.Value.Month, PrepExam.Fecha.Value.Day,
                                                        PrepExam.HoraInicio.Value.Hours, PrepExam.HoraInicio.Value.Minutes, 0),
                                               New Date(PrepExam.Fecha.Value.Year, PrepExam.Fecha.Value.Month, PrepExam.Fecha.Value.Day,
                                                        PrepExam.HoraFin.Value.Hours, PrepExam.HoraFin.Value.Minutes, 0), 0, True))
                Modificado = True
            End If

            ' The source is reassigned only when an event was removed or added, so the scheduler
            ' refreshes.
            If Modificado Then
                schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Dragging is allowed only for appointments whose Modificable custom field is true. Resizing
    ''' below uses the same rule.
    ''' </summary>
    Private Sub schctrl_AllowAppointmentDrag(sender As Object, e As DevExpress.XtraScheduler.AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentDrag
        e.Allow = e.Appointment.CustomFields.Item("Modificable")
    End Sub

    Private Sub schctrl_EditAppointmentFormShowing(sender As Object, e As EditAppointmentFormEventArgs)
        ' A Nothing Id means the user is creating a new appointment. Its times go into the
        ' preparation, and the form then edits the rebuilt id-0 event instead.
        If e.Appointment.Id Is Nothing Then
            Dim Prep As preparacionesexamenes = apCL.DataContext
            Prep.Fecha = e.Appointment.Start.Date
            Prep.HoraInicio = New TimeSpan(e.Appointment.Start.Hour, e.Appointment.Start.Minute, 0)
            Prep.HoraFin = New TimeSpan(e.Appointment.End.Hour, e.Appointment.End.Minute, 0)

            ' If the end is not after the start, the end becomes the start plus 15 minutes. The
            ' TimeSpan constructor carries extra minutes over into hours, so a 10:50 start gives
            ' TimeSpan(10, 65, 0), which is 11:05.
            If Prep.HoraFin <= Prep.HoraInicio Then
                Prep.HoraFin = New TimeSpan(e.Appointment.Start.Hour, e.Appointment.Start.Minute + 15, 0)
            End If

            ModificaRegistroActual()

            Dim Cita As DevExpress.XtraScheduler.Appointment = schctrl.Storage.AppointmentStorage.GetAppointmentById(0)
            ' RegistroCambiado is passed as the callback so changes made in the form reach the
            ' preparation.
            e.Form = New ucRegistroAgenda(schctrl, Cita, AddressOf RegistroCambiado)
        Else
            e.Form = New ucRegistroAgenda(schctrl, e.Appointment, AddressOf RegistroCambiado)
        End If
    End Sub

    ''' <summary>
    ''' Fecha takes the date part of the start. If the end falls on another day, only its time of
    ''' day is kept, and seconds are dropped.
    ''' </summary>
    Private Sub RegistroCambiado(Ap As DevExpress.XtraScheduler.Appointment)
        Dim Prep As preparacionesexamenes = apCL.DataContext
        Prep.Fecha = Ap.Start.Date
        Prep.HoraInicio = New TimeSpan(Ap.Start.Hour, Ap.Start.Minute, 0)
        Prep.HoraFin = New TimeSpan(Ap.End.Hour, Ap.End.Minute, 0)
    End Sub

    ''' <summary>
    ''' Only the change into Modificando reloads the agenda. Other state changes are ignored.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Modificando
                Call ObtieneTodosRegistrosAgenda()
        End Select
    End Sub

    ''' <summary>
    ''' Same write-back as RegistroCambiado, taken from the resized appointment.
    ''' </summary>
    Private Sub schctrl_AppointmentResized(sender As Object, e As DevExpress.XtraScheduler.AppointmentResizeEventArgs) Handles schctrl.AppointmentResized
        Dim Prep As preparacionesexamenes = apCL.DataContext
        Dim apt As DevExpress.XtraScheduler.Appointment = e.EditedAppointment
        Prep.Fecha = apt.Start.Date
        Prep.HoraInicio = New TimeSpan(apt.Start.Hour, apt.Start.Minute, 0)
        Prep.HoraFin = New TimeSpan(apt.End.Hour, apt.End.Minute, 0)
    End Sub

    ''' <summary>
    ''' Same write-back after a drag, so the preparation follows the appointment's new position.
    ''' </summary>
    Private Sub schctrl_AppointmentDrop(sender As Object, e As DevExpress.XtraScheduler.AppointmentDragEventArgs) Handles schctrl.AppointmentDrop
        Dim Prep As preparacionesexamenes = apCL.DataContext
        Dim apt As DevExpress.XtraScheduler.Appointment = e.EditedAppointment
        Prep.Fecha = apt.Start.Date
        Prep.HoraInicio = New TimeSpan(apt.Start.Hour, apt.Start.Minute, 0)
        Prep.HoraFin = New TimeSpan(apt.End.Hour, apt.End.Minute, 0)
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Registers the agenda entry types with the label used for the current preparation, and
        ' widens the actions editor to 530.
        AgendaAcademia.EstableceTiposRegistroAgenda(schctrl, "Preparación Examen Actual")
        apCL.ContenedorCL.beAcciones.EditWidth = 530
    End Sub

    Private Sub schctrl_AppointmentResizing(sender As Object, e As DevExpress.XtraScheduler.AppointmentResizeEventArgs) Handles schctrl.AppointmentResizing
        e.Allow = e.EditedAppointment.CustomFields.Item("Modificable")
        e.Handled = True
    End Sub

    Private Sub schctrl_PopupMenuShowing(sender As Object, e As SchedulerMenuEventArgs) Handles schctrl.PopupMenuShowing
        ' The label submenu is disabled in the appointment context menu. First throws if the menu
        ' has no such item.
        If e.Menu.Name.ToLower = "appointmentmenu" Then
            Dim it = e.Menu.ItemLinks.OfType(Of BarSubItemLink).First(Function(x) x.BarItemName = "LabelSubMenu")
            it.IsEnabled = False
        End If
    End Sub

    Private Sub schctrl_AllowAppointmentCreate(sender As Object, e As DevExpress.XtraScheduler.AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentCreate
        ' A new appointment can be created only while no id-0 event exists, so at most one
        ' current-preparation event is present.
        e.Allow = Not RegistrosAgenda.Any(Function(x) x.id = 0)
    End Sub

    Private Sub btEnviarCorreosProfesor_Click(sender As Object, e As RoutedEventArgs)
        If Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim DataContext As preparacionesexamenes = apCL.DataContext

            ' The check requires a teacher with at least one non-empty email. Only the non-empty
            ' addresses are collected, one or two of them.
            If DataContext.idProfesor Is Nothing OrElse (DataContext.profesores.email1.NothingAVacio = "" AndAlso DataContext.profesores.email2.NothingAVacio = "") Then
                DXMessageBox.Show("El profesor no tiene ningún correo", "Atención")
                Exit Sub
            End If

            Dim ListaCorreos As New List(Of String)

            If DataContext.profesores.email1.NothingAVacio <> "" Then ListaCorreos.Add(DataContext.profesores.email1)
            If DataContext.profesores.email2.NothingAVacio <> "" Then ListaCorreos.Add(DataContext.profesores.email2)

            ' The message is tagged with the current user, the "PREPARACION_EXAMEN" type and the
            ' preparation id, and the control is then refreshed.
            EnviaCorreos3(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, Nothing, Nothing, ListaCorreos,
                          apCL.dsc.idUsuario,
                          "PREPARACION_EXAMEN", DataContext.idPreparacionExamen, True)
            apCL.RefrescaUC(True, False)
        End If
    End Sub

    Private Sub btEnviarMensajeProfesor_Click(sender As Object, e As RoutedEventArgs)
        If Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim DataContext As preparacionesexamenes = apCL.DataContext

            ' Works like the email button but collects the teacher's phones and sends only the
            ' text of tbAsunto.
            If DataContext.idProfesor Is Nothing OrElse (DataContext.profesores.Tlf1.NothingAVacio = "" AndAlso DataContext.profesores.Tlf2.NothingAVacio = "") Then
                DXMessageBox.Show("El profesor no tiene asignado ningún teléfono")
            Else
                Dim ListaTelefonos As New List(Of String)
                If DataContext.profesores.Tlf1.NothingAVacio <> "" Then ListaTelefonos.Add(DataContext.profesores.Tlf1)
                If DataContext.profesores.Tlf2.NothingAVacio <> "" Then ListaTelefonos.Add(DataContext.profesores.Tlf2)
                EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, ListaTelefonos, "PREPARACION_EXAMEN", DataContext.idPreparacionExamen)
                apCL.RefrescaUC(True, False)
            End If
        End If
    End Sub

    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim fn As String = Celda.Column.FieldName.ToLower

        Select Case fn
            ' Only the idpreparacion column acts. It opens another ucPreparacionExamen for the
            ' history row's preparation in the main window's document group, reusing this
            ' control's connection and configuration.
            Case "idpreparacion"
                Dim idPrep As Integer = gcHistoricoCE.CurrentItem.idPreparacionExamen
                Dim uc As New ucPreparacionExamen
                Dim dx As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, dx.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idPrep, True)
        End Select
    End Sub
#End Region

End Class
