' Lists notice records (avisos) in a grid inside a host driven by an ApLineas object, which
' supplies the connection, configuration and user data. ObtieneContexto creates the database
' context kept in bd. EstableceDataContext and ObtienePermisos both read through bd. Creating and
' editing both open a ucAviso editor through AbrirUcCL, and editing passes the selected row's
' idAviso. The checkbox handlers reload the list.
Imports System.Data.Objects
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports tsl5.Datos
Imports tsWPF
Imports bdGarlaVan

Public Class ucAvisos
    Implements IApLineas

    ''' <summary>
    ''' Set only by ObtieneContexto, so it must run before any query or permission lookup.
    ''' </summary>
    Private bd As m3academiaEntities
    ''' <summary>
    ''' Declared WithEvents so its Enlazar event reaches the handler below; assigned by
    ''' EstableceApLin.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Requires a current grid row; its key makes the editor open that notice.
        Dim idAviso = CType(gc.CurrentItem, avisos).idAviso
        Dim uc As New ucAviso
        ' The hosting window must be a dxwInicio, since its grupodoc receives the editor.
        Dim dxw = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(uc, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idAviso, True)
    End Sub
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim cga As List(Of avisos)
                ' When unchecked, only notices already due at the moment of the query are listed;
                ' each toggle reruns the query against the current time.
                If Not cbIncluirTodos.IsChecked.GetValueOrDefault() Then
                    cga = (From x In bd.avisos Where x.FechaProgramada <= Now).ToList
                Else
                    cga = (From x In bd.avisos).ToList
                End If
                ' Assigned to the ByRef parameter and the grid alike; on an exception the grid
                ' keeps its previous rows.
                DataContext = cga
                gc.DataContext = cga
                gc.ItemsSource = cga
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As Windows.RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub
    Public ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
        Get
            Return "avisos"
        End Get
    End Property
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucAviso
        Dim dxw = CType(Window.GetWindow(Me), dxwInicio)
        ' Passing Nothing where Enlazar passes idAviso opens the editor on a new notice.
        AbrirUcCL(uc, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "avisos"
        End Get
    End Property
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Only the first database listed in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim prm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        ' Deleting is turned off whatever the shared lookup returns.
        prm.Eliminar = False
        Return prm
    End Function
    Private Sub cbIncluirBajas_Checked(sender As Object, e As Windows.RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub
    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As Windows.RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Matches the idAviso key that Enlazar reads from the selected row.
        Return "idAviso"
    End Function
End Class
