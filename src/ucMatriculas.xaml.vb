' Builds the student grid of an enrolment view from the course picked in cbCurso. The Tipo mode
' first sets the headers and visibility of the current-year and previous-year grid columns. It
' then picks an Entity Framework student query, narrowed further by Comun.TipoFiltrado through
' idCentros or idProfesor. Each student becomes an AlumnosUltimaClase row holding its latest
' matricula, current class, previous class and pending amount, and the rows are bound to the grid.
' Print templates are then loaded into two combo boxes. The sCurso field is set here before the
' per-student class lookups read it.
#Region "Imports"
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports bd = bdGarlaVan.bdGarlaVan
Imports clases = bdGarlaVan.clases
Imports System.Windows.Markup

Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones.StringExtensions
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.Xpf.Core
Imports bdGarlaVan
Imports DevExpress.Xpf.Editors

Imports DevExpress.Mvvm.UI
Imports tsWPF
Imports DevExpress.Data
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.Xpf.PropertyGrid
Imports iTextSharp.text.pdf
Imports DevExpress.Xpf.Bars

#End Region
Partial Public Class ucMatriculas
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas
#Region "Declaraciones"

#End Region ' Declaraciones

#Region "Métodos"

#Region "Auxiliares"
    ' Obtiene los alumnos según los tipos de consulta:
    ' - Alumnos que no van a continuar.
    ' - Alumnos Pendientes de matricular.
    Private Sub ObtieneAlumnos()
        ' Every failure lands in the Catch below: a non-numeric year half for Int32.Parse, a
        ' course description that First cannot find, or a query error. The grid then keeps
        ' whatever it showed before.
        Try
            Dim cData As String = CStr(cbCurso.EditValue)
            ' An empty selection returns before any header change or query runs, so the grid keeps
            ' its previous rows and headers.
            If cData = "" Then Exit Sub
            Dim sCursoAnterior As String = ""
            ' Tipo picks one of three header layouts. Any other value skips all header changes but
            ' still reaches the Case Else student query further down.
            Select Case Tipo
                Case ""
                    Dim sCursoActual() = CStr(cbCurso.EditValue).Split("-")
                    If cData.Contains("-") Then
                        ' The previous academic year is found by subtracting one from both halves
                        ' of "start-end": "2023-2024" becomes "2022-2023". Without a dash,
                        ' sCursoAnterior stays "".
                        sCursoAnterior = (Int32.Parse(sCursoActual(0)) - 1).ToString + "-" + (Int32.Parse(sCursoActual(1)) - 1).ToString
                    End If
                    ' Previous-year columns are shown only when a previous year could be derived,
                    ' which is exactly when the selected value contains a dash.
                    Dim visibleColumns As Boolean = cData.Contains("-")
                    gcClaseAnterior.Visible = visibleColumns
                    gcLibroAnterior.Visible = visibleColumns
                    gcCentroEscolarAnterior.Visible = visibleColumns
                    gcCursoEscolarAnterior.Visible = visibleColumns
                    gcAulaAnterior.Visible = visibleColumns
                    gcProfesorAnterior.Visible = visibleColumns

                    ' The selected value is added to each current-year header, e.g. "Aula
                    ' (2023-2024)".
                    Dim Mascara As String = " (" + CStr(cbCurso.EditValue) + ")"
                    gcAulaActual.Header = "Aula" + Mascara
                    gcCentroEscolarActual.Header = "Colegio" + Mascara
                    gcClaseActual.Header = "Clase" + Mascara
                    gcLibroActual.Header = "Libro" + Mascara
                    gcProfesorActual.Header = "Profesor" + Mascara
                    gcCursoEscolarActual.Header = "Curso Colegio" + Mascara

                    ' With no dash this gives " ()", but the previous-year columns are hidden in
                    ' that case.
                    Dim Mascara2 As String = " (" + sCursoAnterior + ")"
                    gcAulaAnterior.Header = "Aula" + Mascara2
                    gcCentroEscolarAnterior.Header = "Colegio" + Mascara2
                    gcClaseAnterior.Header = "Clase" + Mascara2
                    gcLibroAnterior.Header = "Libro" + Mascara2
                    gcProfesorAnterior.Header = "Profesor" + Mascara2
                    gcCursoEscolarAnterior.Header = "Curso Colegio" + Mascara2
                Case "pendientes"

                    Dim sCursoActual() = CStr(cbCurso.EditValue).Split("-")
                    If cData.Contains("-") Then
                        sCursoAnterior = (Int32.Parse(sCursoActual(0)) - 1).ToString + "-" + (Int32.Parse(sCursoActual(1)) - 1).ToString
                    End If

                    ' Only the class, book, room and teacher current-year columns are hidden;
                    ' school and school-course stay visible. Nothing in this method makes them
                    ' visible again.
                    gcClaseActual.Visible = False
                    gcLibroActual.Visible = False
                    gcAulaActual.Visible = False
                    gcProfesorActual.Visible = False

                    Dim Mascara2 As String = " (" + sCursoAnterior + ")"
                    gcAulaAnterior.Header = "Aula" + Mascara2
                    gcCentroEscolarAnterior.Header = "Colegio" + Mascara2
                    gcClaseAnterior.Header = "Clase" + Mascara2
                    gcLibroAnterior.Header = "Libro" + Mascara2
                    gcProfesorAnterior.Header = "Profesor" + Mascara2
                    gcCursoEscolarAnterior.Header = "Curso Colegio" + Mascara2

                Case "cursoespecifico"

                    ' In this mode cbCurso holds a course Descripcion, not an academic year. The
                    ' year is read from the first course with that description, and First throws
                    ' when none matches.
                    Dim sCursoAcademico = bd.cursos.First(Function(x As cursos) x.Descripcion = cData).CursoAcademico.NothingAVacio
                    ' A dash means a previous year can be derived ("2023-2024" gives "2022-2023").
                    ' That year is stored in sCursoAnterior, used for the headers and used later
                    ' for the previous-class lookup.
                    If sCursoAcademico.Contains("-") Then
                        Dim split As String() = sCursoAcademico.Split("-")
                        sCursoAnterior = (Int32.Parse(split(0)) - 1).ToString + "-" + (Int32.Parse(split(1)) - 1).ToString
                        Dim Mascara As String = " (" + sCursoAcademico + ")"
                        ' This repeats the calculation of sCursoAnterior, so the header suffix and
                        ' the lookup year always agree.
                        Dim Mascara2 As String = " (" + (Int32.Parse(split(0)) - 1).ToString + "-" + (Int32.Parse(split(1)) - 1).ToString + ")"
                        gcAulaActual.Header = "Aula" + Mascara
                        gcCentroEscolarActual.Header = "Centro Estudios" + Mascara
                        gcClaseActual.Header = "Clase" + Mascara
                        gcLibroActual.Header = "Libro" + Mascara
                        gcProfesorActual.Header = "Profesor" + Mascara
                        gcCursoEscolarActual.Header = "Curso" + Mascara

                        gcAulaAnterior.Header = "Aula" + Mascara2
                        gcCentroEscolarAnterior.Header = "Colegio" + Mascara2
                        gcClaseAnterior.Header = "Clase" + Mascara2
                        gcLibroAnterior.Header = "Libro" + Mascara2
                        gcProfesorAnterior.Header = "Profesor" + Mascara2
                        gcCursoEscolarAnterior.Header = "Curso" + Mascara2

                        gcClaseAnterior.Visible = True
                        gcLibroAnterior.Visible = True
                        gcCentroEscolarAnterior.Visible = True
                        gcCursoEscolarAnterior.Visible = True
                        gcAulaAnterior.Visible = True
                        gcProfesorAnterior.Visible = True
                    Else
                        ' Without a dash, the current headers lose their year suffix and all
                        ' previous-year columns are hidden. Their headers are left as they were.
                        gcAulaActual.Header = "Aula"
                        gcClaseActual.Header = "Clase"
                        gcLibroActual.Header = "Libro"
                        gcProfesorActual.Header = "Profesor"
                        gcClaseAnterior.Visible = False
                        gcLibroAnterior.Visible = False
                        gcCentroEscolarAnterior.Visible = False
                        gcCursoEscolarAnterior.Visible = False
                        gcAulaAnterior.Visible = False
                        gcProfesorAnterior.Visible = False
                    End If
            End Select
            Dim datosAlumnos As List(Of AlumnosUltimaClase) = New List(Of AlumnosUltimaClase)
            Dim alumnos As New List(Of bdGarlaVan.alumnos)
            ' A second pass over Tipo picks the student query and sets sCurso. The per-student
            ' class lookups in the loop compare against sCurso.
            Select Case Tipo
                Case "pendientes"
                    ' In this mode sCurso is the previous year, so the ClaseActual lookup below
                    ' searches previous-year classes.
                    sCurso = sCursoAnterior
                    ' The cut-off is 20 May of the current calendar year; the query compares each
                    ' student's FechaBaja against it.
                    Dim sCurso2 As Date = New Date(Now.Year, 5, 20)

                    ' All three filter modes share the same pending-student conditions. The centre
                    ' mode keeps only students in idCentros; the default mode keeps students with
                    ' any class taught by idProfesor.
                    Select Case Comun.TipoFiltrado
                        Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                            ' Pending students are those whose academic centre has no FechaBaja,
                            ' who have a matricula in the previous year and who have none in the
                            ' selected year. The Include paths eager-load the related rows the
                            ' row-building loop reads.
                            alumnos = (From a In bd.alumnos
                                       Where a.centrosacademicos.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = sCursoAnterior) AndAlso Not a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData) AndAlso a.FechaBaja >= sCurso2
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                        Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                            Dim alumnos2 As List(Of bdGarlaVan.alumnos) = (From a In bd.alumnos
                                                                            Where a.centrosacademicos.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = sCursoAnterior) AndAlso Not a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData) AndAlso a.FechaBaja >= sCurso2
                                                                            Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                            ' In this mode the centre restriction runs in memory after the whole
                            ' list is loaded. In the other modes it is part of the database
                            ' predicate.
                            alumnos = alumnos2.Where(Function(x As bdGarlaVan.alumnos) idCentros.Contains(x.idCentroAcademico)).ToList
                        Case Else
                            alumnos = (From a In bd.alumnos
                                       Where a.centrosacademicos.FechaBaja Is Nothing AndAlso a.alumnosclases.Any(Function(x As bdGarlaVan.alumnosclases) x.clases.idProfesor = idProfesor) AndAlso a.FechaBaja >= sCurso2 AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = sCursoAnterior) AndAlso Not a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList
                    End Select

                Case "cursoespecifico"
                    ' The class lookups below compare sCurso with CursoAcademico, so it holds the
                    ' academic year of the chosen course.
                    sCurso = bd.cursos.First(Function(x As cursos) x.Descripcion = cData).CursoAcademico.NothingAVacio
                    Select Case Comun.TipoFiltrado
                        Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                            ' Matches students without FechaBaja who have an active matricula (no
                            ' FechaBaja) in a course with exactly this description.
                            alumnos = (From a In bd.alumnos
                                       Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.Descripcion = cData AndAlso m.FechaBaja Is Nothing)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                        Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                            alumnos = (From a In bd.alumnos
                                       Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.Descripcion = cData AndAlso m.FechaBaja Is Nothing) AndAlso idCentros.Contains(a.idCentroAcademico)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                        Case Else
                            alumnos = (From a In bd.alumnos
                                       Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.Descripcion = cData AndAlso m.FechaBaja Is Nothing) AndAlso a.alumnosclases.Any(Function(x As bdGarlaVan.alumnosclases) x.clases.idProfesor = idProfesor)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                    End Select

                Case Else
                    ' Here cbCurso holds the academic year itself, so sCurso and cData are equal.
                    sCurso = cData
                    Select Case Comun.TipoFiltrado
                        Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                            ' Same shape as the course-specific query, but it matches the course's
                            ' CursoAcademico, so any course of that year qualifies.
                            alumnos = (From a In bd.alumnos
                                       Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData AndAlso m.FechaBaja Is Nothing)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                        Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                            alumnos = (From a In bd.alumnos
                                       Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData AndAlso m.FechaBaja Is Nothing) AndAlso idCentros.Contains(a.idCentroAcademico)
                                       Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()
                        Case Else
                            alumnos = (From a In bd.alumnos
                                         Where a.FechaBaja Is Nothing AndAlso a.matriculas.Any(Function(m) m.cursos.CursoAcademico = cData AndAlso m.FechaBaja Is Nothing) AndAlso a.alumnosclases.Any(Function(x As bdGarlaVan.alumnosclases) x.clases.idProfesor = idProfesor)
                                         Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList()

                    End Select

            End Select
            ' Each loaded student becomes one grid row. Rows keep the query's Apellidos, Nombre
            ' order.
            For Each alumno In alumnos
                Dim datosAlumno As AlumnosUltimaClase = New AlumnosUltimaClase()
                With datosAlumno
                    .Alumno = alumno
                    If alumno.matriculas.Count > 0 Then
                        ' Takes the latest matricula by course start date: with courses starting
                        ' in September 2022 and September 2023, the 2023 one wins. Students
                        ' without matriculas leave Curso, Observaciones and MatriculaActual unset.
                        Dim data = alumno.matriculas.OrderByDescending(Function(x) x.cursos.FechaInicio).First
                        .Curso = data.cursos.Descripcion
                        .Observaciones = data.Observaciones
                        .MatriculaActual = data
                    End If

                    Select Case Tipo
                        Case "pendientes"
                            ' Looks for active classes (no FechaBaja) whose course is in sCurso.
                            ' They are ordered by the enrolment course's FechaFin, then by newest
                            ' FechaInscripcion, so First is the most recent.
                            Dim query As IEnumerable(Of alumnosclases) = alumno.alumnosclases.Where(Function(uc) uc.clases.cursos.CursoAcademico = sCurso AndAlso Not uc.FechaBaja.HasValue).OrderByDescending(Function(x) x.matriculas.cursos.FechaFin).ThenByDescending(Function(x) x.FechaInscripcion)
                            .ClaseActual = If(query.Count > 0, query.First, Nothing)
                            If cData <> "" Then
                                ' In this mode ClaseAnterior is drawn from the selected year
                                ' cData: the most recently inscribed active class there.
                                Dim query3 As IEnumerable(Of alumnosclases) = alumno.alumnosclases.Where(Function(uc) uc.clases.cursos.CursoAcademico = cData AndAlso Not uc.FechaBaja.HasValue).OrderByDescending(Function(x) x.FechaInscripcion)
                                If query3.Count > 0 Then
                                    Dim query2 As IEnumerable(Of alumnosclases) = query3.Where(Function(uc) Not uc.FechaBaja.HasValue).OrderByDescending(Function(x) x.FechaInscripcion)
                                    If query2.Count > 0 Then
                                        If query2.Any(Function(x As alumnosclases) Not x.FechaBaja.HasValue) Then
                                            .ClaseAnterior = query2.First(Function(x As alumnosclases) Not x.FechaBaja.HasValue)
                                        Else
                                            .ClaseAnterior = query2.First
                                        End If

                                        ' MatriculaAnterior follows the chosen class to its own
                                        ' matricula, not to the student's latest one.
                                        .MatriculaAnterior = .ClaseAnterior.matriculas
                                    End If
                                End If
                            End If
                        Case Else
                            Dim query As IEnumerable(Of alumnosclases) = alumno.alumnosclases.Where(Function(uc) uc.clases.cursos.CursoAcademico = sCurso AndAlso Not uc.FechaBaja.HasValue).OrderByDescending(Function(x) x.matriculas.cursos.FechaFin).ThenByDescending(Function(x) x.FechaInscripcion)
                            ' If the student has an active class in sCurso, it becomes
                            ' ClaseActual, and the latest active class in sCursoAnterior becomes
                            ' ClaseAnterior. Otherwise the fallback below runs.
                            If query.Count > 0 Then
                                .ClaseActual = If(query.Count > 0, query.First, Nothing)
                                If cData <> "" Then
                                    ' Searches sCursoAnterior, which was derived from the selected
                                    ' year in the header section and is "" when that year had no
                                    ' dash.
                                    Dim query3 As IEnumerable(Of alumnosclases) = alumno.alumnosclases.Where(Function(uc) uc.clases.cursos.CursoAcademico = sCursoAnterior AndAlso Not uc.FechaBaja.HasValue).OrderByDescending(Function(x) x.FechaInscripcion)
                                    If query3.Count > 0 Then
                                        If query3.Any(Function(x As alumnosclases) Not x.FechaBaja.HasValue) Then
                                            .ClaseAnterior = query3.First(Function(x As alumnosclases) Not x.FechaBaja.HasValue)
                                        Else
                                            .ClaseAnterior = query3.First
                                        End If

                                        .MatriculaAnterior = .ClaseAnterior.matriculas
                                    End If
                                End If
                            Else
                                ' Fallback: when no class's own course falls in sCurso, classes
                                ' are matched through their matricula's course year instead. The
                                ' match is stored as ClaseAnterior, and ClaseActual stays unset.
                                query = alumno.alumnosclases.Where(Function(uc) Not uc.FechaBaja.HasValue And uc.matriculas.cursos.CursoAcademico = sCurso).OrderByDescending(Function(x) x.matriculas.cursos.FechaFin).ThenByDescending(Function(x) x.FechaInscripcion)
                                If query.Count > 0 Then
                                    If query.Any(Function(x As alumnosclases) Not x.FechaBaja.HasValue) Then
                                        .ClaseAnterior = query.First(Function(x As alumnosclases) Not x.FechaBaja.HasValue)
                                    Else
                                        .ClaseAnterior = query.First
                                    End If

                                    .MatriculaAnterior = .ClaseAnterior.matriculas
                                End If
                            End If
                    End Select
                    ' Students with no academic centre leave CentroAcademico unset.
                    If Not alumno.centrosacademicos Is Nothing Then
                        .CentroAcademico = alumno.centrosacademicos.Descripcion
                    End If

                    .Apellidos = alumno.Apellidos
                    .Nombre = alumno.Nombre
                    .idAlumno = alumno.idAlumno
                    .email1 = alumno.email1
                    .Tlf1 = alumno.Tlf1
                    .FechaBaja = alumno.FechaBaja
                    .Direccion = alumno.Direccion
                    ' Adds up the outstanding amounts of the student's invoices, skipping invoices
                    ' with nothing pending; a student with no such invoices gets 0.
                    .ImportePendiente = alumno.facturas.Where(Function(x) x.ImportePendiente <> 0).Sum(Function(x) x.ImportePendiente)
                    ' AñoAlta keeps only the year of FechaAlta and stays unset when FechaAlta is
                    ' empty.
                    If alumno.FechaAlta IsNot Nothing Then
                        .AñoAlta = alumno.FechaAlta.Value.Year
                    End If

                End With
                datosAlumnos.Add(datosAlumno)
            Next
            ' The tab header shows how many students the query returned, which equals the number
            ' of grid rows.
            tiAlumnos.Header = "Alumnos (Total nº de Alumnos: " + alumnos.Count.ToString + ")"
            ' The same list is bound to the control's DataContext and to the grid's DataContext
            ' and ItemsSource, so all three show the same rows.
            DataContext = datosAlumnos
            gc.DataContext = datosAlumnos
            gc.ItemsSource = datosAlumnos

            ' Only templates of these two type codes are offered for printing.
            Dim Tipos() As String = {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}
            Dim plantillas As List(Of Plantilla) = Comun.ObtienePlantillas(bd, Tipos)
            ' When no templates come back, both combo boxes keep their previous items and
            ' bePlantilla its previous value.
            If plantillas.Count > 0 Then
                cbPlantilla.ItemsSource = plantillas
                ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = plantillas
                ' The first returned template is preselected as the one to print.
                ApLineas.ContenedorL.bePlantilla.EditValue = plantillas.First.idPlantilla
            End If
        Catch ex As Exception
            ' Shows the exception message with the title "Error" and does not rethrow, so the
            ' caller carries on as if loading had finished.
            DXMessageBox.Show(ex.Message(), "Error")
        End Try
    End Sub
#End Region  ' Auxiliares

#End Region ' Métodos

End Class
