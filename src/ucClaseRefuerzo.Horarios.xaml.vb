' Checks one reinforcement class against the schedules of its students and its teacher, and
' returns every clash it finds as a single text. CompruebaHorarios walks each active student of
' the class and rebuilds that student's ordinary class slot for the class's weekday. It then
' compares the class's time with that slot, with the student's other reinforcement classes and
' with the student's exam preparations. When a teacher is set, it queries the context for the
' teacher's running ordinary classes, other reinforcement classes and exam preparations on the
' same date. Messages are appended in that order, one per line, and an empty result means nothing
' clashed.
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports System.Windows.Markup
Imports bd = bdGarlaVan
Imports System.Data.Objects
Imports DevExpress.XtraRichEdit.API.Word
Imports DevExpress.XtraReports.UI
Imports DevExpress.Mvvm
Imports System.Data
Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Student data is read through ra's navigation properties, while the teacher checks query bd
    ''' directly. ra.Fecha, FechaHoraInicio and FechaHoraFin are read with .Value as soon as a
    ''' student with a current class or a teacher is present, so they need to be set by then.
    ''' </summary>
    Friend Shared Function CompruebaHorarios(ra As bdGarlaVan.clasesrefuerzo, bd As bdGarlaVan.calnoriaEntities) As String
        Try
            Dim res As String
            Dim errores As String = ""
            ' VB's If operator evaluates only the chosen branch, so enumeraciones is not touched
            ' when no type is set. The resulting empty code makes the class count as a type other
            ' than "TIPREF.REFUERZO" in the checks below.
            Dim TipoRefuerzo = If(ra.idTipoRefuerzo.HasValue = True, ra.enumeraciones.Codigo, "")
            ' A student is checked only if the link, the student and any linked enrolment all lack
            ' a FechaBaja. A link with no enrolment passes, while a link whose enrolment has a
            ' FechaBaja is skipped. ToList fixes the set before the loop starts.
            For Each al In ra.alumnosrefuerzos.Where(Function(x) x.FechaBaja.HasValue = False And x.alumnos.FechaBaja.HasValue = False And (Not x.idMatricula.HasValue OrElse Not x.matriculas.FechaBaja.HasValue)).ToList
                ' A student without a current class gets only this message, because the remaining
                ' checks need that class's weekly hours.
                If al.alumnos.ClaseActual Is Nothing Then
                    errores &= "El alumno " & al.alumnos.NombreCompleto & " No tiene clase actual asignada " & vbCrLf
                Else
                    'Comprobamos que tendra clase ordinaria a la misma hora basandonos en la clase actual del alumno
                    Dim inicioclaseordinaria As DateTime? = Nothing
                    Dim finclaseordinaria As DateTime? = Nothing
                    ' Saturday and Sunday match no case, so both values stay Nothing and the
                    ' student counts as having no ordinary class that day. Each slot keeps ra's
                    ' date and takes hours and minutes from the weekday TimeSpan, dropping
                    ' seconds; for example, HoraInicioMartes 16:30 becomes 16:30 on the class's
                    ' Tuesday.
                    Select Case ra.Fecha.Value.DayOfWeek
                        Case DayOfWeek.Monday
                            If al.alumnos.ClaseActual.HoraInicioLunes.HasValue Then
                                ' The end time is read with .Value, so a weekday that has a start
                                ' time must also have an end time.
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraInicioLunes.Value.Hours, al.alumnos.ClaseActual.HoraInicioLunes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraFinLunes.Value.Hours, al.alumnos.ClaseActual.HoraFinLunes.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Tuesday
                            If al.alumnos.ClaseActual.HoraInicioMartes.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraInicioMartes.Value.Hours, al.alumnos.ClaseActual.HoraInicioMartes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraFinMartes.Value.Hours, al.alumnos.ClaseActual.HoraFinMartes.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Wednesday
                            If al.alumnos.ClaseActual.HoraInicioMiercoles.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraInicioMiercoles.Value.Hours, al.alumnos.ClaseActual.HoraInicioMiercoles.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraFinMiercoles.Value.Hours, al.alumnos.ClaseActual.HoraFinMiercoles.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Thursday
                            If al.alumnos.ClaseActual.HoraInicioJueves.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraInicioJueves.Value.Hours, al.alumnos.ClaseActual.HoraInicioJueves.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraFinJueves.Value.Hours, al.alumnos.ClaseActual.HoraFinJueves.Value.Minutes, 0)
                            End If
                        Case DayOfWeek.Friday
                            If al.alumnos.ClaseActual.HoraInicioViernes.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraInicioViernes.Value.Hours, al.alumnos.ClaseActual.HoraInicioViernes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, al.alumnos.ClaseActual.HoraFinViernes.Value.Hours, al.alumnos.ClaseActual.HoraFinViernes.Value.Minutes, 0)
                            End If
                    End Select
                    'Comprobamos si tiene clases ordinarias el dia y tambien a que horas
                    If inicioclaseordinaria.HasValue AndAlso tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                        ' The rule depends on the type. For "TIPREF.REFUERZO", coinciding with the
                        ' ordinary class is expected. For any other type, including no type, a
                        ' coincidence is reported.
                        If TipoRefuerzo <> "TIPREF.REFUERZO" Then
                            errores &= "El alumno " & al.alumnos.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                        End If
                    Else
                        ' Reached when there is no ordinary class that day or it does not
                        ' coincide, which only a "TIPREF.REFUERZO" class treats as an error. The
                        ' message shows the reinforcement hours, since there may be no ordinary
                        ' hours to show.
                        If TipoRefuerzo = "TIPREF.REFUERZO" Then
                            errores &= "El alumno " & al.alumnos.NombreCompleto & " NO tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & ra.FechaHoraInicio.Value.ToString("HH:mm") & " a " & ra.FechaHoraFin.Value.ToString("HH:mm") & vbCrLf
                        End If
                    End If
                    'Comprobamos que no tiene otras clases de refuerzo el mismo dia y a la misma hora
                    If al.alumnos.alumnosrefuerzos.ToList.Any(Function(x) x.FechaBaja.HasValue = False AndAlso x.Fecha = ra.Fecha AndAlso x.idClaseRefuerzo <> ra.idClaseRefuerzo AndAlso (x.clasesrefuerzo.HoraInicio < ra.HoraFin AndAlso x.clasesrefuerzo.HoraFin > ra.HoraInicio) AndAlso (x.clasesrefuerzo.HoraInicio.Value <> ra.HoraFin.Value AndAlso x.clasesrefuerzo.HoraFin.Value <> ra.HoraInicio.Value)) Then
                        ' The predicate from the Any above is repeated here to fetch the first
                        ' match, so only one clashing class is named even if several overlap.
                        ' Links with a FechaBaja and the class's own id are excluded, and the date
                        ' is taken from the link's Fecha. The overlap is strict: another class at
                        ' 10:00–11:00 against this one at 11:00–12:00 gives 10<12 but not 11>11,
                        ' so back-to-back slots pass, while 10:30–11:30 would clash.
                        Dim otraclase = al.alumnos.alumnosrefuerzos.ToList.First(Function(x) x.FechaBaja.HasValue = False AndAlso x.Fecha = ra.Fecha AndAlso x.idClaseRefuerzo <> ra.idClaseRefuerzo AndAlso (x.clasesrefuerzo.HoraInicio < ra.HoraFin AndAlso x.clasesrefuerzo.HoraFin > ra.HoraInicio) AndAlso (x.clasesrefuerzo.HoraInicio.Value <> ra.HoraFin.Value AndAlso x.clasesrefuerzo.HoraFin.Value <> ra.HoraInicio.Value))
                        ' HoraInicio and HoraFin are TimeSpans, whose custom format needs the
                        ' colon escaped as "hh\:mm". The ordinary slots use "HH:mm" because they
                        ' are DateTime values.
                        errores &= "El alumno " & al.alumnos.NombreCompleto & " tiene otras clases de refuerzo (Nº" & otraclase.idClaseRefuerzo.ToString & ") el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & otraclase.clasesrefuerzo.HoraInicio.Value.ToString("hh\:mm") & " a " & otraclase.clasesrefuerzo.HoraFin.Value.ToString("hh\:mm") & vbCrLf
                    End If
                    'Comprobamos que no tiene otras clases de preparacion de examen el mismo dia y a la misma hora
                    If al.alumnos.alumnospreparacionesexamenes.Any(Function(x) x.preparacionesexamenes.Fecha.HasValue = True AndAlso x.preparacionesexamenes.Fecha = ra.Fecha AndAlso ((x.preparacionesexamenes.HoraInicio.HasValue AndAlso x.preparacionesexamenes.HoraFin.HasValue) AndAlso (x.preparacionesexamenes.HoraInicio < ra.HoraFin AndAlso x.preparacionesexamenes.HoraFin > ra.HoraInicio) AndAlso (x.preparacionesexamenes.HoraInicio.Value <> ra.HoraFin.Value AndAlso x.preparacionesexamenes.HoraFin.Value <> ra.HoraInicio.Value))) Then
                        ' Uses the same strict overlap rule as the reinforcement check.
                        ' Preparations lacking a date, start or end are skipped, preparation links
                        ' are not filtered by withdrawal, and only the first clash is named.
                        Dim otraclase = al.alumnos.alumnospreparacionesexamenes.First(Function(x) x.preparacionesexamenes.Fecha.HasValue = True AndAlso x.preparacionesexamenes.Fecha = ra.Fecha AndAlso ((x.preparacionesexamenes.HoraInicio.HasValue AndAlso x.preparacionesexamenes.HoraFin.HasValue) AndAlso (x.preparacionesexamenes.HoraInicio < ra.HoraFin AndAlso x.preparacionesexamenes.HoraFin > ra.HoraInicio) AndAlso (x.preparacionesexamenes.HoraInicio.Value <> ra.HoraFin.Value AndAlso x.preparacionesexamenes.HoraFin.Value <> ra.HoraInicio.Value)))
                        errores &= "El alumno " & al.alumnos.NombreCompleto & " tiene otras clases de preparación de examen (Nº" & otraclase.idPreparacionExamen.ToString & ") el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & otraclase.preparacionesexamenes.HoraInicio.Value.ToString("hh\:mm") & " a " & otraclase.preparacionesexamenes.HoraFin.Value.ToString("hh\:mm") & vbCrLf
                    End If
                End If
            Next
            ' Teacher checks run only when a teacher is assigned; otherwise the result holds
            ' student messages alone.
            If ra.idProfesor.HasValue Then
                Dim MomentoActual = Now
                ' Now is captured once, so every row is compared with the same instant. Classes
                ' that are withdrawn or whose course has already ended are left out. Unlike the
                ' student case, every matching class is examined, so each coinciding class adds
                ' its own message.
                For Each cla In bd.clases.Where(Function(x) x.idProfesor = ra.idProfesor And x.cursos.FechaFin > MomentoActual And x.FechaBaja Is Nothing).ToList
                    Dim inicioclaseordinaria As DateTime?
                    Dim finclaseordinaria As DateTime?
                    Select Case ra.Fecha.Value.DayOfWeek
                        Case DayOfWeek.Monday
                            If cla.HoraInicioLunes.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraInicioLunes.Value.Hours, cla.HoraInicioLunes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraFinLunes.Value.Hours, cla.HoraFinLunes.Value.Minutes, 0)
                                ' For the teacher, any coincidence with an ordinary class is an
                                ' error whatever the reinforcement type, with no "TIPREF.REFUERZO"
                                ' exception.
                                If tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                                End If
                            End If
                        Case DayOfWeek.Tuesday
                            If cla.HoraInicioMartes.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraInicioMartes.Value.Hours, cla.HoraInicioMartes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraFinMartes.Value.Hours, cla.HoraFinMartes.Value.Minutes, 0)
                                If tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                                End If
                            End If
                        Case DayOfWeek.Wednesday
                            If cla.HoraInicioMiercoles.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraInicioMiercoles.Value.Hours, cla.HoraInicioMiercoles.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraFinMiercoles.Value.Hours, cla.HoraFinMiercoles.Value.Minutes, 0)
                                If tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                                End If
                            End If
                        Case DayOfWeek.Thursday
                            If cla.HoraInicioJueves.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraInicioJueves.Value.Hours, cla.HoraInicioJueves.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraFinJueves.Value.Hours, cla.HoraFinJueves.Value.Minutes, 0)
                                If tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                                End If
                            End If
                        Case DayOfWeek.Friday
                            If cla.HoraInicioViernes.HasValue Then
                                inicioclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraInicioViernes.Value.Hours, cla.HoraInicioViernes.Value.Minutes, 0)
                                finclaseordinaria = New Date(ra.Fecha.Value.Year, ra.Fecha.Value.Month, ra.Fecha.Value.Day, cla.HoraFinViernes.Value.Hours, cla.HoraFinViernes.Value.Minutes, 0)
                                If tsl5.Utilidades.IntervalosFechasCoincidentes(inicioclaseordinaria.Value, finclaseordinaria.Value, ra.FechaHoraInicio.Value, ra.FechaHoraFin.Value) Then
                                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene clases ordinarias el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & inicioclaseordinaria.Value.ToString("HH:mm") & " a " & finclaseordinaria.Value.ToString("HH:mm") & vbCrLf
                                End If
                            End If
                    End Select
                Next
                ' A match needs only the same teacher, the same date, start and end set, and a
                ' different id; hours are not compared. Any other reinforcement class on that day
                ' therefore produces the message, which quotes the first match's hours.
                If bd.clasesrefuerzo.Any(Function(x) x.idProfesor = ra.idProfesor AndAlso x.Fecha.HasValue = True AndAlso x.HoraInicio.HasValue = True AndAlso x.HoraFin.HasValue = True AndAlso x.Fecha = ra.Fecha AndAlso x.idClaseRefuerzo <> ra.idClaseRefuerzo) Then
                    Dim otraclase = bd.clasesrefuerzo.First(Function(x) x.idProfesor = ra.idProfesor AndAlso x.Fecha.HasValue = True AndAlso x.HoraInicio.HasValue = True AndAlso x.HoraFin.HasValue = True AndAlso x.Fecha = ra.Fecha AndAlso x.idClaseRefuerzo <> ra.idClaseRefuerzo)
                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene otras clases de refuerzo el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & otraclase.HoraInicio.Value.ToString("hh\:mm") & " a " & otraclase.HoraFin.Value.ToString("hh\:mm") & vbCrLf
                End If
                'Comprobamos que no tiene otras clases de preparaciones de examen el mismo dia y a la misma hora del registro en curso
                If bd.preparacionesexamenes.Any(Function(x) x.Fecha.HasValue = True AndAlso x.HoraInicio.HasValue = True AndAlso x.HoraFin.HasValue = True AndAlso x.idProfesor = ra.idProfesor AndAlso x.Fecha = ra.Fecha AndAlso x.HoraInicio < ra.HoraFin AndAlso x.HoraFin > ra.HoraInicio) Then
                    ' Overlap here uses only the strict comparisons, so a preparation ending at
                    ' 11:00 does not clash with a class starting at 11:00. No self-exclusion is
                    ' needed because this is a different table, and only the first match is
                    ' reported.
                    Dim otraclase = bd.preparacionesexamenes.First(Function(x) x.Fecha.HasValue = True AndAlso x.HoraInicio.HasValue = True AndAlso x.HoraFin.HasValue = True AndAlso x.idProfesor = ra.idProfesor AndAlso x.Fecha = ra.Fecha AndAlso x.HoraInicio < ra.HoraFin AndAlso x.HoraFin > ra.HoraInicio)
                    errores &= "El Profesor " & ra.profesores.NombreCompleto & " tiene otras clases de preparación de examen el día " & ra.Fecha.Value.ToString("dd/MM/yyyy") & " de " & otraclase.HoraInicio.Value.ToString("hh\:mm") & " a " & otraclase.HoraFin.Value.ToString("hh\:mm") & vbCrLf
                End If
            End If
            ' Messages stay in the order they were found: per student, then the teacher's
            ' ordinary, reinforcement and exam clashes. An empty string means no conflict was
            ' detected.
            res = errores
            Return res
        Catch ex As Exception
            ' Any failure, such as .Value on an unset field or a missing navigation, surfaces as a
            ' plain Exception. The original message is kept and the original exception is attached
            ' as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

End Class
