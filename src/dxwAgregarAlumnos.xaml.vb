' Shows a grid of active students that can still be added, each with its latest matching
' enrollment and its current and previous classes. The Loaded handler queries the students, uses
' CumpleFiltros to pick each one's enrollment, and fills NuevosAlumnos, which is bound to the grid
' gc. OnItemClick reloads, shows or hides the filter panel, prints, or exports through the view
' tv. The filter fields and _dcn must be set before the window loads, and the same context bd is
' reused on every reload.
Imports bdGarlaVan
Imports System.Data.Entity
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports GarlaVan.tsWPF
Imports tsl5.Datos
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core
Imports GarlaVan.F
Imports DevExpress.Mvvm.Selectors
Imports DevExpress.Office.History
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.Xpf.Editors

Partial Public Class dxwAgregarAlumnos
    Inherits DXWindow

#Region "Declaraciones"

    ''' <summary>
    ''' Student ids left out of the list. It must be set before loading, because the query calls
    ''' Contains on it.
    ''' </summary>
    Private _AlumnosActuales As List(Of Integer)

    ''' <summary>
    ''' A zero id, a nullable with no value, or an empty text leaves that filter off.
    ''' </summary>
    Private _idCurso As Integer
    Private _idCentroAcademico As Integer
    Private _idCentroEscolar As Integer?
    Private _CursoEscolar As String
    Private _LetraCursoEscolar As String
    Private _dcn As DatosConexionCliente
    Private bd As calnoriaEntities
    Private _FechaReferencia As Date?
    ''' <summary>
    ''' When true, the filter panel is shown even if no filter is active.
    ''' </summary>
    Private _FuerzaMostrarFiltros As Boolean

#End Region

    ''' <summary>
    ''' Lista los alumnos activos que no están ya en AlumnosActuales. Salvo con "Mostrar todos", solo
    ''' los que tienen una matrícula en vigor que cumple los filtros del constructor (curso, centro
    ''' académico, colegio, curso y letra escolar, fecha dentro del curso); esa matrícula es la
    ''' MatriculaActual de la fila. cbIncluirTodos_Checked la vuelve a llamar con Nothing.
    ''' </summary>
    Private Sub dxwAgregarAlumnos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Cargando Datos de Alumnos, por favor espere ...")
            ' Opened only on the first load with the first database of _dcn, then reused by
            ' Restablecer.
            If bd Is Nothing Then bd = bdGarlaVan.Utilidades.NuevaConexion(_dcn.BasesDatos(0), False, False)
            Dim Todos As Boolean = cbIncluirTodos.IsChecked
            ' With all filter fields empty, HayFiltros is False and any open enrollment is
            ' accepted. Setting only _FechaReferencia makes it True.
            Dim HayFiltros = Not Todos AndAlso (_idCurso <> 0 OrElse _idCentroEscolar.HasValue OrElse _CursoEscolar <> "" OrElse _LetraCursoEscolar <> "" OrElse _FechaReferencia.HasValue)
            ' Los filtros solo se muestran cuando hay algo que filtrar, o si el llamador lo fuerza.
            lgFiltros.Visibility = If(_FuerzaMostrarFiltros OrElse _idCentroAcademico <> 0 OrElse HayFiltros OrElse Todos, Visibility.Visible, Visibility.Collapsed)

            Dim q = From a In bd.alumnos Where a.FechaBaja Is Nothing AndAlso Not _AlumnosActuales.Contains(a.idAlumno)
            ' The academic centre is checked on the student, not on the enrollment.
            If Not Todos AndAlso _idCentroAcademico <> 0 Then q = q.Where(Function(a) a.idCentroAcademico = _idCentroAcademico)
            ' The eager Include calls let the loop below read enrollments, classes and the centre
            ' without further queries.
            Dim Alumnos = q.Include("matriculas.cursos").Include("alumnosclases.clases").Include("centrosacademicos").OrderBy(Function(a) a.Apellidos).ThenBy(Function(a) a.Nombre).ToList

            NuevosAlumnos.Clear()
            For Each a In Alumnos
                ' When two open enrollments pass, the one whose course starts later wins.
                Dim m = a.matriculas.Where(Function(x) x.FechaBaja Is Nothing AndAlso (Not HayFiltros OrElse CumpleFiltros(x))).OrderByDescending(Function(x) x.cursos.FechaInicio).FirstOrDefault
                ' Para una clase (idCurso) hace falta la matrícula con la que se inscribe.
                If m Is Nothing AndAlso (HayFiltros OrElse _idCurso <> 0) Then Continue For
                ' Reinforcement inscriptions are left out, and the newest inscription comes first.
                Dim clases = a.alumnosclases.Where(Function(x) x.ComoRefuerzo = False).OrderByDescending(Function(x) x.FechaInscripcion).ToList
                Dim auc As New AlumnosUltimaClase With {.Alumno = a, .idAlumno = a.idAlumno, .Apellidos = a.Apellidos, .Nombre = a.Nombre, .email1 = a.email1, .Tlf1 = a.Tlf1, .Direccion = a.Direccion, .FechaBaja = a.FechaBaja, .MatriculaActual = m, .Seleccionado = False}
                If m IsNot Nothing Then
                    auc.Curso = m.cursos.Descripcion
                    auc.Observaciones = m.Observaciones
                End If
                If a.centrosacademicos IsNot Nothing Then auc.CentroAcademico = a.centrosacademicos.Descripcion
                ' If the newest inscription C is closed and the next one, B, is open, then
                ' ClaseActual is B and ClaseAnterior is C.
                auc.ClaseActual = clases.FirstOrDefault(Function(x) x.FechaBaja Is Nothing)
                auc.ClaseAnterior = clases.FirstOrDefault(Function(x) x IsNot auc.ClaseActual)
                If auc.ClaseActual IsNot Nothing Then
                    auc.idClaseActual = auc.ClaseActual.idClase
                    auc.NombreClaseActual = auc.ClaseActual.clases.Descripcion
                End If
                If auc.ClaseAnterior IsNot Nothing Then auc.MatriculaAnterior = auc.ClaseAnterior.matriculas
                NuevosAlumnos.Add(auc)
            Next
            ' The same collection is cleared and refilled on each load, so RefreshData makes the
            ' grid redraw it.
            gc.ItemsSource = NuevosAlumnos
            gc.RefreshData()
        Catch ex As Exception
            ' The splash is closed before the message box so it does not cover the message. A
            ' failing close is ignored so the original error still shows.
            Try : DXSplashScreen.Close() : Catch : End Try
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Try : DXSplashScreen.Close() : Catch : End Try
        End Try
    End Sub

    Private Function CumpleFiltros(m As matriculas) As Boolean
        ' Each test applies only when its field is set, and the first failing test rejects the
        ' enrollment.
        If _idCurso <> 0 AndAlso Not _idCurso.Equals(m.idCurso) Then Return False
        If _idCentroEscolar.HasValue AndAlso Not _idCentroEscolar.Equals(m.idCentroEstudios) Then Return False
        If _CursoEscolar <> "" AndAlso m.CursoEscolar <> _CursoEscolar Then Return False
        If _LetraCursoEscolar <> "" AndAlso m.LetraCursoEscolar <> _LetraCursoEscolar Then Return False
        ' Both ends are inclusive, so a reference equal to FechaFin passes.
        If _FechaReferencia.HasValue AndAlso Not (m.cursos.FechaInicio <= _FechaReferencia AndAlso _FechaReferencia <= m.cursos.FechaFin) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Botones de la barra; "Añadir alumnos" lo atiende AgregarSeleccionados.
    ''' </summary>
    Private Sub OnItemClick(sender As Object, e As ItemClickEventArgs)
        ' Buttons are matched by their caption text, so changing a caption disables its case here.
        Select Case CStr(e.Item.Content)
            Case "Restablecer"
                ' Reloads with the current checkbox state, reusing the open context.
                dxwAgregarAlumnos_Loaded(Nothing, Nothing)
            Case "Activar panel"
                lgFiltros.Visibility = If(lgFiltros.Visibility = Visibility.Visible, Visibility.Collapsed, Visibility.Visible)
            Case "Imprimir"
                tv.ShowPrintPreview(Me)
            Case "Excel"
                Dim sfd As New Microsoft.Win32.SaveFileDialog With {.Filter = "Fichero Excel | *.xlsx", .DefaultExt = "xlsx", .FileName = "Alumnos.xlsx"}
                ' If the dialog is cancelled, nothing is written.
                If sfd.ShowDialog() Then
                    ' Using closes the file even if the export throws.
                    Using fs = IO.File.Create(sfd.FileName)
                        tv.ExportToXlsx(fs)
                    End Using
                End If
        End Select
    End Sub

End Class
