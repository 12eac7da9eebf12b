' Builds calendar entries for an academy scheduler from the bdGarlaVan database context and
' appends them to a shared BindingList of CustomEvent: recurring weekday class slots, exam
' preparation sessions and reinforcement classes. Each entry is made by CreaEvento and tagged with
' a CustomEvent.TipoAgenda value and the key of its source record; that pair is how later code
' recognises entries. The teacher-side pass only appends and looks back one month. The
' student-side pass first removes its own three entry types, then rebuilds them. Student classes
' are skipped when a teacher class entry with the same id is already in the list, so the teacher
' pass should run first on the same list. The label setup is independent of both passes and resets
' the scheduler's colour legend.
Imports DevExpress.Xpf.Scheduler
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Windows.Media
Imports DevExpress.XtraScheduler
Imports bdGarlaVan
Public Class AgendaAcademia
    ''' <summary>
    ''' Signature for a callback that receives one scheduler Appointment.
    ''' </summary>
    Public Delegate Sub DelegadoDespuesEditar(ByVal Ap As Appointment)

    ''' <summary>
    ''' Rebuilds the label set from scratch. Statuses and labels are both cleared first, so repeated
    ''' calls do not pile up labels. Six fixed labels with ids 1 to 6 are always added, and an
    ''' optional seventh with id 7 is added at the end. No statuses are added back here, so the
    ''' status collection stays empty after the call.
    ''' </summary>
    Friend Shared Sub EstableceTiposRegistroAgenda(ByVal schctrl As SchedulerControl, ByVal DescripcionRegistroActual As String)
        schctrl.Storage.AppointmentStorage.Statuses.Clear()
        schctrl.Storage.AppointmentStorage.Labels.Clear()
        With schctrl.Storage.AppointmentStorage.Labels
            Dim asistido As IAppointmentLabel = .CreateNewLabel(1, "Clase Ordinaria Profesor", "Clase Ordinaria Profesor", Colors.LightBlue)
            Dim No_Asistido As IAppointmentLabel = .CreateNewLabel(2, "Clase Ordinaria Alumnos", "Clase Ordinaria Alumnos", Colors.LightGreen)
            Dim Sustituido As IAppointmentLabel = .CreateNewLabel(3, "Preparación Examen Profesor", "Preparación Examen Profesor", Colors.LightCyan)
            Dim PreparacionExamenAlumnos As IAppointmentLabel = .CreateNewLabel(4, "Preparación Examen Alumnos", "Preparación Examen Alumnos", Colors.LightSeaGreen)
            Dim ClaseApoyoProfesor As IAppointmentLabel = .CreateNewLabel(5, "Clase Apoyo Profesor", "Clase Apoyo Profesor", Colors.CadetBlue)
            Dim ClaseApoyoAlumnos As IAppointmentLabel = .CreateNewLabel(6, "Clase Apoyo Alumnos", "Clase Apoyo Alumnos", Colors.MediumSeaGreen)
            ' Label 7 is always created but only added to the collection by the check at the end
            ' of this block.
            Dim ClaseNormal As IAppointmentLabel = .CreateNewLabel(7, DescripcionRegistroActual, DescripcionRegistroActual, Colors.Tomato)
            .Add(asistido)
            .Add(No_Asistido)
            .Add(Sustituido)
            .Add(PreparacionExamenAlumnos)
            .Add(ClaseApoyoProfesor)
            .Add(ClaseApoyoAlumnos)
            ' VB string comparison treats Nothing the same as an empty string, so both skip label
            ' 7. Any other text, such as a record's description, becomes both text arguments of
            ' the tomato-coloured label.
            If DescripcionRegistroActual <> "" Then .Add(ClaseNormal)
        End With
    End Sub

    ''' <summary>
    ''' Appends teacher-side entries to RegistrosAgenda and never clears it, so calling it twice on
    ''' the same list duplicates every entry. An idProfesor of Nothing selects records of all
    ''' teachers. A non-null exclusion id leaves that single preparation or reinforcement record out
    ''' of the results.
    ''' </summary>
    Friend Shared Sub ObtieneAgendaProfesor(ByVal bd As calnoriaEntities, ByVal idProfesor As Integer?, ByVal RegistrosAgenda As BindingList(Of CustomEvent), ByVal schctrl As SchedulerControl, ByVal idPreparacionExamenAExcluir As Integer?, ByVal idClaseRefuerzoAExcluir As Integer?)
        Dim FechaMinima As New Date()
        Dim FechaMaxima As New Date()
        Try
            'Actualizamos localmente 'l agenda del profesor para el centro
            Dim FechaActual As Date = Now.Date
            ' Lower bound for all three queries. AddMonths clamps the day, so running on the 31st
            ' of a month that follows a 30-day month gives the 30th of that previous month.
            Dim FechaInicioAgenda As Date = FechaActual.AddMonths(-1)
            Dim DescAlum As String = ""
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Recuperamos el horario de las clases
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ListaClases As List(Of clases) = (From x In bd.clases Where ((idProfesor.HasValue = False) Or (x.idProfesor = idProfesor)) And x.FechaBaja Is Nothing And x.cursos.FechaFin > FechaInicioAgenda).ToList
            ' Each class is walked separately, so two classes sharing a course are expanded twice,
            ' once per class.
            For Each r As clases In ListaClases
                'Ponemos la fecha a la de inicio del curso o a la de hoy menos un mes,la que sea mayor
                FechaActual = If(r.cursos.FechaInicio > FechaInicioAgenda, r.cursos.FechaInicio, FechaInicioAgenda)
                ' The student list is computed once per class and reused as the description of
                ' every slot generated for it.
                DescAlum = clases.ObtieneListaAlumnosActuales(r)
                ' Do...Loop Until runs the body before testing, so at least one day is always
                ' examined. The walk then goes day by day up to and including the course's end
                ' date. Saturday and Sunday match no case and produce nothing. Example: a class
                ' with Monday and Wednesday hours over a ten-week span yields about twenty
                ' entries.
                Do
                    Select Case FechaActual.DayOfWeek
                        Case DayOfWeek.Monday
                            If r.HoraInicioLunes IsNot Nothing Then
                                ' Only Hours and Minutes of the stored TimeSpan are used and
                                ' seconds are forced to 0, so 17:45:30 becomes 17:45:00 on that
                                ' day. The end is read with .Value, so a Monday end time must
                                ' exist whenever a Monday start does.
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioLunes.Value.Hours, r.HoraInicioLunes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinLunes.Value.Hours, r.HoraFinLunes.Value.Minutes, 0)
                                ' Status 1 and type CLASE_ORDINARIA_PROFESOR. Every occurrence
                                ' carries the same idClase, and that id/type pair is what the
                                ' student pass searches for to avoid duplicating a class.
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Profesor " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        ' Tuesday through Friday repeat the Monday pattern, each reading its own
                        ' start and end hour columns.
                        Case DayOfWeek.Tuesday
                            If r.HoraInicioMartes IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioMartes.Value.Hours, r.HoraInicioMartes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinMartes.Value.Hours, r.HoraFinMartes.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Profesor " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Wednesday
                            If r.HoraInicioMiercoles IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioMiercoles.Value.Hours, r.HoraInicioMiercoles.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinMiercoles.Value.Hours, r.HoraFinMiercoles.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Profesor " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Thursday
                            If r.HoraInicioJueves IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioJueves.Value.Hours, r.HoraInicioJueves.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinJueves.Value.Hours, r.HoraFinJueves.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Profesor " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Friday
                            If r.HoraInicioViernes IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioViernes.Value.Hours, r.HoraInicioViernes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinViernes.Value.Hours, r.HoraFinViernes.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Profesor " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR, FechaMinima, FechaMaxima, r.idClase))
                            End If
                    End Select
                    ' Advancing by whole days keeps FechaActual at midnight, so the end test
                    ' compares plain dates when FechaFin has no time part.
                    FechaActual = FechaActual.AddDays(1)
                Loop Until FechaActual > r.cursos.FechaFin
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Recuperamos las preparaciones de exámenes
            ' Fecha > hoy - 1 mes y profesor es el que le hemos pasado
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim Preparaciones As List(Of preparacionesexamenes)
            ' Both branches build the same query; the second adds only the exclusion of one
            ' preparation id. A preparation needs at least one enrolled student and a date
            ' strictly after the bound.
            If idPreparacionExamenAExcluir Is Nothing Then
                Preparaciones = (From x In bd.preparacionesexamenes Where ((idProfesor.HasValue = False) Or (x.idProfesor = idProfesor)) And (x.alumnospreparacionesexamenes.Any) And x.Fecha IsNot Nothing AndAlso (x.Fecha > FechaInicioAgenda)).ToList
            Else

                Preparaciones = (From x In bd.preparacionesexamenes Where ((idProfesor.HasValue = False) Or (x.idProfesor = idProfesor)) And (x.alumnospreparacionesexamenes.Any) And x.Fecha IsNot Nothing AndAlso (x.Fecha > FechaInicioAgenda) AndAlso x.idPreparacionExamen <> idPreparacionExamenAExcluir).ToList
            End If
            For Each r In Preparaciones
                ' Records missing either hour, or whose end is not after the start, are skipped
                ' silently. For example, 10:00 to 10:00 produces no entry.
                If r.HoraInicio IsNot Nothing AndAlso r.HoraFin IsNot Nothing AndAlso r.HoraFin > r.HoraInicio Then
                    ' Passes Nothing as the second argument, whereas the student pass passes its
                    ' own student list here.
                    DescAlum = preparacionesexamenes.ObtieneListaAlumnos(r, Nothing)
                    ' The date parts come from Fecha and the time parts from the hour fields. A
                    ' missing centre or teacher shows a placeholder text instead of following a
                    ' null navigation property. Status is 2.
                    RegistrosAgenda.Add(CreaEvento("Preparación Exámen Profesor " & r.TemasAReforzar, DescAlum, If(r.idCentroAcademico IsNot Nothing, r.centrosacademicos.Descripcion, "** SIN DEFINIR **"), If(r.idProfesor IsNot Nothing, r.profesores.NombreCompleto, "** SIN DEFINIR **"), 2, CustomEvent.TipoAgenda.PREPARACION_EXAMEN_PROFESOR, New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraInicio.Value.Hours, r.HoraInicio.Value.Minutes, 0), New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraFin.Value.Hours, r.HoraFin.Value.Minutes, 0), r.idPreparacionExamen))
                End If
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Recuperamos las clases de refuerzo
            ' Fecha > hoy - 1 mes y profesor es el que le hemos pasado
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ListaClasesRefuerzo As List(Of clasesrefuerzo)
            ' Same filter shape as preparations, but reinforcement classes are not required to
            ' have any enrolled student.
            If idClaseRefuerzoAExcluir Is Nothing Then
                ListaClasesRefuerzo = (From x In bd.clasesrefuerzo Where ((idProfesor.HasValue = False) Or (x.idProfesor = idProfesor)) And (x.Fecha IsNot Nothing AndAlso (x.Fecha > FechaInicioAgenda))).ToList
            Else
                ListaClasesRefuerzo = (From x In bd.clasesrefuerzo Where ((idProfesor.HasValue = False) Or (x.idProfesor = idProfesor)) And (x.Fecha IsNot Nothing AndAlso (x.Fecha > FechaInicioAgenda)) AndAlso x.idClaseRefuerzo <> idClaseRefuerzoAExcluir).ToList
            End If

            For Each r In ListaClasesRefuerzo
                ' Applies the same hour validity check as for preparations before any entry is
                ' built.
                If r.HoraInicio IsNot Nothing AndAlso r.HoraFin IsNot Nothing AndAlso r.HoraFin > r.HoraInicio Then
                    DescAlum = clasesrefuerzo.ObtieneListaAlumnos(r, Nothing)
                    ' With a group assigned, the subject is "Clase ", then Tipo, then the group
                    ' name. Without a group, the group name is replaced by " Profesor ". Both
                    ' variants use status 3 and type REFUERZO.
                    If r.idGrupo IsNot Nothing Then
                        RegistrosAgenda.Add(CreaEvento("Clase " & r.Tipo & r.gruporefuerzo.Nombre, DescAlum, If(r.idCentroAcademico IsNot Nothing, r.centrosacademicos.Descripcion, "* No Asignado *"), If(r.idProfesor IsNot Nothing, r.profesores.NombreCompleto, "* No Asignado *"), 3, CustomEvent.TipoAgenda.REFUERZO, New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraInicio.Value.Hours, r.HoraInicio.Value.Minutes, 0), New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraFin.Value.Hours, r.HoraFin.Value.Minutes, 0), r.idClaseRefuerzo))
                    Else
                        RegistrosAgenda.Add(CreaEvento("Clase " & r.Tipo & " Profesor ", DescAlum, If(r.idCentroAcademico IsNot Nothing, r.centrosacademicos.Descripcion, "* No Asignado *"), If(r.idProfesor Is Nothing, "* No Asignado *", r.profesores.NombreCompleto), 3, CustomEvent.TipoAgenda.REFUERZO, New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraInicio.Value.Hours, r.HoraInicio.Value.Minutes, 0), New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraFin.Value.Hours, r.HoraFin.Value.Minutes, 0), r.idClaseRefuerzo))
                    End If
                End If
            Next

        Catch ex As Exception
            ' Rethrows the original exception unchanged. Entries already appended before the
            ' failure remain in RegistrosAgenda.
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Replaces the student-side entries for the given student ids. Teacher-type entries already in
    ''' the list are kept, and the class step below reads them. A non-null idProfesor hides the
    ''' classes that teacher gives, and the exclusion ids work as in the teacher pass.
    ''' </summary>
    Friend Shared Sub ObtieneAgendaAlumnos(ByVal bd As calnoriaEntities, ByVal ListaAlumnos As List(Of Integer), ByVal idProfesor As Integer?, ByVal RegistrosAgenda As BindingList(Of CustomEvent), ByVal schctrl As SchedulerControl, ByVal idPreparacionExamenAExcluir As Integer?, ByVal idClaseRefuerzoAExcluir As Integer?)
        Try
            ' The ToList takes a snapshot before anything is removed, because removing items from
            ' a BindingList while a query is still enumerating it throws. Removing the old student
            ' entries first keeps repeated calls from stacking duplicates.
            Dim ClasesAlumno = (From x In RegistrosAgenda Where x.Tipo = CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS Or x.Tipo = CustomEvent.TipoAgenda.PREPARACION_EXAMEN_ALUMNOS Or x.Tipo = CustomEvent.TipoAgenda.REFUERZO_ALUMNOS).ToList 'Eliminamos las clases de alumnos que es lo que más ocupa
            ' Only the three student types are removed, so entries from ObtieneAgendaProfesor
            ' survive and stay visible to the duplicate check further down.
            For Each r In ClasesAlumno
                RegistrosAgenda.Remove(r)
            Next
            'Actualizamos de nuevo la agenda de la alumnonos
            Dim idClase As Integer?
            Dim FechaMinima As Date
            Dim FechaMaxima As Date
            Dim FechaActual As Date = Now.Date
            Dim DescAlum As String = ""
            Dim ListaClases As List(Of Integer)
            'Cogemos las clases de todos los alumnos:
            ListaClases = New List(Of Integer)
            For Each Alumno As Integer In ListaAlumnos
                ' First throws InvalidOperationException when no student has that id. That aborts
                ' the refresh after the old student entries are already gone.
                Dim ClaseActual As clases = bd.alumnos.First(Function(x) x.idAlumno = Alumno).ClaseActual
                ' A student without a current class maps to 0, which the final "> 0" test on the
                ' next statement drops.
                idClase = If(ClaseActual Is Nothing, 0, ClaseActual.idClase)
                If idProfesor IsNot Nothing AndAlso ClaseActual IsNot Nothing AndAlso idProfesor = ClaseActual.idProfesor Then Continue For 'No le mostramos las clases al profesor
                ' A class is collected once, and only if no CLASE_ORDINARIA_PROFESOR entry with
                ' the same id is present. Example: students A and B are in class 12 and C is in
                ' class 15, with teacher entries for 15 already listed; the result is [12].
                If idClase IsNot Nothing AndAlso ListaClases.Contains(idClase) = False AndAlso (RegistrosAgenda.Any(Function(x) x.id = idClase AndAlso x.Tipo = CustomEvent.TipoAgenda.CLASE_ORDINARIA_PROFESOR) = False) AndAlso idClase > 0 Then ListaClases.Add(idClase)
            Next
            'Hacemos las clases
            For Each idClase In ListaClases
                ' The loop reuses the idClase variable declared above. Each id is reloaded from
                ' bd, and First throws if the class no longer exists.
                Dim r = (From x In bd.clases Where x.idClase = idClase).First
                FechaActual = Now.Date
                ' The course start replaces today's date, so student classes cover the whole
                ' course, including weeks earlier than the teacher pass's one-month bound.
                FechaActual = r.cursos.FechaInicio
                'Profesor Descripcion
                DescAlum = clases.ObtieneListaAlumnosActuales(r)
                ' Same weekday walk as in the teacher pass: at least one iteration, the end date
                ' included, and weekends skipped.
                Do
                    Select Case FechaActual.DayOfWeek
                        Case DayOfWeek.Monday
                            If r.HoraInicioLunes IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioLunes.Value.Hours, r.HoraInicioLunes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinLunes.Value.Hours, r.HoraFinLunes.Value.Minutes, 0)
                                ' Type CLASE_ORDINARIA_ALUMNOS with status 1. This type is removed
                                ' again at the start of the next call.
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Alumnos " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Tuesday
                            If r.HoraInicioMartes IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioMartes.Value.Hours, r.HoraInicioMartes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinMartes.Value.Hours, r.HoraFinMartes.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Alumnos " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Wednesday
                            If r.HoraInicioMiercoles IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioMiercoles.Value.Hours, r.HoraInicioMiercoles.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinMiercoles.Value.Hours, r.HoraFinMiercoles.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Alumnos " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Thursday
                            If r.HoraInicioJueves IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioJueves.Value.Hours, r.HoraInicioJueves.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinJueves.Value.Hours, r.HoraFinJueves.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Alumnos " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS, FechaMinima, FechaMaxima, r.idClase))
                            End If
                        Case DayOfWeek.Friday
                            If r.HoraInicioViernes IsNot Nothing Then
                                FechaMinima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraInicioViernes.Value.Hours, r.HoraInicioViernes.Value.Minutes, 0)
                                FechaMaxima = New DateTime(FechaActual.Year, FechaActual.Month, FechaActual.Day, r.HoraFinViernes.Value.Hours, r.HoraFinViernes.Value.Minutes, 0)
                                RegistrosAgenda.Add(CreaEvento("Clase Ordinaria Alumnos " & r.Descripcion, DescAlum, r.centrosacademicos.Descripcion, r.Profesor, 1, CustomEvent.TipoAgenda.CLASE_ORDINARIA_ALUMNOS, FechaMinima, FechaMaxima, r.idClase))
                            End If
                    End Select
                    FechaActual = FechaActual.AddDays(1)
                Loop Until FechaActual > r.cursos.FechaFin
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Recuperamos las preparaciones de exámenes
            'fecha >= hoy y tiene alguno de sus alumnos apuntados
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim PreparacionesAMostrar As List(Of Integer)
            Dim DescripcionPreparacion As String
            Dim FechaInicioAgenda As Date
            ' Student preparations and reinforcements use today as the bound, compared with >=.
            ' The teacher pass instead uses one month back, compared with >.
            FechaInicioAgenda = Now.Date
            PreparacionesAMostrar = New List(Of Integer)
            If idPreparacionExamenAExcluir Is Nothing Then
                For Each r In ListaAlumnos
                    ' The integer Count is used as the condition, so any non-zero count is True.
                    ' Each student therefore costs a count query plus an enumeration query.
                    If (From x In bd.alumnospreparacionesexamenes Where x.idAlumno = r And x.preparacionesexamenes.Fecha >= FechaInicioAgenda).Count Then
                        For Each alumnospreparacionexamen In (From x In bd.alumnospreparacionesexamenes Where x.idAlumno = r And x.preparacionesexamenes.Fecha >= FechaInicioAgenda)
                            ' Contains keeps each preparation once. If students A and B are both
                            ' enrolled in preparation 7, it is listed a single time.
                            If PreparacionesAMostrar.Contains(alumnospreparacionexamen.idPreparacionExamen) = False Then PreparacionesAMostrar.Add(alumnospreparacionexamen.idPreparacionExamen)
                        Next
                    End If
                Next
            Else

                For Each r In ListaAlumnos
                    ' Same collection as the branch above, with the one excluded preparation id
                    ' filtered out in both queries.
                    If (From x In bd.alumnospreparacionesexamenes Where x.idAlumno = r And x.idPreparacionExamen <> idPreparacionExamenAExcluir And x.preparacionesexamenes.Fecha >= FechaInicioAgenda).Count Then
                        For Each alumnospreparacionexamen In (From x In bd.alumnospreparacionesexamenes Where x.idAlumno = r And x.idPreparacionExamen <> idPreparacionExamenAExcluir And x.preparacionesexamenes.Fecha >= FechaInicioAgenda)
                            If PreparacionesAMostrar.Contains(alumnospreparacionexamen.idPreparacionExamen) = False Then PreparacionesAMostrar.Add(alumnospreparacionexamen.idPreparacionExamen)
                        Next
                    End If
                Next
            End If
            For Each Alumnopreparacionexamen As Integer In PreparacionesAMostrar
                ' Each collected id is read back as a full record. First throws if it vanished in
                ' between.
                Dim r = (From x In bd.preparacionesexamenes Where x.idPreparacionExamen = Alumnopreparacionexamen).First
                ' Only checks that the values are present. Unlike the teacher pass, there is no
                ' check that the end is after the start here.
                If r.Fecha IsNot Nothing AndAlso r.HoraInicio IsNot Nothing AndAlso r.HoraFin IsNot Nothing Then
                    'Profesor Descripcion
                    DescripcionPreparacion = preparacionesexamenes.ObtieneListaAlumnos(r, ListaAlumnos)
                    RegistrosAgenda.Add(CreaEvento("Preparación Exámen Alumnos ", DescripcionPreparacion, If(r.idCentroAcademico IsNot Nothing, r.centrosacademicos.Descripcion, "** SIN DEFINIR **"), If(r.idProfesor IsNot Nothing, r.profesores.NombreCompleto, "** SIN DEFINIR **"), 2, CustomEvent.TipoAgenda.PREPARACION_EXAMEN_ALUMNOS, New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraInicio.Value.Hours, r.HoraInicio.Value.Minutes, 0), New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraFin.Value.Hours, r.HoraFin.Value.Minutes, 0), r.idPreparacionExamen))
                End If
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Recuperamos las clases de refuerzo
            'fecha >= hoy y tiene alguno de sus alumnos apuntados
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ClasesRefuerzoAMostrar As List(Of Integer)
            Dim DescripcionRefuerzo As String
            ClasesRefuerzoAMostrar = New List(Of Integer)
            If idClaseRefuerzoAExcluir Is Nothing Then
                For Each r In ListaAlumnos
                    ' Mirrors the preparation collection over reinforcement enrolments, with the
                    ' same today bound and the same dedup by id.
                    If (From x In bd.alumnosrefuerzos Where x.idAlumno = r And x.clasesrefuerzo.Fecha >= FechaInicioAgenda).Count Then
                        For Each alumnosrefuerzo In (From x In bd.alumnosrefuerzos Where x.idAlumno = r And x.clasesrefuerzo.Fecha >= FechaInicioAgenda)
                            If ClasesRefuerzoAMostrar.Contains(alumnosrefuerzo.idClaseRefuerzo) = False Then ClasesRefuerzoAMostrar.Add(alumnosrefuerzo.idClaseRefuerzo)
                        Next
                    End If
                Next
            Else

                For Each r In ListaAlumnos
                    If (From x In bd.alumnosrefuerzos Where x.idAlumno = r And x.idClaseRefuerzo <> idClaseRefuerzoAExcluir And x.clasesrefuerzo.Fecha >= FechaInicioAgenda).Count Then
                        For Each alumnosrefuerzo In (From x In bd.alumnosrefuerzos Where x.idAlumno = r And x.idClaseRefuerzo <> idClaseRefuerzoAExcluir And x.clasesrefuerzo.Fecha >= FechaInicioAgenda)
                            If ClasesRefuerzoAMostrar.Contains(alumnosrefuerzo.idClaseRefuerzo) = False Then ClasesRefuerzoAMostrar.Add(alumnosrefuerzo.idClaseRefuerzo)
                        Next
                    End If
                Next
            End If
            For Each ClaseRefuerzo As Integer In ClasesRefuerzoAMostrar
                ' Reloads each reinforcement class by id. First throws if none matches.
                Dim r = (From x In bd.clasesrefuerzo Where x.idClaseRefuerzo = ClaseRefuerzo).First
                If r.Fecha IsNot Nothing AndAlso r.HoraInicio IsNot Nothing AndAlso r.HoraFin IsNot Nothing Then
                    'Profesor Descripcion
                    DescripcionRefuerzo = clasesrefuerzo.ObtieneListaAlumnos(r, ListaAlumnos)
                    ' The subject text and status 2 are the same as for student preparations.
                    ' These entries are told apart by Tipo REFUERZO_ALUMNOS and the
                    ' idClaseRefuerzo key.
                    RegistrosAgenda.Add(CreaEvento("Preparación Exámen Alumnos ", DescripcionRefuerzo, If(r.idCentroAcademico IsNot Nothing, r.centrosacademicos.Descripcion, "* No Asignado *"), If(r.idProfesor IsNot Nothing, r.profesores.NombreCompleto, "* No Asignado *"), 2, CustomEvent.TipoAgenda.REFUERZO_ALUMNOS, New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraInicio.Value.Hours, r.HoraInicio.Value.Minutes, 0), New Date(r.Fecha.Value.Year, r.Fecha.Value.Month, r.Fecha.Value.Day, r.HoraFin.Value.Hours, r.HoraFin.Value.Minutes, 0), r.idClaseRefuerzo))
                End If
            Next
        Catch ex As Exception
            ' Rethrows unchanged. A failure part-way leaves the list with the student entries
            ' removed and only some rebuilt.
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Copies its arguments onto a new CustomEvent. Modificable defaults to False, and every call
    ''' in this class omits it, so all generated entries carry False.
    ''' </summary>
    Friend Shared Function CreaEvento(Asunto As String, Descripcion As String, Lugar As String, Profesor As String, Estado As Integer, Tipo As CustomEvent.TipoAgenda, HoraInicio As Date, HoraFin As Date, id As Integer, Optional Modificable As Boolean = False) As CustomEvent
        Try
            Dim nuevoevento As New CustomEvent()
            nuevoevento.Subject = Asunto
            nuevoevento.StartTime = HoraInicio
            nuevoevento.EndTime = HoraFin
            ' Estado is stored as the Status: 1 for ordinary classes, 2 for preparations and
            ' student reinforcements, and 3 for teacher-side reinforcements.
            nuevoevento.Status = Estado
            nuevoevento.Tipo = Tipo
            nuevoevento.Description = Descripcion
            nuevoevento.Location = Lugar
            nuevoevento.Modificable = Modificable
            nuevoevento.Profesor = Profesor
            ' id is the source record's key, not a unique entry key. All weekly occurrences of one
            ' class share it, so only the Tipo and id together identify the source.
            nuevoevento.id = id
            Return nuevoevento
        Catch ex As Exception
            ' Rethrows the original exception to the caller without changing it.
            Throw

        End Try

    End Function
End Class
