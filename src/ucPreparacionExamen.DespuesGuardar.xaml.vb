' After an exam-preparation session is saved, the handler checks it for schedule clashes and only
' warns the user. For each enrolled student it compares the session with that student's weekly
' class for the session's weekday, and looks for other exam preparations or reinforcement classes
' on the same date. If a teacher is assigned, it also queries bd for that teacher's classes in
' courses that have not ended, plus reinforcement classes and other preparations that overlap in
' time. Every finding is added to one text, shown in a single message box at the end.
Imports System.Windows
    Imports System.Windows.Input
    Imports System.Windows.Controls
    Imports System.Collections.ObjectModel
    Imports DevExpress.Xpf.Core
    Imports DevExpress.Xpf.Grid
    Imports DevExpress.Xpf.Editors
    Imports DevExpress.Xpf.Bars
    Imports bdGarlaVan

Partial Public Class ucPreparacionExamen
    Inherits UserControl

    ''' <summary>
    ''' Runs when apCL raises DespuesGuardar. The record being checked comes from apCL's DataContext
    ''' rather than from the event arguments.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Try

            ' If the DataContext is not a preparacionesexamenes, CType throws and the Catch below
            ' reports it.
            Dim aps = CType(apCL.DataContext, preparacionesexamenes)
            ' One line is appended per clash found. While it stays empty, no message box appears.
            Dim msg = ""
            ' Date, start and end are all required. If any is missing, no check runs and nothing
            ' is shown.
            If aps.Fecha.HasValue AndAlso aps.HoraInicio.HasValue AndAlso aps.HoraFin.HasValue Then
                ' Comprobar clases fijas de los alumnos
                For Each apa In aps.alumnospreparacionesexamenes
                    ' Both values stay Nothing on Saturday and Sunday, which have no Case below,
                    ' or when the class has no start time that weekday. That skips the overlap
                    ' test further down.
                    Dim HoraInicio As DateTime? = Nothing
                    Dim HoraFin As DateTime? = Nothing
                    Select Case aps.Fecha.Value.DayOfWeek
                        Case DayOfWeek.Monday
                            If apa.alumnos.ClaseActual.HoraInicioLunes.HasValue Then
                                ' The session's date is joined with the hours and minutes of the
                                ' class's weekday times, dropping seconds. For example, a Monday
                                ' class from 16:30 to 18:00 becomes 16:30 and 18:00 on the
                                ' session's own date, so it can be compared with the session's
                                ' start and end. The end time is read only when the start time is
                                ' present.
                                HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraInicioLunes.Value.Hours, apa.alumnos.ClaseActual.HoraInicioLunes.Value.Minutes, 0)
                                HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraFinLunes.Value.Hours, apa.alumnos.ClaseActual.HoraFinLunes.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Tuesday
                            If apa.alumnos.ClaseActual.HoraInicioMartes.HasValue Then
                                HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraInicioMartes.Value.Hours, apa.alumnos.ClaseActual.HoraInicioMartes.Value.Minutes, 0)
                                HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraFinMartes.Value.Hours, apa.alumnos.ClaseActual.HoraFinMartes.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Wednesday
                            If apa.alumnos.ClaseActual.HoraInicioMiercoles.HasValue Then
                                HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraInicioMiercoles.Value.Hours, apa.alumnos.ClaseActual.HoraInicioMiercoles.Value.Minutes, 0)
                                HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraFinMiercoles.Value.Hours, apa.alumnos.ClaseActual.HoraFinMiercoles.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Thursday
                            If apa.alumnos.ClaseActual.HoraInicioJueves.HasValue Then
                                HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraInicioJueves.Value.Hours, apa.alumnos.ClaseActual.HoraInicioJueves.Value.Minutes, 0)
                                HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraFinJueves.Value.Hours, apa.alumnos.ClaseActual.HoraFinJueves.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Friday
                            If apa.alumnos.ClaseActual.HoraInicioViernes.HasValue Then
                                HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraInicioViernes.Value.Hours, apa.alumnos.ClaseActual.HoraInicioViernes.Value.Minutes, 0)
                                HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, apa.alumnos.ClaseActual.HoraFinViernes.Value.Hours, apa.alumnos.ClaseActual.HoraFinViernes.Value.Minutes, 0)
                            End If
                    End Select

                    ' HoraInicio.HasValue is tested first so that weekends and days without a
                    ' class never reach IntervalosFechasCoincidentes. Its result alone decides
                    ' whether the clash is reported.
                    If HoraInicio.HasValue AndAlso tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                        ' These values are DateTime, so "HH:mm" gives 24-hour time. The messages
                        ' further down use "hh\:mm" because they format TimeSpan values, where the
                        ' colon must be escaped.
                        msg &= "El alumno " & apa.alumnos.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                    End If

                    ' The match is by date only; times are not compared. Any other preparation of
                    ' this student on the same day is reported, even one at a different hour. The
                    ' current record is left out by its id.
                    If apa.alumnos.alumnospreparacionesexamenes.Any(Function(x) x.idPreparacionExamen <> aps.idPreparacionExamen AndAlso x.preparacionesexamenes.Fecha.Value = aps.Fecha.Value) Then
                        ' Only the first matching preparation is named in the message, even if
                        ' there are several.
                        Dim OtraClase = apa.alumnos.alumnospreparacionesexamenes.First(Function(x) x.idPreparacionExamen <> aps.idPreparacionExamen AndAlso x.preparacionesexamenes.Fecha.Value = aps.Fecha.Value)
                        msg &= "El alumno " & apa.alumnos.NombreCompleto & " tiene otras clases de preparación de examen (Nº" & OtraClase.idPreparacionExamen.ToString() & ") este día de " &
                                OtraClase.preparacionesexamenes.HoraInicio.Value.ToString("hh\:mm") & " a " &
                                OtraClase.preparacionesexamenes.HoraFin.Value.ToString("hh\:mm") & vbNewLine
                    End If
                    ' Like the check above, this compares dates only. No id exclusion is needed
                    ' here because these rows come from the reinforcement-class collection, not
                    ' from preparations.
                    If apa.alumnos.alumnosrefuerzos.Any(Function(x) x.clasesrefuerzo.Fecha.Value = aps.Fecha.Value) Then
                        Dim OtraClase = apa.alumnos.alumnosrefuerzos.First(Function(x) x.clasesrefuerzo.Fecha.Value = aps.Fecha.Value)
                        msg &= "El alumno " & apa.alumnos.NombreCompleto & " tiene otras clases de refuerzo (Nº" & OtraClase.idClaseRefuerzo.ToString() & ") este día de " &
                                OtraClase.clasesrefuerzo.HoraInicio.Value.ToString("hh\:mm") & " a " &
                                OtraClase.clasesrefuerzo.HoraFin.Value.ToString("hh\:mm") & vbNewLine
                    End If
                Next

                ' All teacher checks depend on an assigned teacher. Without one, only the student
                ' lines above can appear.
                If aps.idProfesor.HasValue Then
                    ' Comprobar clases ordinarias del Profesor
                    Dim tmpHoy = Now
                    ' tmpHoy is taken once, before the query. Classes are kept while their course
                    ' ends after the present moment, not after the session's date. ToList loads
                    ' them, so the weekday logic below runs in memory.
                    Dim clp = (From x In bd.clases Where x.idProfesor = aps.idProfesor And x.cursos.FechaFin > tmpHoy).ToList
                    ' A teacher may have several active classes. Each one with times on the
                    ' session's weekday is tested, and each overlap adds its own line.
                    For Each cl In clp
                        Dim HoraInicio As DateTime? = Nothing
                        Dim HoraFin As DateTime? = Nothing
                        ' Unlike the student branch, the overlap test sits inside each Case.
                        ' Weekend dates fall through without any check.
                        Select Case aps.Fecha.Value.DayOfWeek
                            Case DayOfWeek.Monday
                                If cl.HoraInicioLunes.HasValue Then
                                    HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraInicioLunes.Value.Hours, cl.HoraInicioLunes.Value.Minutes, 0)
                                    HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraFinLunes.Value.Hours, cl.HoraFinLunes.Value.Minutes, 0)

                                    ' The teacher's name comes from aps.profesores, the navigation
                                    ' of the saved record, not from the class row.
                                    If tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                                        msg &= "El Profesor " & aps.profesores.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                                    End If
                                End If
                            Case DayOfWeek.Tuesday
                                If cl.HoraInicioMartes.HasValue Then
                                    HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraInicioMartes.Value.Hours, cl.HoraInicioMartes.Value.Minutes, 0)
                                    HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraFinMartes.Value.Hours, cl.HoraFinMartes.Value.Minutes, 0)
                                    If tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                                        msg &= "El Profesor " & aps.profesores.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                                    End If
                                End If
                            Case DayOfWeek.Wednesday
                                If cl.HoraInicioMiercoles.HasValue Then
                                    HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraInicioMiercoles.Value.Hours, cl.HoraInicioMiercoles.Value.Minutes, 0)
                                    HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraFinMiercoles.Value.Hours, cl.HoraFinMiercoles.Value.Minutes, 0)
                                    If tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                                        msg &= "El Profesor " & aps.profesores.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                                    End If
                                End If
                            Case DayOfWeek.Thursday
                                If cl.HoraInicioJueves.HasValue Then
                                    HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraInicioJueves.Value.Hours, cl.HoraInicioJueves.Value.Minutes, 0)
                                    HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraFinJueves.Value.Hours, cl.HoraFinJueves.Value.Minutes, 0)
                                    If tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                                        msg &= "El Profesor " & aps.profesores.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                                    End If
                                End If
                            Case DayOfWeek.Friday
                                If cl.HoraInicioViernes.HasValue Then
                                    HoraInicio = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraInicioViernes.Value.Hours, cl.HoraInicioViernes.Value.Minutes, 0)
                                    HoraFin = New DateTime(aps.Fecha.Value.Year, aps.Fecha.Value.Month, aps.Fecha.Value.Day, cl.HoraFinViernes.Value.Hours, cl.HoraFinViernes.Value.Minutes, 0)
                                    If tsl5.Utilidades.IntervalosFechasCoincidentes(HoraInicio.Value, HoraFin.Value, aps.FechaHoraInicio.Value, aps.FechaHoraFin.Value) = True Then
                                        msg &= "El Profesor " & aps.profesores.NombreCompleto & " tiene clases ordinarias este día de " & HoraInicio.Value.ToString("HH:mm") & " a " & HoraFin.Value.ToString("HH:mm") & vbNewLine
                                    End If
                                End If
                        End Select
                    Next

                    ' Comprobar clases de refuerzo del profesor
                    If (From x In bd.clasesrefuerzo Where x.Fecha.HasValue AndAlso x.HoraInicio.HasValue AndAlso x.HoraFin.HasValue AndAlso x.idProfesor.HasValue And
                               (x.idProfesor = aps.idProfesor And x.Fecha = aps.Fecha)).ToList.Any(Function(x) (aps.HoraInicio.Value < x.HoraFin AndAlso aps.HoraFin.Value > x.HoraInicio)) Then
                        ' The same query runs twice: once for Any, then for First with the same
                        ' predicate. The database filter keeps rows with full date, time and
                        ' teacher data for this teacher and date. The time test then runs in
                        ' memory: the two ranges overlap when each starts before the other ends.
                        ' For example, 16:00–17:00 against 17:00–18:00 is not a clash, but
                        ' 16:00–17:30 against 17:00–18:00 is. Only the first overlap found is
                        ' reported.
                        Dim add = (From x In bd.clasesrefuerzo Where x.Fecha.HasValue AndAlso x.HoraInicio.HasValue AndAlso x.HoraFin.HasValue AndAlso x.idProfesor.HasValue And
                                       (x.idProfesor = aps.idProfesor And x.Fecha = aps.Fecha)).ToList.First(Function(x) (aps.HoraInicio.Value < x.HoraFin AndAlso aps.HoraFin.Value > x.HoraInicio))
                        ' Unlike the preparation message below it, this line does not include the
                        ' class number, only its times.
                        msg &= "El Profesor " & aps.profesores.NombreCompleto &
                                " tiene otras clases de refuerzo este día de " &
                                add.HoraInicio.Value.ToString("hh\:mm") & " a " & add.HoraFin.Value.ToString("hh\:mm") & vbNewLine
                    End If

                    ' Comprobar otras preparaciones de examen del profesor
                    If (From x In bd.preparacionesexamenes Where x.idProfesor.HasValue AndAlso x.Fecha.HasValue AndAlso x.HoraInicio.HasValue AndAlso x.HoraFin.HasValue AndAlso
                           (x.idProfesor = aps.idProfesor And x.Fecha = aps.Fecha And
                           x.idPreparacionExamen <> aps.idPreparacionExamen)).ToList.Any(Function(x) aps.HoraInicio.Value < x.HoraFin AndAlso aps.HoraFin.Value > x.HoraInicio) Then
                        ' This uses the same overlap rule as the reinforcement check. The record's
                        ' own id is excluded, so the session just saved never clashes with itself.
                        ' Only the first overlapping preparation is described.
                        Dim add2 = (From x In bd.preparacionesexamenes Where x.idProfesor.HasValue AndAlso x.Fecha.HasValue AndAlso x.HoraInicio.HasValue AndAlso x.HoraFin.HasValue AndAlso
                               (x.idProfesor = aps.idProfesor And x.Fecha = aps.Fecha And
                               x.idPreparacionExamen <> aps.idPreparacionExamen)).ToList.First(Function(x) aps.HoraInicio.Value < x.HoraFin AndAlso aps.HoraFin.Value > x.HoraInicio)
                        msg &= "El Profesor " & aps.profesores.NombreCompleto &
                               " tiene otras clases de preparación de examen este día de " &
                               add2.HoraInicio.Value.ToString("hh\:mm") & " a " & add2.HoraFin.Value.ToString("hh\:mm") & vbNewLine
                    End If
                End If

                ' All warnings for students and the teacher are shown together in one box, one
                ' clash per line.
                If msg <> "" Then
                    DXMessageBox.Show(msg, "Atención")
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the remaining checks. Lines already gathered in msg are dropped,
            ' and only the exception text is shown.
            DXMessageBox.Show(ex.Message, "Error Comprobando Horarios")
        End Try
    End Sub

End Class
