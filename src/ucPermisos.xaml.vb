' Lists every row of the permisos table in the grid gc and opens a separate ucPermiso editor for a
' clicked or new permission, implementing IApLineas for the tsWPF lines host. ObtieneContexto sets
' the shared bd context that EstableceDataContext and ObtienePermisos query, so it needs to run
' first. Enlazar and Nuevo make the same Comun.AbrirUcCL call and differ only in passing a
' permission id or Nothing. Deletion is always switched off in the permissions this list returns.
Imports bd = bdGarlaVan.Utilidades
Imports System.Data.Objects
Imports tsWPF
Imports System.Data.Entity

Public Class ucPermisos : Implements IApLineas

    Dim bd As bdGarlaVan.calnoriaEntities

    ''' <summary>
    ''' Declared WithEvents so ApLineas_Enlazar receives the host's Enlazar event once
    ''' EstableceApLin assigns it.
    ''' </summary>
    WithEvents ApLineas As tsWPF.ApLineas

#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Permisos"
        End Get
    End Property
#End Region

#Region "Eventos"
    Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        ' The clicked row is opened.
        Dim IdPermiso As Integer = Celda.RowData.Row.idPermiso
        Dim uc As New ucPermiso()
        ' The control must sit in a dxwInicio window, or CType throws; its grupodoc is passed on
        ' to AbrirUcCL.
        Dim win As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IdPermiso, True)
    End Sub
#End Region

#Region "Sobrecargas"
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            ' The query is deferred: both the caller, through the ByRef DataContext, and the grid
            ' receive it and run it when they enumerate it.
            Dim q = From r In bd.permisos Select r
            DataContext = q
            gc.ItemsSource = q
        Catch ex As Exception
            ' Errors raised while building the query are shown in a message box instead of
            ' propagating.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "permisos"
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Dim uc As New ucPermiso()
        Dim win As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        ' Same call as in Enlazar, but with Nothing in place of a permission id.
        Comun.AbrirUcCL(uc, win.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.PERMISOS", Me.ApLineas.dsc.idUsuario)
        ' Eliminar is forced to False whatever Comun returns for AP.PERMISOS.
        ObtienePermisos.Eliminar = False
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "idPermiso"
    End Function
#End Region

End Class
