' Lists personalized evaluations in a grid for the tsWPF ApLineas host and opens the related
' editors from it. The bd field stays empty until ObtieneContexto runs, and ApLineas until
' EstableceApLin runs, so both must come before EstableceDataContext, ObtienePermisos, Nuevo or
' any cell click. EstableceDataContext picks its query from Comun.TipoFiltrado and the
' cbIncluirTodas checkbox, and toggling that checkbox runs it again. Clicking a linked cell or
' calling Nuevo goes through Comun.AbrirUcCL into the main dxwInicio window.
Imports System.ComponentModel
Imports System.Data.Objects
Imports bdGarlaVan
Imports tsWPF
Imports tsl5.General
Imports tsl5.Datos


Public Class ucEvaluacionesPersonalizadas : Implements IApLineas
    ''' <summary>
    ''' Entity context shared by the list queries and the permission lookup; only ObtieneContexto
    ''' assigns it.
    ''' </summary>
    Private bd As calnoriaEntities
    Private WithEvents ApLineas As tsWPF.ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Evaluaciones Personalizadas"
        End Get
    End Property

    ''' <summary>
    ''' Opens the editor that matches the clicked column, using the keys of that cell's row; clicks
    ''' on any other column do nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        ' The clicked row is used.
        Dim d As evaluacionespersonalizadas = Celda.RowData.Row
        Dim id As Integer
        ' The field name is lowercased, so matching ignores case; the evaluation description and
        ' the idEvaluacion columns both open the same evaluation editor.
        Select Case CType(Celda, DevExpress.Xpf.Grid.GridColumnData).Column.FieldName.ToLower
            Case "clases.descripciondetallada"
                id = d.idClase
                Dim ucCurso As New ucClase
                Dim dxwInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                ' Passing the row's id as the record to open loads that existing record, whereas
                ' Nuevo passes Nothing here.
                Call Comun.AbrirUcCL(ucCurso, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "enumeraciones.descripcion", "idevaluacion"
                id = d.idEvaluacion
                Dim ucCurso As New ucEvaluacionPersonalizada
                Dim dxwInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                Call Comun.AbrirUcCL(ucCurso, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "profesor"
                ' The teacher id is read through the class navigation property, so it is the
                ' teacher of the evaluation's class rather than a field of the evaluation.
                id = d.clases.idProfesor
                Dim ucAlumno As New ucProfesor
                Dim dxwInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                Call Comun.AbrirUcCL(ucAlumno, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
        End Select
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim ListaBD As List(Of evaluacionespersonalizadas)
            ' The cutoff is the database server's current time minus 15 days; if the server reads
            ' day 20 of a month, courses ending on or after day 5 are kept when the checkbox is
            ' clear.
            Dim aox = Comun.AhoraMysql(bd).AddDays(-15)
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    If cbIncluirTodas.IsChecked Then
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Order By e.Fecha Descending).ToList
                    Else
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Where e.clases.cursos.FechaFin >= aox
                                  Order By e.Fecha Descending).ToList
                    End If
                ' Limits the list to evaluations of classes taught by the current teacher.
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If cbIncluirTodas.IsChecked Then
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Where e.clases.idProfesor = Comun.idProfesor
                                  Order By e.Fecha Descending).ToList
                    Else
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Where e.clases.idProfesor = Comun.idProfesor And e.clases.cursos.FechaFin >= aox
                                  Order By e.Fecha Descending).ToList
                    End If

                ' For any other filter type, an evaluation is shown if its class belongs to one of
                ' the user's centres or is taught by the current teacher.
                Case Else
                    If cbIncluirTodas.IsChecked Then
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Where (Comun.idCentros.Contains(e.clases.idCentroAcademico) Or
                                        e.clases.idProfesor = Comun.idProfesor)
                                  Order By e.Fecha Descending).ToList
                    Else
                        ListaBD = (From e In bd.evaluacionespersonalizadas
                                  Where (Comun.idCentros.Contains(e.clases.idCentroAcademico) Or
                                        e.clases.idProfesor = Comun.idProfesor) And
                                        e.clases.cursos.FechaFin >= aox
                                  Order By e.Fecha Descending).ToList
                    End If
            End Select
            ' DataContext is ByRef, so the caller receives the same list that the grid displays.
            DataContext = ListaBD
            gc.ItemsSource = ListaBD
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "evaluacionespersonalizadas"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim ucCurso As New ucEvaluacionPersonalizada
        Dim dxwInicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        Call Comun.AbrirUcCL(ucCurso, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Each call opens a new context on the first database of the connection data and replaces
        ' any earlier one.
        Me.bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Rights are looked up under the "AP.EVALUACIONES" key for the session's user.
        Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", ApLineas.dsc.idUsuario)
    End Function

    Private Sub gc_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData

    End Sub

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idEvaluacion"
    End Function

    ''' <summary>
    ''' Reloads through a local copy and writes it back, so a failed load leaves the control's
    ''' DataContext as it was.
    ''' </summary>
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        Dim obj As Object = DataContext
        EstableceDataContext(obj)
        DataContext = obj
    End Sub

End Class
