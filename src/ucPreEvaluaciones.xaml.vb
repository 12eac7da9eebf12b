' Lists pre-evaluations in a grid for the ApLineas object that drives it through IApLineas. That
' object hands itself over in EstableceApLin and obtains the context from ObtieneContexto, which
' creates bd. Only after that can EstableceDataContext and ObtienePermisos work, since both use
' bd. EstableceDataContext queries pre-evaluations by Comun.TipoFiltrado and the include-all
' checkbox, then binds the list to the grid. Clicking a linked cell raises Enlazar, which opens
' the matching detail control for the row's id.
Imports System.Data.Objects
Imports tsWPF
Imports tsl5.Datos
Imports tsl5.BaseDatos
Imports System.Data.Objects.SqlClient
Imports tsUtilsPDF
Imports DevEx = DevExpress.Xpf.Grid
Imports tsl5
Imports System.ComponentModel
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid
Imports System.Windows
Imports bdGarlaVan

Public Class ucPreEvaluaciones
    Implements IApLineas
    ''' <summary>
    ''' Assigned only in ObtieneContexto, so every query and permission check uses the connection
    ''' created there.
    ''' </summary>
    Dim bd As calnoriaEntities

#Region "Apartado Lineas"
    Private WithEvents ApLineas As ApLineas
    ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Preevaluaciones"
        End Get
    End Property

    Private Sub ApLineas_Enlazar(ByVal Celda As DevEx.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        Dim pre As preevaluaciones
        Dim id As Integer
        ' Acts on the row of the clicked cell.
        pre = Celda.RowData.Row

        ' Field names are lowercased so matching ignores case: "idPreEvaluacion" hits the
        ' "idpreevaluacion" case. Columns not listed open nothing.
        Select Case Celda.Column.FieldName.ToLower()
            Case "clases.descripcion"
                id = pre.idClase
                AbrirUcCL(New ucClase, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "enumeraciones.descripcion", "idpreevaluacion"
                id = pre.idPreEvaluacion
                AbrirUcCL(New ucPreEvaluacion, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "profesor"
                ' The teacher and course ids come through clases, which the Include paths in
                ' EstableceDataContext load together with each row.
                id = pre.clases.idProfesor
                AbrirUcCL(New ucProfesor, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "clases.enumeraciones1.descripcion"
                id = pre.clases.idCurso
                AbrirUcCL(New ucCurso, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
        End Select
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try

            Dim lista As List(Of preevaluaciones)
            ' auk is the reference time for the current-courses filter. A course running from day
            ' 10 to day 20 is kept when auk is day 15 and dropped when it is day 21.
            Dim auk = AhoraMysql(bd)

            ' Case Else handles FILTRAR_POR_SUS_CENTROS and also any other filter value.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    ' IsChecked is a nullable Boolean. When it is Nothing, the If treats it as
                    ' False and only current courses are listed.
                    If cbIncluirTodas.IsChecked Then
                        lista = (From e In bd.preevaluaciones Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    Else
                        lista = (From e In bd.preevaluaciones Where e.clases.cursos.FechaInicio <= auk And e.clases.cursos.FechaFin >= auk Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    End If

                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If cbIncluirTodas.IsChecked Then
                        lista = (From e In bd.preevaluaciones Where e.clases.idProfesor = idProfesor Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    Else
                        lista = (From e In bd.preevaluaciones Where e.clases.idProfesor = idProfesor And e.clases.cursos.FechaInicio <= auk And e.clases.cursos.FechaFin >= auk Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    End If

                Case Else 'FILTRAR_POR_SUS_CENTROS

                    If cbIncluirTodas.IsChecked Then
                        ' A row is kept when its class belongs to one of idCentros or is taught by
                        ' idProfesor.
                        lista = (From e In bd.preevaluaciones Where (idCentros.Contains(e.clases.idCentroAcademico)) Or e.clases.idProfesor = idProfesor Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    Else
                        ' The parentheses group the two Or conditions before the date And. Without
                        ' them, And binds tighter and the course-date limit would apply only to
                        ' the teacher condition.
                        lista = (From e In bd.preevaluaciones Where (idCentros.Contains(e.clases.idCentroAcademico) Or e.clases.idProfesor = idProfesor) And e.clases.cursos.FechaInicio <= auk And e.clases.cursos.FechaFin >= auk Order By e.Fecha Descending Select e) _
                        .Include("clases.centrosacademicos") _
                        .Include("clases.cursos") _
                        .Include("enumeraciones") _
                        .Include("profesores") _
                        .Include("profesores1").ToList()
                    End If
            End Select

            ' DataContext is ByRef, so the caller's variable receives the same list the grid
            ' shows.
            DataContext = lista
            gc.ItemsSource = lista

        Catch ex As Exception
            ' On any failure the message is shown and neither DataContext nor the grid is changed.
            MsgBox(ex.Message)
        End Try
    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "preevaluaciones"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        ' Passing Nothing as the id opens ucPreEvaluacion with no record, for creating a new one.
        AbrirUcCL(New ucPreEvaluacion, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Only the first database listed in dcn is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
        Return bd
    End Function

    Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Checks the "AP.EVALUACIONES" rights for the user held by ApLineas.dsc. It needs both bd
        ' and ApLineas set beforehand.
        Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", ApLineas.dsc.idUsuario)
    End Function
#End Region

    Sub New()
        InitializeComponent()
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Same key that Enlazar uses to open a single pre-evaluation.
        Return "idPreEvaluacion"
    End Function

    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        ' The control's own DataContext property is passed ByRef, so VB copies the new list back
        ' into it after the re-query.
        EstableceDataContext(DataContext)
    End Sub
End Class
