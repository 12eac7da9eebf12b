' Lists albaranestrabajo records inside a host ApLineas screen through IApLineas, so the host must
' call EstableceApLin and ObtieneContexto before EstableceDataContext, ObtienePermisos or printing
' use ApLineas and bd. EstableceDataContext loads the rows, filtered by academic centre and
' invoiced state, and fills the template picker. Linked cells and the view command open detail
' screens through AbrirUcCL, keyed by the current row. Printing gathers ids from either the
' checked rows or the visible grid rows, reloads those records from bd and hands them to the
' engine matching the template's type code.
Imports System.Windows
Imports System.Data.Objects.SqlClient
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data.Filtering
Imports tsWPF
Imports bdGarlaVan

Partial Public Class ucAlbaranesTrabajo
    Implements IApLineas
    ''' <summary>
    ''' Context created by ObtieneContexto; every query in this class goes through it, so it is
    ''' Nothing until the host has called that method.
    ''' </summary>
    Private bd As m3academiaEntities

#Region " IApLineas "
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Albaranes Trabajo"
        End Get
    End Property

    ''' <summary>
    ''' Assigned in EstableceApLin; WithEvents binds the Enlazar and ImprimirPlantilla handlers to
    ''' whichever host instance is set.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas

    ''' <summary>
    ''' The lowercased field name picks the detail screen, opened for the grid's current row; other
    ''' fields do nothing, and Defecto is not consulted.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Select Case Celda.Column.FieldName.ToLower()
            Case "idalbaran"
                Dim idAlbaran As Integer = CType(gc.CurrentItem, albaranestrabajo).idAlbaran
                Dim uc As New ucAlbaranTrabajo
                Dim win As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idAlbaran, True)
            Case "profesor"
                ' Value throws when the row has no idProfesor; the same holds for idCliente below.
                Dim idProfesor As Integer = CType(gc.CurrentItem, albaranestrabajo).idProfesor.Value
                Dim uc As New ucProfesor
                Dim win As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idProfesor, True)
            Case "clientes.razonsocial"
                Dim idCliente As Integer = CType(gc.CurrentItem, albaranestrabajo).idCliente.Value
                Dim uc As New ucCliente
                Dim win As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idCliente, True)
        End Select
    End Sub

    ''' <summary>
    ''' Rows count as invoiced when they have any detallesfacturas; unless cbIncluirTodas is
    ''' checked, those rows are left out. Any TipoFiltrado other than SIN_FILTRO keeps only clients
    ''' whose idCentroAcademico is in idCentros and sorts by idAlbaran descending; the unfiltered
    ''' branch sets no order. On an exception the message is shown and the grid keeps its previous
    ''' source.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim Ahora As Date = AhoraMysql(bd)
            Dim albaranestrabajos As List(Of albaranestrabajo)
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
                        albaranestrabajos = (From a In bd.albaranestrabajo Select a).ToList
                    Else
                        albaranestrabajos = (From a In bd.albaranestrabajo
                                             Where a.detallesfacturas.Count = 0
                                             Select a).ToList
                    End If
                Case Else
                    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
                        albaranestrabajos = (From a In bd.albaranestrabajo
                                             Where idCentros.Contains(a.clientes.idCentroAcademico)
                                             Select a Order By a.idAlbaran Descending).ToList
                    Else
                        albaranestrabajos = (From a In bd.albaranestrabajo
                                             Where idCentros.Contains(a.clientes.idCentroAcademico) And a.detallesfacturas.Count = 0
                                             Select a Order By a.idAlbaran Descending).ToList
                    End If
            End Select

            ' Only templates of the two type codes that ApLineas_ImprimirPlantilla dispatches on
            ' are offered, and the first one is preselected when any exist.
            Dim ps = ObtienePlantillas(bd, {"GRUPLA.ALBARANES", "GRUPLA.AV-ALBARANES"}, False)
            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = ps
            If ps.Count > 0 Then ApLineas.ContenedorL.bePlantilla.EditValue = ps.First.idPlantilla

            ' DataContext is ByRef, so the caller's variable also receives the list;
            ' ObtieneDataSource later casts gc.DataContext back to List(Of albaranestrabajo).
            DataContext = albaranestrabajos
            gc.ItemsSource = albaranestrabajos
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "albaranestrabajo"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucAlbaranTrabajo
        Dim win As dxwInicio = Window.GetWindow(Me)
        AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Always opens the first database of the connection data and replaces any earlier bd.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Eliminar is forced off after reading stored permissions, so deleting is never offered on
        ' this list.
        Dim res = Comun.ObtienePermisos(bd, "AP.ALBARANESTRABAJO", ApLineas.dsc.idUsuario)
        res.Eliminar = False
        Return res
    End Function

    Private Sub gc_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData
        If e.IsGetData Then
        End If
    End Sub

#End Region

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        gc.View.Tag = New DevExpress.Mvvm.DelegateCommand(Of Object)(AddressOf Seleccionar)
    End Sub
    ''' <summary>
    ''' Only the profesor column opens a screen; descripcion is matched but does nothing.
    ''' </summary>
    Private Sub Seleccionar(celda As EditGridCellData)
        Select Case celda.Column.FieldName.ToLower()
            Case "profesor"
                Dim uc As New ucProfesor
                Dim cl As albaranestrabajo = celda.RowData.Row
                Dim win As dxwInicio = Window.GetWindow(Me)
                AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, cl.idProfesor.Value, True)
            Case "descripcion"
        End Select
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idAlbaran"
    End Function

    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        ' Reloads at once so the checkbox takes effect; passing the control's DataContext property
        ' ByRef writes the new list back to it.
        EstableceDataContext(DataContext, False)
    End Sub

    ''' <summary>
    ''' OverwriteChanges makes the template query replace cached entity values with database values.
    ''' The Codigo of its enumeraciones selects the engine, and any other code prints nothing.
    ''' </summary>
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Dim consulta As ObjectQuery(Of plantillas) = bd.plantillas
        consulta.MergeOption = MergeOption.OverwriteChanges
        Dim plant = (From x In consulta Where x.idPlantilla = idPlantilla).First
        Dim Tipo = plant.enumeraciones.Codigo
        Dim dataSource = ObtieneDataSource()
        Select Case Tipo
            Case "GRUPLA.AV-ALBARANES"
                Informes.ImprimeInforme(plant, dataSource)
            Case "GRUPLA.ALBARANES"
#Disable Warning BC42016 ' Conversión de tipo 'List(Of albaranestrabajo)' a 'Object' implícita.
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plant, CombinacionCorrespondencia.Utilidades.ObtieneCCAlbaranes(dataSource), False)
#Enable Warning BC42016 ' Conversión de tipo 'List(Of albaranestrabajo)' a 'Object' implícita.
        End Select
    End Sub

    ''' <summary>
    ''' Throws with a user message when no ids are found, so callers get no empty list.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of albaranestrabajo)

        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim idAl As List(Of Integer)
            ' In select mode only ids marked in ElementosSeleccionados among the loaded rows are
            ' kept.
            idAl = CType(gc.DataContext, List(Of albaranestrabajo)).ToList().
                Where(Function(a) ApLineas.ElementosSeleccionados.GetIsSelected(a.idAlbaran)).
                Select(Function(a) a.idAlbaran).ToList()

            If idAl.Count = 0 Then Throw New Exception("Marque primero los albaranes que quiere imprimir (Columna Seleccionar)")
            ' The records are queried again from bd by id, so the result comes from bd rather than
            ' being the grid's row objects.
            Dim res = (From a In bd.albaranestrabajo
                       Where idAl.Contains(a.idAlbaran)
                       Select a).ToList
            Return res
        Else
            Dim idAl As New List(Of Integer)
            ' Walks visible indexes only, skipping group rows, so rows inside collapsed groups are
            ' never printed. Example: two groups, one expanded with 3 rows, give VisibleRowCount 5
            ' and yield 3 ids.
            For row As Integer = 0 To gc.VisibleRowCount - 1
                Dim rowHandle As Integer = gc.GetRowHandleByVisibleIndex(row)
                If ((Not gc.IsGroupRowHandle(rowHandle))) Then
                    Dim al As albaranestrabajo = gc.GetRow(rowHandle)
                    idAl.Add(al.idAlbaran)
                End If
            Next

            If idAl.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If

            ' Like select mode, the query is a plain Contains on the ids, so the grid's sort order
            ' is not passed to the result.
            Dim res = (From a In bd.albaranestrabajo
                       Where idAl.Contains(a.idAlbaran)
                       Select a).ToList
            Return res
        End If
    End Function

End Class
