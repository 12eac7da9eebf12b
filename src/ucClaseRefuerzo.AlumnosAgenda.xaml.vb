' Edits a reinforcement class (the clasesrefuerzo held in apCL.DataContext) and keeps a scheduler
' view in step with it. Students are chosen through a dialog and merged into the class's
' alumnosrefuerzos, then RegistrosAgenda is rebuilt from the teacher's and students' agendas plus
' one entry for the class itself, the one with id 0. Scheduler drag, resize and form callbacks
' copy the appointment's date and times back into the class. ModificaRegistroActual must run after
' the list is rebuilt, because it only replaces the id-0 entry and sets the scheduler data source.
' All handlers share apCL, bd, RegistrosAgenda and schctrl.
Imports System.ComponentModel
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.XtraScheduler
Imports System.Data.Objects
Imports bdGarlaVan
Imports DevExpress.Xpf.Bars
Imports tsWPF

Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


#Region "Alumnos"
    ''' <summary>
    ''' Nothing is changed when Guardar returns True. Otherwise it opens the dialog with the current
    ''' students, then updates the rows the dialog returns, adds any it lacks, deletes those left
    ''' out, and rebuilds the agenda.
    ''' </summary>
    Private Sub AñadirAlumnos(Optional Todos As Boolean = False)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        Dim idAlumnosActuales = (From X In ClaseActual.alumnosrefuerzos
                                 Select X.idAlumno).ToList
        ' This is a snapshot taken before the dialog, so the deletion loop walks a fixed list
        ' while rows are added to or deleted from the live collection.
        Dim AlumnosActuales = (From X In ClaseActual.alumnosrefuerzos
                               Select X).ToList

        Dim Dlg As New dxwAgregarAlumnosRefuerzo(bd, AlumnosActuales, ClaseActual.idCentroAcademico, ClaseActual.Fecha, ClaseActual.HoraInicio, ClaseActual.HoraFin, Todos)
        If Dlg.ShowDialog Then
            For Each Lar In Dlg.Lars
                Dim Ar As alumnosrefuerzos

                ' An existing row keeps its links and HaFaltado value; only its times,
                ' FueraDeHorario and matricula are refreshed.
                If ClaseActual.alumnosrefuerzos.Any(Function(X) X.idAlumno = Lar.idAlumno) Then
                    Ar = ClaseActual.alumnosrefuerzos.First(Function(X) X.idAlumno = Lar.idAlumno)
                Else
                    Ar = New alumnosrefuerzos
                    ClaseActual.alumnosrefuerzos.Add(Ar)
                    Ar.idAlumno = Lar.idAlumno
                    If Lar.Alumno.MatriculaActual IsNot Nothing Then Ar.idMatricula = Lar.Alumno.MatriculaActual.idmatricula
                    ' First throws if the student or class id is not found in bd.
                    Ar.alumnos = bd.alumnos.First(Function(X) X.idAlumno = Lar.idAlumno)
                    Ar.clases = bd.clases.First(Function(X) X.idClase = Lar.Clase.idClase)
                    Ar.HaFaltado = False
                End If
                Ar.HoraInicio = Lar.HoraInicio
                Ar.HoraFin = Lar.HoraFin
                Ar.FueraDeHorario = Lar.FueraDeHorario
                If Lar.Alumno.MatriculaActual IsNot Nothing Then
                    Ar.idMatricula = Lar.Alumno.MatriculaActual.idmatricula
                End If
            Next
            ' For example, with current students 5 and 7 and a dialog returning 7 and 9, student 7
            ' is updated, 9 is added and 5 is deleted.
            For Each idaActual In AlumnosActuales
                ' Local copy for use inside the lambda.
                Dim IdAlumnoRef = idaActual

                If Not Dlg.Lars.Any(Function(X) X.idAlumno = IdAlumnoRef.idAlumno) Then

                    bd.alumnosrefuerzos.DeleteObject(idaActual)
                End If
            Next
            ObtieneTodosRegistrosAgenda()
        End If
    End Sub

#End Region

#Region "Gestión Horario Clase de Refuerzo"
    Private Sub ExpandeFilasAlumnos()
        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        ' Expands one master row per student index; an empty collection expands nothing.
        For i = 0 To ClaseActual.alumnosrefuerzos.Count - 1
            gcAlumnos.ExpandMasterRow(i, Nothing)
        Next
    End Sub

    Private Sub tvAlumnos_RowUpdated(sender As Object, e As RowEventArgs) Handles tvAlumnos.RowUpdated
        Dim AR As alumnosrefuerzos = e.Row
        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        ' For example, a class from 10:00 to 11:00 and a student from 10:30 to 11:15 gives True,
        ' because 11:15 is later than 11:00.
        AR.FueraDeHorario = ClaseActual.HoraFin < AR.HoraFin OrElse ClaseActual.HoraInicio > AR.HoraInicio
    End Sub

    Private Sub ObtieneTodosRegistrosAgenda()
        Try
            Dim ClaseActual As clasesrefuerzo = apCL.DataContext


            ' The list is replaced rather than cleared, so entries from a previous class are not
            ' carried over.
            RegistrosAgenda = New BindingList(Of CustomEvent)
            ' The teacher's agenda is loaded only when a teacher is set; the students' agendas are
            ' always loaded, even for an empty list.
            If ClaseActual.idProfesor IsNot Nothing Then
                AgendaAcademia.ObtieneAgendaProfesor(bd, ClaseActual.idProfesor, RegistrosAgenda, schctrl, Nothing, ClaseActual.idClaseRefuerzo)
            End If

            Dim idAlumnosActuales = (From X In ClaseActual.alumnosrefuerzos
                                     Select x.idAlumno).ToList

            AgendaAcademia.ObtieneAgendaAlumnos(bd, idAlumnosActuales, ClaseActual.idProfesor, RegistrosAgenda, schctrl, Nothing, ClaseActual.idClaseRefuerzo)

            'En la agenda del alumno también va la propia clase
            ModificaRegistroActual()

            schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
        Catch ex As Exception
            ' Rethrows unchanged, so callers see the original exception.
            Throw
        End Try
    End Sub
    Private Sub ModificaRegistroActual()
        'Cada vez que se modifica el Alumno, comprobamos si tiene clase y si tiene lo actualizamos en agenda
        Try
            Dim swAgendaModificada As Boolean
            Dim ClaseActual As clasesrefuerzo = apCL.DataContext

            ' Only the first id-0 entry is removed; it is found by id because its times may have
            ' changed during editing.
            If RegistrosAgenda IsNot Nothing AndAlso RegistrosAgenda.Any(Function(x) x.id = 0) Then
                'Lo busco por identificador, pues el valor ha podido cambiar durante la edición
                RegistrosAgenda.Remove(RegistrosAgenda.First(Function(x) x.id = 0))
                swAgendaModificada = True
            End If

            ' When the date or times are missing, or the start is not before the end, the old
            ' entry stays removed and none is added, so the class drops out of the scheduler until
            ' its times are valid.
            If ClaseActual.Fecha IsNot Nothing AndAlso ClaseActual.HoraInicio IsNot Nothing AndAlso ClaseActual.HoraFin IsNot Nothing AndAlso ClaseActual.HoraInicio < ClaseActual.HoraFin Then
                Dim sProfesor As String = clasesrefuerzo.ObtieneListaAlumnos(ClaseActual, Nothing)
                ' First throws if the centre or teacher id has no match in bd.
                Dim CentroAcademico = If(ClaseActual.idCentroAcademico Is Nothing, "", bd.centrosacademicos.First(Function(x) x.idCentroAcademico = ClaseActual.idCentroAcademico).Descripcion)
                Dim Profesor = If(ClaseActual.idProfesor Is Nothing, "", bd.profesores.First(Function(x) x.idProfesor = ClaseActual.idProfesor).NombreCompleto)

                ' Start and end combine the class date with the hour and minute of each TimeSpan,
                ' with seconds set to zero; for example, 17:30 to 18:15 on Fecha.
                RegistrosAgenda.Add(AgendaAcademia.CreaEvento("Clase de Refuerzo", sProfesor, CentroAcademico, Profesor, 2, CustomEvent.TipoAgenda.ClaseRefuerzo, New Date(ClaseActual.Fecha.Value.Year, ClaseActual.Fecha.Value.Month, ClaseActual.Fecha.Value.Day, ClaseActual.HoraInicio.Value.Hours, ClaseActual.HoraInicio.Value.Minutes, 0), New Date(ClaseActual.Fecha.Value.Year, ClaseActual.Fecha.Value.Month, ClaseActual.Fecha.Value.Day, ClaseActual.HoraFin.Value.Hours, ClaseActual.HoraFin.Value.Minutes, 0), 0, True))
                swAgendaModificada = True
            End If

            ' The data source is reassigned only when an entry was removed or added.
            If swAgendaModificada Then
                schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub schctrl_AllowAppointmentDrag(sender As Object, e As AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentDrag
        ' Dragging is allowed per appointment from its "Modificable" custom field.
        e.Allow = CBool(e.Appointment.CustomFields("Modificable"))
    End Sub

    Private Sub schctrl_EditAppointmentFormShowing(sender As Object, e As EditAppointmentFormEventArgs)
        ' An appointment with no Id is a new one drawn on the scheduler; its times go into the
        ' class instead of becoming a separate appointment.
        If e.Appointment.Id Is Nothing Then
            Dim ClaseActual As clasesrefuerzo = apCL.DataContext
            ClaseActual.Fecha = e.Appointment.Start.Date
            ClaseActual.HoraInicio = New TimeSpan(e.Appointment.Start.Hour, e.Appointment.Start.Minute, 0)
            ClaseActual.HoraFin = New TimeSpan(e.Appointment.End.Hour, e.Appointment.End.Minute, 0)
            If ClaseActual.HoraFin <= ClaseActual.HoraInicio Then
                ' This gives a 15-minute class; TimeSpan normalises minutes, so a 10:50 start
                ' gives TimeSpan(10, 65, 0), which is 11:05.
                ClaseActual.HoraFin = New TimeSpan(e.Appointment.Start.Hour, e.Appointment.Start.Minute + 15, 0)
            End If

            ModificaRegistroActual()
            ' The form edits the rebuilt class entry fetched by id 0, not the new appointment.
            Dim Registro As Appointment = schctrl.Storage.AppointmentStorage.GetAppointmentById(0)
            e.Form = New ucRegistroAgenda(schctrl, Registro, AddressOf RegistroCambiado)
            Exit Sub
        End If
        e.Form = New ucRegistroAgenda(schctrl, e.Appointment, AddressOf RegistroCambiado)
    End Sub

    ''' <summary>
    ''' Callback from the form: writes the edited date and the hour and minute of the start and end
    ''' back into the class, dropping seconds.
    ''' </summary>
    Private Sub RegistroCambiado(ByVal Ap As Appointment)

        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        ClaseActual.Fecha = Ap.Start.Date
        ClaseActual.HoraInicio = New TimeSpan(Ap.Start.Hour, Ap.Start.Minute, 0)
        ClaseActual.HoraFin = New TimeSpan(Ap.End.Hour, Ap.End.Minute, 0)
    End Sub
#End Region


    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Mostrando
                ' Each switch to Mostrando rebuilds the whole agenda for the class now shown.
                ObtieneTodosRegistrosAgenda()
        End Select
    End Sub

    Private Sub schctrl_AppointmentResized(sender As Object, e As AppointmentResizeEventArgs) Handles schctrl.AppointmentResized
        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        Dim Ap As Appointment = e.EditedAppointment
        ' A resize copies the new date and times into the class, as a drop does below.
        ClaseActual.Fecha = Ap.Start.Date
        ClaseActual.HoraInicio = New TimeSpan(Ap.Start.Hour, Ap.Start.Minute, 0)
        ClaseActual.HoraFin = New TimeSpan(Ap.End.Hour, Ap.End.Minute, 0)
    End Sub

    Private Sub schctrl_AppointmentDrop(sender As Object, e As AppointmentDragEventArgs) Handles schctrl.AppointmentDrop
        Dim ClaseActual As clasesrefuerzo = apCL.DataContext
        Dim Ap As Appointment = e.EditedAppointment
        ClaseActual.Fecha = Ap.Start.Date
        ClaseActual.HoraInicio = New TimeSpan(Ap.Start.Hour, Ap.Start.Minute, 0)
        ClaseActual.HoraFin = New TimeSpan(Ap.End.Hour, Ap.End.Minute, 0)

    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        AgendaAcademia.EstableceTiposRegistroAgenda(schctrl, "Preparación Examen Actual")
        ' On load, this sets the scheduler's agenda types and widens the actions editor.
        apCL.ContenedorCL.beAcciones.EditWidth = 530
    End Sub

    Private Sub schctrl_AppointmentResizing(sender As Object, e As AppointmentResizeEventArgs) Handles schctrl.AppointmentResizing
        e.Allow = CBool(e.EditedAppointment.CustomFields("Modificable"))
        ' Marked handled so the permission set from "Modificable" is the one applied.
        e.Handled = True
    End Sub

    Private Sub schctrl_PopupMenuShowing(sender As Object, e As SchedulerMenuEventArgs) Handles schctrl.PopupMenuShowing
        If e.Menu.Name.ToLower = "appointmentmenu" Then
            ' On the appointment menu, the label submenu is disabled; First throws if the menu has
            ' no link named "LabelSubMenu".
            CType(e.Menu.ItemLinks.OfType(Of BarSubItemLink).First(Function(x) x.BarItemName = "LabelSubMenu"), System.Windows.ContentElement).IsEnabled = False
        End If
    End Sub

    Private Sub schctrl_AllowAppointmentCreate(sender As Object, e As AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentCreate
        ' Creation is blocked while the class already has its id-0 entry, so at most one class
        ' appointment can exist.
        e.Allow = Not RegistrosAgenda.Any(Function(x) x.id = 0)
    End Sub
End Class
