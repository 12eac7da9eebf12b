' Lets the user assign the students enrolled in a chosen academic course to that course's classes
' by drag and drop, then saves the changes as student-class enrolment records. The host ApLineas
' calls EstableceApLin and ObtieneContexto first, which set the shared context bd.
' EstableceDataContext then fills the course combo, and picking a course runs ObtieneAlumnos.
' ObtieneAlumnos builds acl, with one row per student for gc, and acld for gc2: a placeholder row
' with id 0, one row per class keyed by idClase, and a row per student whose idClaseActual points
' at one of those ids. Drops change both lists in memory, and Guardar_ItemClick writes every row
' of acl whose idClaseActual differs from idClaseOriginal, then reloads.
Imports bdGarlaVan
Imports System.Data.Objects.DataClasses
Imports tsWPF
Imports tsl5.Datos
Imports System.Data.Entity
Imports tsl5.Extensiones
Imports System.Windows
Imports System.Windows.Input

Partial Public Class ucAsignacionClases
    Implements IApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Asignación de clases"
        End Get
    End Property

    ''' <summary>
    ''' Row type for the course combo; only the description is projected from cursos.
    ''' </summary>
    Public Class CursoAcademico
        Public Property Descripcion As String
    End Class

    ''' <summary>
    ''' Description of the last course loaded by ObtieneAlumnos, so a reload can keep the same
    ''' course selected.
    ''' </summary>
    Dim sCurso As String
    ''' <summary>
    ''' Context created in ObtieneContexto; every query and save in this control goes through it, so
    ''' nothing here works before that call.
    ''' </summary>
    Private bd As calnoriaEntities
    Private WithEvents ApLineas As ApLineas
    ''' <summary>
    ''' One row per student, bound to gc. Each row shares its id with the matching student row in
    ''' acld, which is how a drop updates both lists.
    ''' </summary>
    Private acl As New List(Of AlumnosUltimaClase)
    ''' <summary>
    ''' Class rows, the id 0 placeholder and student rows. Class rows carry no idClaseActual, while
    ''' student rows carry the id of the class row or placeholder they sit under.
    ''' </summary>
    Private acld As New List(Of AlumnosUltimaClase)
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Adds a Save button to the host toolbar and links it in at position 0 of the first bar,
        ' so it shows first.
        Dim Guardar = New DevExpress.Xpf.Bars.BarButtonItem With {.Name = "btGuardarConciliacion", .Glyph = New System.Windows.Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png")), .Hint = "Guardar", .IsEnabled = True}
        ApLineas.ContenedorL.BarraBotones.Items.Add(Guardar)
        Dim btGuardar = New DevExpress.Xpf.Bars.BarButtonItemLink() With {.Name = "ilGuardar", .BarItemName = Guardar.Name}
        ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Insert(0, btGuardar)
        AddHandler Guardar.ItemClick, AddressOf Guardar_ItemClick

        ' Only moving students and saving are offered, so the host's delete, new, select and
        ' invert buttons are hidden.
        ApLineas.ContenedorL.btEliminar.IsVisible = False
        ApLineas.ContenedorL.btNuevo.IsVisible = False
        ApLineas.ContenedorL.btSeleccionar.IsVisible = False
        ApLineas.ContenedorL.btInvertir.IsVisible = False
    End Sub
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        ' Newest course first, so lcur.First is the course with the latest start date; with no
        ' courses First throws.
        Dim lcur = (From c In bd.cursos Order By c.FechaInicio Descending Select New CursoAcademico With {.Descripcion = c.Descripcion}).ToList
        cbCurso.ItemsSource = lcur
        ' Setting a new EditValue raises cbCurso_EditValueChanged, which loads the students, so
        ' the method exits to avoid loading twice. When sCurso is still a listed course, the list
        ' is reloaded directly.
        If sCurso = "" OrElse Not lcur.Any(Function(x) x.Descripcion = sCurso) Then
            cbCurso.EditValue = lcur.First.Descripcion
            Exit Sub
        End If
        ObtieneAlumnos()

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "alumnos"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        ' Opens the student form in the parent window's document group with the host's
        ' configuration and connection data.
        Dim uc = New GarlaVan.ucAlumno
        Dim Padre = CType(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, Padre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Opens a new context on the first database of the connection and keeps it in bd for later
        ' queries.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are read under the key "AP.CAMBIOCLASES" for the current user, using bd, so
        ' ObtieneContexto must have run.
        Return Comun.ObtienePermisos(bd, "AP.CAMBIOCLASES", ApLineas.dsc.idUsuario)
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        ' ObtieneAlumnos replaces DataContext with the new student list; assigning dc afterwards
        ' puts the previous object back.
        Dim dc = DataContext
        EstableceDataContext(dc)
        DataContext = dc
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        Dim dc = DataContext
        EstableceDataContext(dc)
        DataContext = dc
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idAlumno"
    End Function

    ''' <summary>
    ''' The prototype only fixes T by inference, so callers can get an empty typed list even for
    ''' anonymous types. Its value is never read.
    ''' </summary>
    Public Function CreateTypedList(Of T)(ByVal Prototype As T) As List(Of T)
        Dim t1 As New List(Of T)
        Return t1
    End Function

    Private Sub cbCurso_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCurso.EditValueChanged
        ObtieneAlumnos()

    End Sub
    ''' <summary>
    ''' Rebuilds acl and acld from the database for the course in cbCurso, discarding any unsaved
    ''' drag-and-drop changes.
    ''' </summary>
    Private Sub ObtieneAlumnos()
        Try
            acl = New List(Of AlumnosUltimaClase)
            acld = New List(Of AlumnosUltimaClase)
            Dim ls As New List(Of alumnos)
            Dim CursoActual = CStr(cbCurso.EditValue)
            Dim CursoAnterior = ""
            ' First throws if no course has this description; the exception reaches the caller
            ' through the Throw below.
            Dim curs = (From x In bd.cursos Where x.Descripcion = CursoActual).First
            Dim Cur = curs.CursoAcademico.NothingAVacio
            Dim idCurso As Integer = curs.idCurso
            ' An academic year label of the form "A-B" also enables the previous-year columns. Any
            ' part after the second is ignored, and non-numeric parts make Integer.Parse throw.
            If Cur.Contains("-") Then
                Dim partes = Split(Cur, "-")

                ' Each part is lowered by one, so "5-6" gives "4-5", which is matched against
                ' CursoAcademico of older enrolments below.
                CursoAnterior = (Integer.Parse(partes(0)) - 1).ToString + "-" + (Integer.Parse(partes(1)) - 1).ToString
                Dim sif As String = " (" + Cur + ")"
                Dim sia As String = " (" + (Integer.Parse(partes(0)) - 1).ToString + "-" + (Integer.Parse(partes(1)) - 1).ToString + ")"

                gcAulaActual.Header = "Aula" + sif
                gcCentroEscolarActual.Header = "Centro Estudios" + sif
                gcClaseActual.Header = "Clase" + sif
                gcLibroActual.Header = "Libro" + sif
                gcProfesorActual.Header = "Profesor" + sif
                gcCursoEscolarActual.Header = "Curso" + sif


                gcAulaAnterior.Header = "Aula" + sia
                gcCentroEscolarAnterior.Header = "Colegio" + sia
                gcClaseAnterior.Header = "Clase" + sia
                gcLibroAnterior.Header = "Libro" + sia
                gcProfesorAnterior.Header = "Profesor" + sia
                gcCursoEscolarAnterior.Header = "Curso" + sia

                gcClaseAnterior.Visible = True
                gcLibroAnterior.Visible = True
                gcCentroEscolarAnterior.Visible = True
                gcCursoEscolarAnterior.Visible = True
                gcAulaAnterior.Visible = True
                gcProfesorAnterior.Visible = True

            Else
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
            ' Student rows get ids above the highest class id, so they never collide with class
            ' rows, whose id is the idClase. First throws when there are no classes.
            Dim i = (From x In bd.clases Order By x.idClase Descending).First().idClase + 1

            ' Placeholder row with id 0 for unassigned students; its NumeroAlumnos is raised by
            ' ActualizaDatosClase(0, Nuevos) once all students are counted.
            Dim aucv = New AlumnosUltimaClase With {.id = 0, .idClaseActual = Nothing, .NombreClaseActual = "** SIN ASIGNAR **", .ProfesorClaseActual = "** SIN ASIGNAR **"}
            acld.Add(aucv)
            sCurso = CursoActual
            ' Every branch keeps only students without FechaBaja who have a matricula in the
            ' selected course. The centre filter also admits students of the centres in
            ' Comun.idCentros, and the last branch keeps only students in an active,
            ' non-reinforcement class of Comun.idProfesor. The Include paths load the related data
            ' read in the loop below.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    ls = (From a In bd.alumnos Where a.FechaBaja = Nothing And a.matriculas.Any(Function(m) m.cursos.Descripcion = CursoActual) Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList

                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    ls = (From a In bd.alumnos Where (Comun.idCentros.Contains(a.idCentroAcademico) Or a.alumnosclases.Any(Function(x) x.clases.idProfesor = Comun.idProfesor And x.FechaBaja = Nothing And x.ComoRefuerzo = False)) And a.FechaBaja = Nothing And a.matriculas.Any(Function(m) m.cursos.Descripcion = CursoActual) Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList
                Case Else
                    ls = (From a In bd.alumnos Where a.alumnosclases.Any(Function(x) x.clases.idProfesor = Comun.idProfesor And x.FechaBaja = Nothing And x.ComoRefuerzo = False) And a.FechaBaja = Nothing And a.matriculas.Any(Function(m) m.cursos.Descripcion = CursoActual) Order By a.Apellidos, a.Nombre).Include("alumnosclases.clases.cursos").Include("centrosescolares").Include("centrosacademicos").Include("facturas").Include("alumnosclases.clases.nivelestrinity").Include("matriculas.centrosescolares").ToList
            End Select
            Dim ace = (From x In ls Where x.idClaseActual IsNot Nothing).ToList
            ' Every class of the selected course gets a row, even when no student is in it yet.
            Dim l = (From x In bd.clases Where x.idCurso = idCurso Select x).ToList
            For Each uc In l
                Dim v = ObtieneDatosClase(Nothing, uc)
                acld.Add(v)
            Next
            Dim cl As alumnos
            Dim auc4 As AlumnosUltimaClase
            Dim Nuevos As Integer = 0
            For Each cl In ls
                auc4 = New AlumnosUltimaClase
                auc4.Alumno = cl
                ' Observaciones matriculas

                If cl.matriculas.Count > 0 Then
                    ' Latest matricula of the selected course by course start date. Guardar uses its
                    ' idmatricula for new enrolments.
                    Dim mf = CType(cl.matriculas.Where(Function(x) x.cursos.Descripcion = CursoActual).OrderByDescending(Function(x) x.cursos.FechaInicio).First, matriculas)
                    auc4.Curso = mf.cursos.Descripcion
                    auc4.Observaciones = mf.Observaciones
                    auc4.MatriculaActual = mf
                End If
                ' Starts as unassigned; replaced below when the student has an active,
                ' non-reinforcement enrolment under a matricula of this course, taking the latest
                ' by FechaInscripcion.
                auc4.idClaseActual = 0
                auc4.NombreClaseActual = "** SIN ASIGNAR **"
                auc4.ProfesorClaseActual = "** SIN ASIGNAR **"
                Dim ac = cl.alumnosclases.Where(Function(uc) uc.matriculas.cursos.Descripcion = CursoActual And uc.FechaBaja Is Nothing And uc.ComoRefuerzo = False).OrderByDescending(Function(x) x.FechaInscripcion)
                If ac.Count > 0 Then

                    auc4.ClaseActual = ac.First
                    auc4.idClaseActual = ac.First.idClase
                    auc4.ProfesorClaseActual = auc4.ClaseActual.clases.Profesor
                    auc4.NombreClaseActual = auc4.ProfesorClaseActual + " " + auc4.ClaseActual.clases.Descripcion
                    ' The student's class can belong to another course while the enrolment hangs
                    ' off this course's matricula; its row is added so the student row still has a
                    ' parent.
                    If Not l.Any(Function(x) x.idClase = auc4.ClaseActual.idClase) Then
                        l.Add(auc4.ClaseActual.clases)
                        acld.Add(ObtieneDatosClase(Nothing, auc4.ClaseActual.clases))
                    End If

                End If

                ' Previous-year data only exists when the label could be split above.
                If CursoAnterior <> "" Then
                    Dim aca = cl.alumnosclases.Where(Function(uc) uc.matriculas.cursos.CursoAcademico = CursoAnterior And uc.FechaBaja Is Nothing And uc.ComoRefuerzo = False).OrderByDescending(Function(x) x.FechaInscripcion)
                    If aca.Count > 0 Then
                        auc4.ClaseAnterior = aca.First
                        auc4.MatriculaAnterior = auc4.ClaseAnterior.matriculas
                    End If
                End If

                If cl.centrosacademicos IsNot Nothing Then
                    auc4.CentroAcademico = cl.centrosacademicos.Descripcion
                End If
                auc4.Apellidos = cl.Apellidos
                auc4.Nombre = cl.Nombre
                auc4.idAlumno = cl.idAlumno
                auc4.email1 = cl.email1
                auc4.Tlf1 = cl.Tlf1
                auc4.FechaBaja = cl.FechaBaja
                auc4.Direccion = cl.Direccion

                auc4.ImportePendiente = cl.facturas.Where(Function(x) x.ImportePendiente <> 0).Sum(Function(x) x.ImportePendiente)
                If cl.FechaAlta IsNot Nothing Then
                    auc4.AñoAlta = cl.FechaAlta.Value.Year
                End If
                ' Snapshot of the loaded class; Guardar_ItemClick saves only rows where the two
                ' values differ.
                auc4.idClaseOriginal = auc4.idClaseActual
                i = Math.Max(i, acld.Max(Function(x) x.id))

                Dim auci = New AlumnosUltimaClase

                i += 1
                auc4.id = i
                ' Same id on both rows links the gc row to its gc2 row.
                auci.id = i
                auci.Alumno = cl
                ' Observaciones matriculas

                If cl.matriculas.Count > 0 Then
                    ' Unlike the acl row, this takes the latest matricula over all of the
                    ' student's courses, not only the selected one.
                    Dim mf = (From x In cl.matriculas Order By x.cursos.FechaInicio Descending).First
                    auci.Curso = mf.cursos.Descripcion
                    auci.Observaciones = mf.Observaciones
                    auci.MatriculaActual = mf
                End If

                auci.idClaseActual = 0

                ' Student rows in acld keep their names, while class rows and the placeholder
                ' leave them empty. DragDropManagerDestino_DragOver uses this to refuse drops onto
                ' a student.
                auci.NombreClaseActual = ""
                auci.ProfesorClaseActual = ""
                Dim aci = cl.alumnosclases.Where(Function(uc) uc.matriculas.cursos.Descripcion = CursoActual And uc.FechaBaja Is Nothing And uc.ComoRefuerzo = False).OrderByDescending(Function(x) x.FechaInscripcion)
                If aci.Count > 0 Then

                    auci.ClaseActual = aci.First
                    auci.idClaseActual = aci.First.idClase

                End If
                ' Students with no current class are counted into the placeholder's total.
                If aci.Count = 0 Then
                    Nuevos += 1
                End If
                If CursoAnterior <> "" Then
                    Dim aca = cl.alumnosclases.Where(Function(uc) uc.matriculas.cursos.CursoAcademico = CursoAnterior And uc.FechaBaja Is Nothing And uc.ComoRefuerzo = False).OrderByDescending(Function(x) x.FechaInscripcion)
                    If aca.Count > 0 Then
                        auci.ClaseAnterior = aca.First
                        auci.MatriculaAnterior = auci.ClaseAnterior.matriculas
                    End If
                End If
                If cl.centrosacademicos IsNot Nothing Then
                    auci.CentroAcademico = cl.centrosacademicos.Descripcion
                End If
                auci.Apellidos = cl.Apellidos
                auci.Nombre = cl.Nombre
                auci.idAlumno = cl.idAlumno
                auci.email1 = cl.email1
                auci.Tlf1 = cl.Tlf1
                auci.FechaBaja = cl.FechaBaja
                auci.Direccion = cl.Direccion

                auci.ImportePendiente = cl.facturas.Where(Function(x) x.ImportePendiente <> 0).Sum(Function(x) x.ImportePendiente)
                If cl.FechaAlta IsNot Nothing Then
                    auci.AñoAlta = cl.FechaAlta.Value.Year
                End If
                acl.Add(auc4)
                acld.Add(auci)
            Next
            ActualizaDatosClase(0, Nuevos)

            ' If any id appears twice in acld, the first duplicated id is shown in a message box;
            ' loading carries on.
            Dim Nu1 = acld.Count
            Dim Nu2 = acld.GroupBy(Function(x) x.id).Count

            If Nu1 <> Nu2 Then

                Dim p = acld.GroupBy(Function(x) x.id).Where(Function(y) y.Count > 1).First
                MsgBox(p.First.id.ToString)
            End If


            DataContext = acl

            gc.DataContext = acl
            gc.ItemsSource = acl
            gc2.ItemsSource = acld

        Catch ex As Exception
            ' Rethrows with the original stack trace.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Builds or fills a class row for acld: id is the idClase, and idClaseActual stays Nothing, so
    ''' it has no parent. Example label: "P Desc (Nº Alumnos Clase: 12 Libro: L)". Without a
    ''' professor, the first part stays "SIN ASIGNAR".
    ''' </summary>
    Private Function ObtieneDatosClase(auc As AlumnosUltimaClase, cl As clases) As AlumnosUltimaClase
        If auc Is Nothing Then auc = New AlumnosUltimaClase
        With auc
            .id = cl.idClase
            .idClaseActual = Nothing
            .idClaseOriginal = Nothing
            Dim Profesor = "SIN ASIGNAR"
            Dim Clase = "SIN ASIGNAR"
            Dim Libro = "SIN ASIGNAR"
            Dim nClase = "SIN ASIGNAR"
            Clase = cl.Descripcion
            If cl.idLibroTexto IsNot Nothing Then
                Libro = cl.LibroTextoAño
            End If
            If cl.idProfesor IsNot Nothing Then
                Profesor = cl.profesores.Nombre + " " + cl.profesores.Apellidos
            End If
            If cl.idProfesor IsNot Nothing Then
                nClase = cl.Profesor
            End If

            ' The count covers every enrolment in the class without FechaBaja, read from the
            ' loaded alumnosclases.
            .NumeroAlumnos = cl.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing).Count
            .NombreClaseActual = nClase + " " + Clase + " (Nº Alumnos Clase: " + .NumeroAlumnos.ToString + " Libro: " + Libro + ")"

            .ProfesorClaseActual = nClase
        End With
        Return auc
    End Function
    ''' <summary>
    ''' Adds NumeroASumar to the count of the acld row with this id and rebuilds its label. For id 0
    ''' only the placeholder text changes; any other id reloads the class from bd for professor,
    ''' description and book. First throws when no row or class has the id.
    ''' </summary>
    Private Sub ActualizaDatosClase(id As Integer, NumeroASumar As Integer)
        Try
            Dim Aucd = acld.First(Function(x) x.id = id)
            If id = 0 Then
                With Aucd
                    .NumeroAlumnos += NumeroASumar
                    .NombreClaseActual = " * SIN ASIGNAR * (Nº Alumnos Clase: " + .NumeroAlumnos.ToString + ")"
                    .ProfesorClaseActual = " * SIN ASIGNAR *"

                End With

                Exit Sub
            End If
            Dim uc = (From x In bd.clases Where x.idClase = id).First

            With Aucd
                Dim Profesor = "SIN ASIGNAR"
                Dim Clase = "SIN ASIGNAR"
                Dim Libro = "SIN ASIGNAR"

                Clase = uc.Descripcion
                If uc.idLibroTexto IsNot Nothing Then
                    Libro = uc.LibroTextoAño
                End If
                If uc.idProfesor IsNot Nothing Then
                    Profesor = uc.profesores.Nombre + " " + uc.profesores.Apellidos
                End If

                .NumeroAlumnos += NumeroASumar
                .ProfesorClaseActual = uc.Profesor
                .NombreClaseActual = .ProfesorClaseActual + " " + Clase + " (Nº Alumnos Clase: " + .NumeroAlumnos.ToString + " Libro: " + Libro + ")"
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub DragDropManagerDestino_StartDrag(sender As Object, e As DevExpress.Xpf.Grid.DragDrop.TreeListStartDragEventArgs)

    End Sub

    ''' <summary>
    ''' Allows only the drop type that inserts rows into a node. It refuses a target row that has a
    ''' surname or name, which is a student row, so students can land only on class rows or the
    ''' placeholder.
    ''' </summary>
    Private Sub DragDropManagerDestino_DragOver(sender As Object, e As DevExpress.Xpf.Grid.DragDrop.TreeListDragOverEventArgs)
        Try
            Dim t = CType(e.Manager.View, DevExpress.Xpf.Grid.TreeListView)


            Dim n = t.GetNodeByRowHandle(e.HitInfo.RowHandle)
            ' Positions outside any node leave the default drop handling untouched.
            If n Is Nothing OrElse n.Content Is Nothing Then Exit Sub
            Dim uc As AlumnosUltimaClase = n.Content
            Dim Tipo = e.SourceManager.ViewInfo.DropTargetType

            Debug.WriteLine(Tipo.ToString)
            Select Case Tipo

                Case DevExpress.Xpf.Grid.DropTargetType.InsertRowsIntoNode
                    If uc.Apellidos.NothingAVacio <> "" OrElse uc.Nombre.NothingAVacio <> "" Then


                        e.AllowDrop = False
                        e.Handled = True
                    End If
                Case Else
                    e.AllowDrop = False
                    e.Handled = True
            End Select


        Catch ex As Exception
            Debug.WriteLine(ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Moves every dragged student to the target row. The old count goes down by one and the new
    ''' one up by one, so the labels stay in step without a reload.
    ''' </summary>
    Private Sub DragDropManagerDestino_Drop(sender As Object, e As DevExpress.Xpf.Grid.DragDrop.TreeListDropEventArgs)


        Try

            For Each uc As AlumnosUltimaClase In e.DraggedRows
                Dim ucd As AlumnosUltimaClase = e.TargetNode.Content

                ' idClaseActual 0 means the placeholder, so unassigned students lower its count.
                ActualizaDatosClase(uc.idClaseActual, -1)

                ActualizaDatosClase(ucd.id, 1)

                acld.First(Function(x) x.id = uc.id).idClaseActual = ucd.id
                ' Read after the increment above, so the label copied to gc already includes this
                ' student.
                acl.First(Function(x) x.id = uc.id).NombreClaseActual = ucd.NombreClaseActual
                acl.First(Function(x) x.id = uc.id).idClaseActual = ucd.id

            Next
            ' Both grids are refreshed because their rows were changed in place rather than
            ' replaced.
            gc.UnselectAll()
            gc.RefreshData()
            gc2.RefreshData()
            e.Handled = True
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Turns each changed row of acl into alumnosclases changes, commits them all in one
    ''' SaveChanges, then reloads so the saved classes become the new originals. Any failure is only
    ''' shown in a message box.
    ''' </summary>
    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        Try
            Dim a = (From x In acl Where x.idClaseActual <> x.idClaseOriginal).ToList
            ' The current time is taken from the database server, so every change in one save
            ' shares the same timestamp.
            Dim ahora = Comun.AhoraMysql(bd)
            For Each x In a
                If x.idClaseActual Is Nothing OrElse x.idClaseActual = 0 Then
                    ' el alumno debe dejar de estar apuntado, está actualizando una clase a nula


                    Dim uc = (From y In bd.alumnosclases Where y.idalumnoclase = x.ClaseActual.idalumnoclase).First
                    ' Within 30 days of the course start, or before it, the enrolment row is
                    ' deleted; later it is kept and closed. Example: start on day D, saving on
                    ' D+10 deletes, saving on D+40 sets FechaBaja.
                    If uc.clases.cursos.FechaInicio.Value.AddDays(30) > ahora Then
                        bd.DeleteObject(uc)
                    Else
                        uc.FechaBaja = ahora
                    End If
                Else
                    ' A student who had no class either gets an earlier enrolment in the same
                    ' class reopened, by clearing FechaBaja and idCausa, or gets a new one under
                    ' MatriculaActual.
                    If x.idClaseOriginal Is Nothing OrElse x.idClaseOriginal = 0 Then
                        If (From y In bd.alumnosclases Where y.idAlumno = x.idAlumno AndAlso y.idClase = x.idClaseActual).Any Then

                            Dim uc = (From y In bd.alumnosclases Where y.idAlumno = x.idAlumno AndAlso y.idClase = x.idClaseActual).First
                            uc.FechaBaja = Nothing
                            uc.idCausa = Nothing
                        Else
                            Dim ucn = New bdGarlaVan.alumnosclases With {.idAlumno = x.idAlumno, .idClase = x.idClaseActual, .FechaInscripcion = ahora, .idMatricula = x.MatriculaActual.idmatricula}
                            bd.alumnosclases.AddObject(ucn)
                        End If

                    Else

                        Dim acc = (From y In bd.alumnosclases Where y.idalumnoclase = x.ClaseActual.idalumnoclase).First
                        ' Before the course starts, the existing enrolment is moved to the new
                        ' class. After that, the old one is closed and the target class is
                        ' reopened or newly created, as for a student who had no class.
                        If acc.clases.cursos.FechaInicio > ahora Then
                            acc.idClase = x.idClaseActual
                        Else
                            acc.FechaBaja = ahora
                            If (From y In bd.alumnosclases Where y.idAlumno = x.idAlumno AndAlso y.idClase = x.idClaseActual).Any Then
                                Dim uc = (From y In bd.alumnosclases Where y.idAlumno = x.idAlumno AndAlso y.idClase = x.idClaseActual).First
                                uc.FechaBaja = Nothing
                                uc.idCausa = Nothing
                            Else
                                Dim ucn = New bdGarlaVan.alumnosclases With {.idAlumno = x.idAlumno, .idClase = x.idClaseActual, .FechaInscripcion = ahora, .idMatricula = x.MatriculaActual.idmatricula}
                                bd.alumnosclases.AddObject(ucn)
                            End If
                        End If
                    End If
                End If
            Next
            ' Nothing reaches the database until this single call after the loop.
            bd.SaveChanges()
            ObtieneAlumnos()
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try


    End Sub

    Private Sub gc_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles gc.PreviewKeyDown
        ' When the cursor is on the first visible column, it is moved to gcNombreCompleto before
        ' the key is handled.
        If gc.CurrentColumn.VisibleIndex = 0 Then
            gc.CurrentColumn = gcNombreCompleto
        End If
    End Sub
End Class
