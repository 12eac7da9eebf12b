' Lists a teacher's current classes in a DevExpress grid hosted by an ApLineas container, opens a
' class detail view from a row, and prints the chosen or visible classes through a template. The
' host must supply ApLineas through EstableceApLin and the database context through
' ObtieneContexto before the loading, permission and event code runs, since all of it reads bd and
' ApLineas.dsc. Rows are keyed by idClase for opening, selecting and printing.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports tsWPF

Public Class ucClasesProfesor : Implements IApLineas
    Private bd As bdGarlaVan.calnoriaEntities
    Private WithEvents ApLineas As ApLineas
    Private cls As List(Of bdGarlaVan.clases)

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Clases"
        End Get
    End Property

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Select Case Celda.Column.FieldName.ToLower
        End Select
        ' The class id is taken from the row's bound entity, and ucClaseProfesor is then opened
        ' for that one class in the main window's document group.
        Dim idClase As Integer = Celda.RowData.Row.idClase
        Dim uc As New ucClaseProfesor
        ' The hosting window must be a dxwInicio, or this cast fails.
        Dim ventana = CType(System.Windows.Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, ventana.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idClase, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' Classes whose course ended more than 30 days before the database's current time are
            ' left out; for example, a course that ended 29 days ago is listed, and one that ended
            ' 31 days ago is not.
            Dim desde = Comun.AhoraMysql(bd).AddDays(-30)
            ' When the user holds Consultar on PROFESOR-AV, the Or below makes the teacher filter
            ' always true, so the classes of every teacher are listed.
            Dim avisadores = Comun.ObtienePermisos(bd, "PROFESOR-AV", ApLineas.dsc.idUsuario).Consultar
            ' Related rows are eager-loaded so the grid and printing can read them without further
            ' queries; dropped classes (FechaBaja set) are excluded.
            cls = (From c In bd.clases Where (c.idProfesor = Comun.idProfesor Or avisadores) And c.cursos.FechaFin >= desde And
                       c.FechaBaja.HasValue = False
                   Select c Order By c.Descripcion).Include("alumnosclases").Include(Function(x) x.libros).Include(Function(x) x.libros1).Include("nivelestrinity") _
                    .Include("aulas").Include("centrosacademicos").Include("cursos").ToList
            DataContext = cls
            gc.ItemsSource = cls
            Dim plla = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-CLASES", "GRUPLA.CLASES"}, False)
            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = plla
            ' The first template is preselected; with none, the value is left as it was.
            If plla.Count > 0 Then ApLineas.ContenedorL.bePlantilla.EditValue = (From x As Plantilla In plla Select x).First.idPlantilla
        Catch ex As Exception
            ' On any failure the error is only shown, and the grid and DataContext keep their
            ' earlier values.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "clases"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        ObtieneContexto = bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "PROFESORES", ApLineas.dsc.idUsuario)
        ' Whatever the PROFESORES profile allows, this list is kept read-only except for printing.
        p.Nuevos = False
        p.Eliminar = False
        p.Exportar = False
        p.Impresion = True
        p.Modificar = False
        p.Otros = False
        Return p
    End Function

    Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idClase"
    End Function

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        Dim avisadores = Comun.ObtienePermisos(bd, "PROFESOR-AV", ApLineas.dsc.idUsuario).Consultar
        ' The teacher column only matters when other teachers' classes can be listed, so it is
        ' shown just for PROFESOR-AV holders.
        If avisadores Then gcProfesor.Visible = True
    End Sub

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Dim plantillas As System.Data.Objects.ObjectQuery(Of bdGarlaVan.plantillas) = bd.plantillas
        ' OverwriteChanges makes the query reload the template from the database over any copy
        ' already cached in the context.
        plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        ' First throws if the id no longer exists.
        Dim plla = (From x In plantillas Where x.idPlantilla = idPlantilla).First
        Dim cod = plla.enumeraciones.Codigo
        Dim ClasesAImprimir = ObtieneDataSource()
        ' The template's enumeration code picks the output path; any other code prints nothing.
        Select Case cod
            Case "GRUPLA.AV-CLASES"
                Informes.ImprimeInforme(plla, ClasesAImprimir)
            Case "GRUPLA.CLASES"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plla, CombinacionCorrespondencia.Utilidades.ObtieneCCClases(ClasesAImprimir), False)
        End Select

    End Sub

    Private Function ObtieneDataSource() As List(Of bdGarlaVan.clases)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            ' In selection mode the grid's DataContext must be a List(Of clases), or DirectCast
            ' throws.
            Dim sel = DirectCast(gc.DataContext, List(Of bdGarlaVan.clases))
            Dim ids = (From c In sel.ToList Where ApLineas.ElementosSeleccionados.GetIsSelected(c.idClase) Select c.idClase).ToList
            If ids.Count = 0 Then Throw New Exception("Marque primero las clases que quiere imprimir (Columna Seleccionar)")
            ' Rows are fetched again by id, so their order comes from the database, not the grid.
            Return (From x In bd.clases Where ids.Contains(x.idClase)).ToList
        Else
            Dim ids As New List(Of Integer)
            ' VisibleRowCount counts group rows too: with two groups and only one expanded holding
            ' three classes, it is 5 and yields 3 ids, so rows inside collapsed groups are not
            ' printed.
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim rowHandle As Integer = CType(gc, GridControl).GetRowHandleByVisibleIndex(i)
                If CType(gc, GridControl).IsGroupRowHandle(rowHandle) = False Then
                    Dim c = CType(gc.GetRow(rowHandle), bdGarlaVan.clases)
                    ids.Add(c.idClase)
                End If
            Next
            If ids.Count = 0 Then Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            Return (From x In bd.clases Where ids.Contains(x.idClase)).ToList
        End If
    End Function

End Class
