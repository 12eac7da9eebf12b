' Copies a class's active enrolments into its follow-on class for the current academic year, and
' works out the current academic year as text. The copy either reuses a class already linked to
' the source through idClaseCursoAnterior or builds a new one. A new class clones the source's
' centre, classroom, teacher, weekday hours, billing series and group, and swaps the year text in
' its description. It is added to the context only when the first student qualifies, and it takes
' its course and start date from that student's current-year enrolment. Changes are saved only
' when at least one student was copied.
Imports System.Data.Entity
Imports bd = bdGarlaVan
Imports System.Data.Objects

Partial Public Class Comun


    Public Shared Function CopiarClasesCursoAnterior(ByVal idClaseAnterior As Integer, ByVal CursoAcademicoActual As String, ByVal CursoAcademicoAnterior As String, ByVal bd As bdGarlaVan.m3academiaEntities) As Integer
        Try

            ' Only enrolments with no FechaBaja and not taken as reinforcement are carried over.
            Dim matriculasActuales As List(Of bdGarlaVan.matriculas) = (From x In bd.alumnosclases Where x.idClase = idClaseAnterior And x.FechaBaja Is Nothing And x.ComoRefuerzo = False Select x.matriculas).ToList
            ' First throws if no class has idClaseAnterior.
            Dim claseActual As bdGarlaVan.clases = (From x In bd.clases Where x.idClase = idClaseAnterior).First
            Dim claseNueva As bdGarlaVan.clases
            Dim nuevo As Boolean
            Dim AlumnosCopiados As Integer

            ' An earlier run may already have created the follow-on class; reusing it lets
            ' repeated runs add only the students still missing.
            If (From x In bd.clases Where x.idClaseCursoAnterior = idClaseAnterior).Any Then
                claseNueva = (From x In bd.clases Where x.idClaseCursoAnterior = idClaseAnterior).First
            Else
                nuevo = True
                claseNueva = New bdGarlaVan.clases
                ' The year is also replaced in slash form, so both "2023-2024" and "2023/2024" in
                ' the description become the current year.
                Dim CursoAcademicoAnterior2 = CursoAcademicoAnterior.Replace("-", "/")
                Dim CursoAcademicoActual2 = CursoAcademicoActual.Replace("-", "/")
                claseNueva.idCentroAcademico = claseActual.idCentroAcademico
                claseNueva.idAula = claseActual.idAula
                claseNueva.idProfesor = claseActual.idProfesor
                claseNueva.Descripcion = claseActual.Descripcion.Replace(CursoAcademicoAnterior, CursoAcademicoActual).Replace(CursoAcademicoAnterior2, CursoAcademicoActual2)
                claseNueva.HoraInicioLunes = claseActual.HoraInicioLunes
                claseNueva.HoraFinLunes = claseActual.HoraFinLunes
                claseNueva.HoraInicioMartes = claseActual.HoraInicioMartes
                claseNueva.HoraFinMartes = claseActual.HoraFinMartes
                claseNueva.HoraInicioMiercoles = claseActual.HoraInicioMiercoles
                claseNueva.HoraFinMiercoles = claseActual.HoraFinMiercoles
                claseNueva.HoraInicioJueves = claseActual.HoraInicioJueves
                claseNueva.HoraFinJueves = claseActual.HoraFinJueves
                claseNueva.HoraInicioViernes = claseActual.HoraInicioViernes
                claseNueva.HoraFinViernes = claseActual.HoraFinViernes
                claseNueva.idSerieFactura = claseActual.idSerieFactura
                claseNueva.Grupo = claseActual.Grupo
                claseNueva.Observaciones = claseActual.Observaciones
                claseNueva.idClaseCursoAnterior = idClaseAnterior
                ' Points at the root of the copy chain: the source itself if it was never a copy,
                ' otherwise the source's own root.
                claseNueva.idClaseInicialCopiada = If(claseActual.idClaseInicialCopiada Is Nothing, claseActual.idClase, claseActual.idClaseInicialCopiada)
            End If


            For Each m As bdGarlaVan.matriculas In matriculasActuales
                With m.alumnos
                    ' A student is copied only with an enrolment in a course of the same centre
                    ' for the current year; that enrolment supplies idCurso and idMatricula.
                    If .matriculas.Any(Function(x) x.Cursos.idCentroAcademico = claseActual.idCentroAcademico AndAlso x.Cursos.CursoAcademico = CursoAcademicoActual) Then
                        Dim matri As bdGarlaVan.matriculas = .matriculas.First(Function(x) x.Cursos.idCentroAcademico = claseActual.idCentroAcademico AndAlso x.Cursos.CursoAcademico = CursoAcademicoActual)
                        ' Also skips students whose own centre differs and those already listed in
                        ' the target class.
                        If (.idCentroAcademico = claseActual.idCentroAcademico) And (Not .alumnosclases.Any(Function(x) x.clases.idClase = claseNueva.idClase)) Then
                            AlumnosCopiados += 1

                            ' Deferring AddObject to the first qualifying student avoids adding an
                            ' empty class; FechaInicio.Value throws if that course has no start
                            ' date.
                            If AlumnosCopiados = 1 And nuevo = True Then
                                claseNueva.idCurso = matri.idCurso
                                claseNueva.FechaInicioClase = matri.Cursos.FechaInicio.Value
                                bd.clases.AddObject(claseNueva)
                            End If

                            Dim aCl As New bdGarlaVan.alumnosclases
                            aCl.idAlumno = matri.idAlumno
                            aCl.FechaInscripcion = Now
                            aCl.idMatricula = matri.idmatricula

                            claseNueva.alumnosclases.Add(aCl)
                        End If
                    End If
                End With
            Next

            ' With no student copied nothing is saved, so the source's FechaUltimaCopia stays
            ' unchanged.
            If AlumnosCopiados > 0 Then
                claseActual.FechaUltimaCopia = Now
                bd.SaveChanges()
            End If

            Return AlumnosCopiados
        Catch ex As Exception
            ' Rethrow keeps the original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The year changes in July: in March 2024 this returns "2023-2024", and in September 2024 it
    ''' returns "2024-2025".
    ''' </summary>
    Public Shared Function CursoAcademicoActual() As String
        Dim aa As String = Now.Year
        If Now.Month < 7 Then
            Return (aa - 1).ToString & "-" & aa.ToString
        Else
            Return aa.ToString & "-" & (aa + 1).ToString
        End If
    End Function

End Class
