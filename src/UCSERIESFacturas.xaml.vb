' A WPF grid control that lists invoice series for the tsWPF.ApLineas host and opens the
' single-series editor ucSerieFacturas. The host passes itself in through EstableceApLin, builds
' the entity context with ObtieneContexto, then loads rows through EstableceDataContext. The
' include-bajas checkbox reloads the rows through the same method. The row-click handler and Nuevo
' both open the editor in the parent window's document group, passing the row's id or Nothing for
' a new series.
Option Explicit On
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.NavBar
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Localization
Imports System.Data.Objects
Imports System.Linq.Expressions
Imports bdGarlaVan
Imports tsl5.Datos
Imports tsZIP
Imports tsWPF


Public Class ucseriesfacturas
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Set only by ObtieneContexto and read by EstableceDataContext and ObtienePermisos, so
    ''' ObtieneContexto must run before either of them.
    ''' </summary>
    Dim bd As calnoriaEntities

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Series de facturas"
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Enlazar handler attaches as soon as EstableceApLin assigns the
    ''' host.
    ''' </summary>
    Dim WithEvents ApLineas As tsWPF.ApLineas

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Opens the editor on the clicked row.
        Dim id As Integer = Celda.RowData.Row.idSerieFactura
        Dim uc As New ucSerieFacturas
        ' Throws if the control is not hosted in a dxwInicio window.
        Dim wp = CType(Window.GetWindow(Me), dxwInicio)
        ' Passing the row id makes the editor open that existing series, where Nuevo passes
        ' Nothing.
        AbrirUcCL(uc, wp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The query is deferred, so it runs only when the grid enumerates it. Unchecked keeps
            ' only series whose FechaBaja is Nothing.
            Dim sf = If(cbIncluirBajas.IsChecked, (From s In bd.seriesfacturas Select s), (From s In bd.seriesfacturas Where s.FechaBaja Is Nothing Select s))

            ' DataContext is ByRef, so the caller's variable also receives the query.
            DataContext = sf
            gc.ItemsSource = sf
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "seriesfacturas"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucSerieFacturas
        Dim wp = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(uc, wp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Connects only to the first database listed for the client.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.FACTURAS", ApLineas.dsc.idUsuario)
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        ' Reloads with the current filter, replacing the grid's ItemsSource.
        EstableceDataContext(DataContext)
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)

    End Sub

    Public Sub New()
        ' Llamada necesaria para el diseñador.

        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Must match the idSerieFactura field read in the row-click handler.
        Return "idSerieFactura"
    End Function
End Class
