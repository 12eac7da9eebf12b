' Edits one class record (a `clases` entity) for an `ApCabLin` host, which calls back through the
' `IApCabLin` members and raises the events handled here. The host first hands itself over through
' `EstableceApCabLin` and gets the entity context from `ObtieneContexto`. That context is kept in
' `bd` and every later query and deletion goes through it, so those two calls must come before
' `ObtienePermisos`, `ObtieneDataContext` or `EstableceOrigenDatosAuxiliares`.
' `ObtieneDataContext` loads the class, enforces the owner rule and fills every grid, with the
' agenda coming from `ObtieneAgenda`, which also adds missing dated entries to the class. Grid
' links open other editors in the main window's document group, and templates print either the
' class or its active students; Option Strict Off is what lets `apCL.DataContext` and `EditValue`
' be used directly as typed values.
Option Strict Off
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports bdGarlaVan
Imports System.Data.Entity
Imports tsl5.Extensiones

Partial Public Class ucClaseProfesor
    Implements IApCabLin

    Dim CursoAcademicoAnt As String
    ''' <summary>
    ''' Set by `ObtieneContexto` and shared by all queries here, including the `DeleteObject` calls
    ''' made from the agenda goals dialog.
    ''' </summary>
    Dim bd As calnoriaEntities

    ''' <summary>
    ''' The host control; its events reach this class through the Handles clauses, and most methods
    ''' read its `DataContext`, `dsc`, `dcn` and `dcfg`.
    ''' </summary>
    Dim WithEvents apCL As ApCabLin

    Dim AgregarNuevoProfesorClase As Boolean

    Dim exp As expedientesclases
    ''' <summary>
    ''' Holds only the enrolments without `FechaBaja`, as filled by `ObtieneAlumnos`;
    ''' `ObtieneDataContext` reads its count for the seat totals.
    ''' </summary>
    Dim ListAlumnos As List(Of alumnosclases)

#Region "Procedimientos IApCabLin"

    ''' <summary>
    ''' Counts every `alumnosclases` row, including ones already given a `FechaBaja`, so a class
    ''' that ever had a student can never be deleted, only closed.
    ''' </summary>
    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
        Dim Clase As clases
        Clase = DirectCast(apCL.DataContext, clases)

        If Clase.alumnosclases.Count > 0 Then
            Cancelar = True
            DevExpress.Xpf.Core.DXMessageBox.Show("No se pueden eliminar una clase que ya tiene alumnos asignados. Póngale fecha de baja.")
        End If

    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado

    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Class"
        End Get
    End Property

    ''' <summary>
    ''' Names the key column; `ObtieneDataContext` converts the key value it receives to an Integer
    ''' `idClase`.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idClase"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "clases"
        End Get
    End Property

    ''' <summary>
    ''' Must run first, since nearly every other member dereferences `apCL`.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Opens a new context on the first database listed in the connection data; the two flags are
    ''' passed to `Utilidades.NuevaConexion` as they stand.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Starts from the user's rights on the `PROFESORES` permission set, then switches off export,
    ''' new records and deletion whatever that set allows.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Dim Perm As Permisos

        Perm = Comun.ObtienePermisos(bd, "PROFESORES", apCL.dsc.idUsuario)
        Perm.Exportar = False
        Perm.Nuevos = False
        Perm.Eliminar = False

        Return Perm

    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim cl As clases
        cl = DirectCast(apCL.DataContext, clases)
        Return cl.DescripcionDetallada
    End Function

#End Region

    ''' <summary>
    ''' Dispatches on the lower-cased column name. The three id columns open the matching editor in
    ''' the main window's `grupodoc`, passing the row's id so an existing record opens.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar

        Select Case Celda.Column.FieldName.ToLower
            Case "idevaluacion"
                Dim Eval As evaluaciones

                Eval = DirectCast(Celda.RowData.Row, evaluaciones)

                Dim uc As New ucEvaluacion
                Dim dxw As dxwInicio = Windows.Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Eval.idEvaluacion, True)
            Case "idcalificacion"
                Dim Cali As calificacionesporunidad

                Cali = DirectCast(Celda.RowData.Row, calificacionesporunidad)

                Dim uc As New ucCalificacionUnidad(Nothing)
                Dim dxw As dxwInicio = Windows.Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Cali.idCalificacion, True)
            Case "idpreevaluacion"
                Dim Prev As preevaluaciones

                Prev = DirectCast(Celda.RowData.Row, preevaluaciones)

                Dim uc As New ucPreEvaluacion
                Dim dxw As dxwInicio = Windows.Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Prev.idPreEvaluacion, True)
            ' Opens the goals dialog for one agenda day, limited to the class's books and its
            ' Trinity level.
            Case "añadirquitar"
                Dim Age As agenda
                Dim aic As clases = apCL.DataContext
                Dim l As New List(Of libros)

                ' Collects up to four books (the text book and three readers), skipping unset ids;
                ' `First` throws if an id points at a missing book.
                If aic.idLibroTexto IsNot Nothing Then
                    l.Add(bd.libros.First(Function(x) x.idLibro = aic.idLibroTexto))
                End If

                If aic.idLibroLectura1 IsNot Nothing Then
                    l.Add(bd.libros.First(Function(x) x.idLibro = aic.idLibroLectura1))
                End If

                If aic.idLibroLectura2 IsNot Nothing Then
                    l.Add(bd.libros.First(Function(x) x.idLibro = aic.idLibroLectura2))
                End If

                If aic.idLibroLectura3 IsNot Nothing Then
                    l.Add(bd.libros.First(Function(x) x.idLibro = aic.idLibroLectura3))
                End If

                Age = DirectCast(Celda.RowData.Row, agenda)

                ' Assumes every daily goal has an `idObjetivoUnidad`, since `.Value` throws on a
                ' null one.
                Dim AgeIds As List(Of Integer) = (From x In Age.objetivosdiarios Select x.idObjetivoUnidad.Value).ToList

                Dim w As New dxwAñadirObjetivosLibros(bd, AgeIds, l, aic.idNivelTrinity)

                ' Example: the day had goals for units 3 and 5 and the dialog returns 5 and 7; 3
                ' is deleted, 5 is left untouched and 7 is added with copied text.
                If w.ShowDialog Then
                    ' Runs from the end down because `DeleteObject` also takes the goal out of
                    ' `Age.objetivosdiarios`, which would otherwise shift the items still to
                    ' visit.
                    For i As Integer = Age.objetivosdiarios.Count - 1 To 0 Step -1
                        Dim o As objetivosdiarios
                        o = Age.objetivosdiarios(i)

                        If Not w.lous.Any(Function(x) x.idObjetivoUnidad = o.idObjetivoUnidad) Then
                            bd.objetivosdiarios.DeleteObject(o)
                        End If
                    Next

                    For Each ou As objetivosunidades In w.lous
                        If Age.objetivosdiarios.Any(Function(x) x.idObjetivoUnidad = ou.idObjetivoUnidad) Then
                            'En teoría está importado. Si está marcado inicialmente seguirá marcado
                        Else
                            'lo hemos añadido
                            Dim objd As New objetivosdiarios
                            objd.objetivosunidades = w.lous.First(Function(x) x.idObjetivoUnidad = ou.idObjetivoUnidad)
                            ' The new daily goal copies the unit goal's text and activities, so
                            ' later edits to the day don't change the unit goal.
                            objd.Descripcion = objd.objetivosunidades.Descripcion
                            objd.Actividades = objd.objetivosunidades.Actividades
                            Age.objetivosdiarios.Add(objd)
                        End If
                    Next

                    ' Rebuilt through `ObtieneAgenda` so the grid reflects the goals just added or
                    ' deleted.
                    gcAgenda.ItemsSource = ObtieneAgenda(aic)
                End If
        End Select

    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla

        Dim Plant As plantillas
        ' `OverwriteChanges` makes the query replace any cached copy of the template with the
        ' stored values.
        Dim qPlantillas As System.Data.Objects.ObjectQuery(Of plantillas) = bd.plantillas

        qPlantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges

        Plant = (From X In qPlantillas
        Where X.idPlantilla = idPlantilla).First

        ' The template's group code picks what is printed: a report over the class, a merge with
        ' the class's data, or a merge with its active students. Any other code prints nothing.
        Select Case Plant.enumeraciones.Codigo
            Case "GRUPLA.AV-CLASES"
                Dim lc As New List(Of clases)
                Dim Clase As clases = apCL.DataContext

                lc.Add(Clase)

                Informes.ImprimeInforme(Plant, lc)
            Case "GRUPLA.CLASES"
                Dim lc As New List(Of clases)
                Dim Clase As clases = apCL.DataContext

                lc.Add(Clase)

                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(Plant, CombinacionCorrespondencia.Utilidades.ObtieneCCClases(lc), False)

            Case "GRUPLA.ALUMNOS"
                Dim Clase As clases = apCL.DataContext

                Dim la As List(Of alumnos) = (From x In Clase.alumnosclases
                Where x.FechaBaja Is Nothing
                Select x.alumnos).ToList

                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(Plant, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(la), False)
        End Select

    End Sub

    ''' <summary>
    ''' Fills the lookup lists. One list of `RESTRI` enumerations is shared by all six result
    ''' combos.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

        Try
            Dim l = (From e In bd.centrosacademicos
                     Select e).ToList
            cbCentro.ItemsSource = l

            Dim ln = (From n In bd.nivelestrinity
                      Select n).ToList
            cbTrinity.ItemsSource = ln

            Dim le = From e In bd.enumeraciones
                     Select e

            Dim lResultados As List(Of bdGarlaVan.enumeraciones) = (From e In le
                                   Where e.gruposenumeraciones.Grupo = "RESTRI"
                                   Select e).ToList

            cbResultadoListening.ItemsSource = lResultados
            cbResultadoSpeaking.ItemsSource = lResultados
            cbResultadoWriting.ItemsSource = lResultados
            cbResultadoReading.ItemsSource = lResultados
            cbResultadoEscrito.ItemsSource = lResultados
            cbResultadoOral.ItemsSource = lResultados

            Dim Cla As clases

            Cla = apCL.DataContext
            Dim FechaInicialMuestra As Date
            Dim FechaFinalMuestra As Date

            ' Without a course both sample dates are today; otherwise they are the course's start
            ' and end.
            If Cla.idCurso Is Nothing Then
                FechaInicialMuestra = Date.Today
                FechaFinalMuestra = Date.Today
            Else
                FechaInicialMuestra = Cla.cursos.FechaInicio
                FechaFinalMuestra = Cla.cursos.FechaFin
            End If

            ' The templates of the groups that ImprimirPlantilla prints are offered. The first one
            ' is preselected when there is any.
            Dim lp = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-CLASES", "GRUPLA.CLASES", "GRUPLA.ALUMNOS"}, False)
            apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lp
            If lp.Count > 0 Then
                apCL.ContenedorCL.bePlantilla.EditValue = lp.First.idPlantilla
            End If

        Catch ex As Exception
            ' Rethrows unchanged, so failures reach the host with their original stack.
            Throw
        End Try

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim Cla As clases

        Try
            ' Option Strict Off converts the key to Integer here; `First` below throws when no
            ' class has that id.
            Dim Codigo As Integer = ValorCampoIndice

            Cla = (From c In bd.clases
                   Where c.idClase = Codigo).First

            ' Access is allowed to the class's own teacher or to users with `Consultar` on
            ' `PROFESOR-AV`. `And` does not short-circuit, so the permission query always runs. A
            ' class with no teacher yields a null comparison, and `If` treats that as False, so it
            ' is never refused.
            If Cla.idProfesor <> Comun.idProfesor And Not Comun.ObtienePermisos(bd, "PROFESOR-AV", apCL.dsc.idUsuario).Consultar Then
                Dim mensaje As String = "La clase pertenece a otro profesor. Permiso Denegado"
                Dim ex As New PKICOAS.TSException(mensaje, "PERMISO_DENEGADO", Nothing)
                Throw ex
            End If

            ' A class without a course offers the current courses; otherwise all courses of the
            ' same academic year are offered.
            If Cla.idCurso Is Nothing Then
                cbCurso.ItemsSource = Comun.ObtieneCursosActuales(bd)
            Else
                cbCurso.ItemsSource = (From x In bd.cursos
                                        Where x.CursoAcademico = Cla.cursos.CursoAcademico).ToList
            End If

            gcEvaluaciones.ItemsSource = (From x In Cla.evaluaciones
                                         Order By x.Fecha Descending).ToList

            gcPreevaluaciones.ItemsSource = (From x In Cla.preevaluaciones
                                         Order By x.Fecha Descending).ToList

            gcAgenda.ItemsSource = ObtieneAgenda(Cla)

            'Rellenamos los libros que usa
            cbLibroTexto.ItemsSource = (From x In bd.libros
                                        Where (x.enumeraciones.Codigo = "TIPLIB.TEXTO" And x.FechaBaja = Nothing) Or x.idLibro = Cla.idLibroTexto).ToList
            cbLibroLectura1.ItemsSource = (From x In bd.libros
                                           Where (x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing) Or x.idLibro = Cla.idLibroLectura1).ToList
            cbLibroLectura2.ItemsSource = (From x In bd.libros
                                           Where (x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing) Or x.idLibro = Cla.idLibroLectura2).ToList
            cbLibroLectura3.ItemsSource = (From x In bd.libros
                                           Where (x.enumeraciones.Codigo = "TIPLIB.LECTURA" And x.FechaBaja = Nothing) Or x.idLibro = Cla.idLibroLectura3).ToList


            ObtieneAlumnos(Cla)
            teTotalAlumnos.EditValue = ListAlumnos.Count
            ' Free seats are the room's seats minus active students. For example, 15 seats and 12
            ' students give 3. A class with no room counts 0 seats, so 12 students give -12.
            teTotalPlazasAula.EditValue = If(Cla.aulas Is Nothing, 0, Cla.aulas.NumeroPlazas)
            tePlazasLibres.EditValue = teTotalPlazasAula.EditValue - teTotalAlumnos.EditValue
            ObtieneConvocatoriasTrinity(Cla)
            gcProgramacion.ItemsSource = Cla.programacion

            gcCalificacionesUnidades.ItemsSource = Cla.calificacionesporunidad

            Dim la As List(Of alumnos) = (From x In Cla.alumnosclases
                                          Select x.alumnos).ToList

            ' Takes every enrolment row of every student ever in this class, including rows in
            ' other classes, and keeps those where neither the student nor the row is withdrawn.
            ' It then groups them by `idMatricula`; a student listed twice here only repeats rows
            ' that fall into the same group.
            Dim lac As List(Of IGrouping(Of Integer?, alumnosclases)) = la.SelectMany(Function(x) x.alumnosclases).Where(Function(x) x.alumnos.FechaBaja Is Nothing AndAlso x.FechaBaja Is Nothing).GroupBy(Function(x) x.idMatricula).ToList

            Dim lac2 As New List(Of alumnosclases)

            Dim l = (From x In bd.aulas
                     Where x.idCentroAcademico = Cla.idCentroAcademico).ToList

            cbAula.ItemsSource = l

            ' Keeps the newest row per enrolment. A `matricula` with rows inscribed in two
            ' different months shows only the later one.
            For Each g In lac
                lac2.Add(g.OrderByDescending(Function(x) x.FechaInscripcion).First)
            Next

            gcHistorialAlumnos.ItemsSource = lac2

            Return Cla
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Stores the active enrolments both for the grid and for the student count.
    ''' </summary>
    Sub ObtieneAlumnos(cl As clases)
        ListAlumnos = (From x In cl.alumnosclases
                       Where x.FechaBaja Is Nothing
                       ).ToList

        gcAlumnos.ItemsSource = ListAlumnos
    End Sub

    ''' <summary>
    ''' Lists every Trinity sitting of each active student, including sittings tied to enrolments
    ''' outside this class, ordered by student name and then written-exam date.
    ''' </summary>
    Sub ObtieneConvocatoriasTrinity(cl As clases)
        Dim la As List(Of alumnos)
        la = (From x In cl.alumnosclases
             Where x.FechaBaja Is Nothing
             Select x.alumnos).Distinct.ToList

        Dim l = la.SelectMany(Function(x) x.matriculas.Where(Function(y) y.idConvocatoriaTrinity.HasValue))
        Dim ls As List(Of matriculas)
        ls = (From x In l
              Order By x.alumnos.NombreCompleto, x.convocatoriastrinity.FechaExamenEscrito).ToList

        gcConvocatorias.ItemsSource = ls
    End Sub

    ''' <summary>
    ''' Needs the class to have a course, since `cl.cursos` is dereferenced. With "all" checked, it
    ''' starts at the course start; otherwise it starts at what `Maximo` returns for the course
    ''' start and today.
    ''' </summary>
    Private Function ObtieneAgenda(cl As clases) As List(Of agenda)
        Dim fa As Date

        If cbIncluirTodas.IsChecked Then
            fa = cl.cursos.FechaInicio.Value
        Else
            fa = cl.cursos.FechaInicio.Maximo(Now.Date)
        End If

        Dim fch As Date = cl.cursos.FechaFin
        Dim Existe As Boolean
        ' Walks each day to the course end and, when no entry exists for that date, adds one only
        ' if the class has a start hour that weekday. Saturdays and Sundays never get one. Entries
        ' are added to the class itself, not just to the returned list.
        While fa <= fch
            If Not cl.agenda.Any(Function(x) x.Fecha = fa) Then
                Existe = False

                Select Case fa.DayOfWeek
                    Case DayOfWeek.Monday
                        Existe = cl.HoraInicioLunes.HasValue
                    Case DayOfWeek.Tuesday
                        Existe = cl.HoraInicioMartes.HasValue
                    Case DayOfWeek.Wednesday
                        Existe = cl.HoraInicioMiercoles.HasValue
                    Case DayOfWeek.Thursday
                        Existe = cl.HoraInicioJueves.HasValue
                    Case DayOfWeek.Friday
                        Existe = cl.HoraInicioViernes.HasValue
                End Select

                If Existe Then
                    cl.agenda.Add(New agenda With {.Fecha = fa, .DiaNoLectivo = False})
                End If
            End If
            fa = fa.AddDays(1)
        End While

        ' Without "all", days before today are left out of the result, though they stay in the
        ' class.
        If cbIncluirTodas.IsChecked Then
            Return (From x In cl.agenda
                Order By x.Fecha).ToList
        Else
            Return (From x In cl.agenda
                    Where x.Fecha >= Now.Date
                    Order By x.Fecha).ToList
        End If
    End Function

    ''' <summary>
    ''' Opens a new unit grade for this class by passing the class id to the editor and no record
    ''' id, unlike the grid link, which passes a record id and no class.
    ''' </summary>
    Private Sub btNuevaCalificacionUnidad_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Dim Clase As clases = apCL.DataContext

        Dim uc As New ucCalificacionUnidad(Clase.idClase)
        Dim dxw As dxwInicio = Windows.Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Supplies the unbound column values. For `clase`, it shows the class of the newest active
    ''' enrolment row for that `matricula`, adding the teacher's name when there is one, and
    ''' otherwise an empty string.
    ''' </summary>
    Private Sub gcConvocatorias_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
        If e.IsGetData Then
            Dim fname As String = e.Column.FieldName.ToLower
            Select Case fname
                Case "clase"
                    Dim idm As Integer = e.GetListSourceFieldValue("idmatricula")

                    If bd.alumnosclases.Any(Function(x) x.idMatricula = idm And Not x.FechaBaja.HasValue) Then
                        Dim clb As clases = (From x In bd.alumnosclases
                                    Where x.idMatricula = idm And Not x.FechaBaja.HasValue
                                    Order By x.FechaInscripcion Descending).First.clases

                        If clb.idProfesor Is Nothing Then
                            e.Value = clb.Descripcion
                        Else
                            e.Value = clb.Descripcion & " (Profesor: " & clb.profesores.Nombre & " " & clb.profesores.Apellidos & ")"
                        End If
                    Else
                        e.Value = ""
                    End If

                Case "claseannosiguiente"

                    Dim ida As Integer = e.GetListSourceFieldValue("idAlumno")
                    Dim alu As alumnos
                    alu = (From x In bd.alumnos
                           Where x.idAlumno = ida).First

                    Dim StCursoAct As String
                    Dim StCursoSig As String

                    Dim conv As convocatoriastrinity

                    conv = apCL.DataContext

                    StCursoSig = (conv.Anno + 1).ToString

                    ' For year N with month 9 or later the current academic-year string becomes
                    ' (N+1)-(N+2); otherwise it is N-(N+1).
                    If conv.Mes > 8 Then
                        StCursoAct = (conv.Anno + 1).ToString & "-" & (conv.Anno + 2).ToString
                    Else
                        StCursoAct = conv.Anno.ToString & "-" & (conv.Anno + 1).ToString
                    End If

                    If alu.alumnosclases.Any(Function(X) X.clases.cursos.CursoAcademico = StCursoAct Or X.clases.cursos.CursoAcademico = StCursoSig) Then
                        e.Value = (From X In alu.alumnosclases
                                Where X.clases.cursos.CursoAcademico = StCursoAct Or X.clases.cursos.CursoAcademico = StCursoSig
                                Order By X.clases.cursos.FechaFin).Last.clases.Descripcion
                    Else
                        e.Value = ""
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the agenda when the "all days" box changes.
    ''' </summary>
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As Windows.RoutedEventArgs)
        If apCL Is Nothing Then Exit Sub ' IsChecked="True" of the XAML raises Checked inside InitializeComponent
        Dim cla As clases = apCL.DataContext
        gcAgenda.ItemsSource = ObtieneAgenda(cla)
    End Sub

    Private Sub tvProgramacion_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvProgramacion.InitNewRow
        ' New programme rows are stamped with the time `Comun.AhoraMysql` returns for this
        ' connection.
        gcProgramacion.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
    End Sub

    ''' <summary>
    ''' Opens the file stored on the focused programme row; any error, including no row being
    ''' focused, is shown in a message box.
    ''' </summary>
    Private Sub VerDocumentoProgramacion(sender As Object, e As Windows.RoutedEventArgs)
        Try
            Dim p As programacion = gcProgramacion.CurrentItem

            Comun.IniciaFichero(p.Fichero, p.NombreFichero)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the chosen file whole into memory and stores its name and bytes on the focused row.
    ''' Committing and refreshing the row makes the grid show the new name. A cancelled dialog
    ''' leaves the row unchanged.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As Windows.RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim p As programacion = gcProgramacion.CurrentItem

            Dim ofd As New Microsoft.Win32.OpenFileDialog
            If ofd.ShowDialog Then
                Dim Bytes As Byte()

                Bytes = IO.File.ReadAllBytes(ofd.FileName)
                p.NombreFichero = IO.Path.GetFileName(ofd.FileName)
                p.Fichero = Bytes
                tvProgramacion.CommitEditing()
                gcProgramacion.RefreshRow(tvProgramacion.FocusedRowHandle)

            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

End Class
