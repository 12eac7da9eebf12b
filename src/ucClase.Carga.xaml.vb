' Loads one class record and fills the control's combos and grids from it and its related data,
' all read through the shared context `bd`. A null index builds a new record with defaults. Any
' other index fetches the existing record and checks the user's access for the current filter mode
' before anything is shown. The loader also sets the shared fields `CursoAcademicoAnt` and
' `blexp`, which other code in the class can read. Agenda days are added to the entity's
' collection before the agenda grid is bound.
Imports tsWPF
Imports tsWPF.Comunes
Imports tsWPF.Utilidades
Imports tsWPF.Ventanas
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Entity
Imports bdGarlaVan
Imports PKICOAS.Utiles

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "Cargar datos"

    ' Función que devuelve el registro actualmente seleccionado en la grid. Le pasamos el campo "Index"
    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' The Catch only rethrows, so permission denials and lookup failures reach the caller
        ' unchanged.
        Try
            Dim idClase As Integer
            Dim cab As clases
            If ValorCampoIndice Is Nothing Then
                ' Nuevo registro
                cab = New clases With {.FechaInicioClase = Now}
                ' A new record offers the full teacher list, and both teacher combos share the
                ' same list instance.
                Dim dt = ObtieneListaProfesores(bd)
                cbProfesores.ItemsSource = dt
                cbProfesor.ItemsSource = dt
                ' Clearing this keeps a previous-year value from an earlier record from leaking
                ' into the new one.
                CursoAcademicoAnt = ""
                cbCurso.ItemsSource = ObtieneCursosActuales(bd)
                cab.AnnosConMismoLibro = 1
            Else
                idClase = ValorCampoIndice
                ' `First` throws when no class has this id, so the caller gets an exception rather
                ' than an empty record.
                cab = (From c In bd.clases Where c.idClase = idClase).First

                Select Case Comun.TipoFiltrado
                    Case TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                        ' Access is denied only when both tests fail: the class's centre is not
                        ' one of the user's centres, and no enrolment row links to a class whose
                        ' teacher is the user.
                        If Not idCentros.Contains(cab.idCentroAcademico) AndAlso Not cab.alumnosclases.Any(Function(x) x.clases.idProfesor = idProfesor) Then
                            Throw New Exception("La clase no pertenece actualmente a su centro académico. Permiso Denegado")
                        End If
                    Case TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                        ' Another teacher's class is still allowed when the user has consult
                        ' permission on "PROFESOR-AV".
                        If (cab.idProfesor <> idProfesor AndAlso Not Comun.ObtienePermisos(bd, "PROFESOR-AV", apCL.dsc.idUsuario).Consultar) Then
                            Throw New PKICOAS.TSException("La clase pertenece a otro profesor. Permiso Denegado", "PERMISO_DENEGADO", Nothing)
                        End If
                End Select

                If cab.idProfesor Is Nothing OrElse cab.idProfesor = 0 Then
                    Dim dt = ObtieneListaProfesores(bd)
                    cbProfesores.ItemsSource = dt
                    cbProfesor.ItemsSource = dt
                Else
                    ' With a teacher assigned, that id is passed to `ObtieneListaProfesores`.
                    ' Nothing or zero gets the call without it.
                    Dim dt = ObtieneListaProfesores(bd, cab.idProfesor)
                    cbProfesores.ItemsSource = dt
                    cbProfesor.ItemsSource = dt
                End If


                If cab.idCurso IsNot Nothing AndAlso cab.cursos.CursoAcademico.Contains("-") Then
                    Dim partes = cab.cursos.CursoAcademico.Split("-")
                    ' Each side of the academic year is lowered by one, so "10-11" gives "9-10". A
                    ' non-numeric part makes `Int32.Parse` throw.
                    CursoAcademicoAnt = CStr(Int32.Parse(partes(0)) - 1) & "-" & CStr(Int32.Parse(partes(1)) - 1)
                    gcClaseAnterior.Header = "Clase (" & CursoAcademicoAnt & ")"
                    gcLibroAnterior.Header = "Libro (" & CursoAcademicoAnt & ")"
                    gcClaseAnterior.Visible = True
                    gcLibroAnterior.Visible = True
                Else
                    CursoAcademicoAnt = ""
                    gcClaseAnterior.Visible = False
                    gcLibroAnterior.Visible = False
                End If
                If cab.idCurso Is Nothing Then
                    cbCurso.ItemsSource = ObtieneCursosActuales(bd)
                Else
                    ' The course combo is limited to courses of the same academic year as the
                    ' class's course.
                    cbCurso.ItemsSource = bd.cursos.Where(Function(x) x.CursoAcademico = cab.cursos.CursoAcademico).ToList
                End If


                gcEvaluaciones.ItemsSource = cab.evaluaciones.OrderByDescending(Function(x) x.Fecha).ToList
                gcPreevaluaciones.ItemsSource = cab.preevaluaciones.OrderByDescending(Function(x) x.Fecha).ToList
                gcEvaluacionesPersonalizadas.ItemsSource = cab.evaluacionespersonalizadas.OrderByDescending(Function(x) x.Fecha).ToList

                ' La agenda, como en ucClaseProfesor: un día por cada día del curso con clase que no la tenga ya.
                If cab.cursos IsNot Nothing AndAlso cab.cursos.FechaInicio.HasValue AndAlso cab.cursos.FechaFin.HasValue Then
                    ' Index 0 is Monday, which matches `DayOfWeek - 1` because `DayOfWeek.Monday`
                    ' equals 1.
                    Dim horas = {cab.HoraInicioLunes, cab.HoraInicioMartes, cab.HoraInicioMiercoles, cab.HoraInicioJueves, cab.HoraInicioViernes}
                    Dim fa As Date = cab.cursos.FechaInicio.Value
                    While fa <= cab.cursos.FechaFin.Value
                        Dim dia = fa
                        ' A weekday gets a new agenda entry only if that weekday has a start hour
                        ' and no existing entry has the same date. For example, a one-week course
                        ' with hours on Monday and Wednesday adds two entries.
                        If fa.DayOfWeek >= DayOfWeek.Monday AndAlso fa.DayOfWeek <= DayOfWeek.Friday AndAlso horas(fa.DayOfWeek - 1).HasValue AndAlso Not cab.agenda.Any(Function(x) x.Fecha = dia) Then cab.agenda.Add(New agenda With {.Fecha = fa, .DiaNoLectivo = False})
                        fa = fa.AddDays(1)
                    End While
                End If
                gcAgenda.ItemsSource = cab.agenda.OrderBy(Function(x) x.Fecha).ToList

                ' Recalculamos las facturas pendientes
                Dim facturas = (From al In cab.alumnosclases Where al.FechaBaja Is Nothing).Select(Function(x) x.alumnos).ToList.SelectMany(Function(x) x.facturas).Where(Function(x) x.FechaPago Is Nothing).ToList
                ' The grid lists unpaid invoices of students whose enrolment in this class has no
                ' leaving date.
                gcfacturas.ItemsSource = facturas
            End If
            ' `And` binds tighter than `Or`, so the list holds active text books plus the one
            ' already chosen for the class, even if that book has a leaving date.
            cbLibroTexto.ItemsSource = bd.libros.Where(Function(x) x.enumeraciones.Codigo = "TIPLIB.TEXTO" And x.FechaBaja = Nothing Or x.idLibro = cab.idLibroTexto).ToList

            cbLibroLectura1.ItemsSource = bd.libros.Where(Function(x) x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing Or x.idLibro = cab.idLibroLectura1).ToList
            cbLibroLectura2.ItemsSource = bd.libros.Where(Function(x) x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing Or x.idLibro = cab.idLibroLectura2).ToList
            cbLibroLectura3.ItemsSource = bd.libros.Where(Function(x) x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing Or x.idLibro = cab.idLibroLectura3).ToList

            ObtieneAlumnos(cab)

            ObtieneConvocatoriasTrinity(cab)

            gcProgramacion.ItemsSource = cab.programacion
            gcProfesores.ItemsSource = cab.profesoresclases

            ' The history holds classes copied from the same initial class, this class, its
            ' initial class, and classes copied from this one, ordered by course start.
            gcHistorial.ItemsSource = bd.clases.Where(Function(x) x.idClaseInicialCopiada.HasValue And x.idClaseInicialCopiada = cab.idClaseInicialCopiada Or
                                                          x.idClase = cab.idClase Or x.idClase = cab.idClaseInicialCopiada Or x.idClaseInicialCopiada = cab.idClase).OrderBy(Function(x) x.cursos.FechaInicio).ToList

            If Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario).Consultar Then
                ' Confidential file entries are included only for users with consult permission on
                ' "CONFIDENCIALIDAD".
                blexp = New BindingList(Of expedientesclases)(cab.expedientesclases.ToList)
            Else
                blexp = New BindingList(Of expedientesclases)(cab.expedientesclases.Where(Function(x) Not x.Confidencial).ToList)
            End If
            gcExpediente.ItemsSource = blexp

            gcCalificacionesUnidades.ItemsSource = cab.calificacionesporunidad

            ' This gathers every active enrolment of every student in the class, across all their
            ' classes, and groups them by `idMatricula`.
            Dim lstAlumnos = cab.alumnosclases.Select(Function(x) x.alumnos).ToList.SelectMany(Function(x) x.alumnosclases).Where(Function(x) x.alumnos.FechaBaja Is Nothing AndAlso x.FechaBaja Is Nothing).GroupBy(Function(x) x.idMatricula).ToList
            Dim lasAlAux As New List(Of alumnosclases)
            For Each a In lstAlumnos
                ' Only the enrolment with the latest `FechaInscripcion` is kept for each group.
                lasAlAux.Add(a.OrderByDescending(Function(x) x.FechaInscripcion).First)
            Next
            gcHistorialAlumnos.ItemsSource = lasAlAux
            ' The returned entity serves as the data context.
            Return cab
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Class
