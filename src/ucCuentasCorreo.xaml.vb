' Lists every email account in a grid and plugs into an ApLineas host through IApLineas. The host
' must call EstableceApLin and ObtieneContexto first, because loading, permissions, Nuevo and the
' Enlazar handler all read the ApLineas field or the bd context those calls set. Loading copies
' every cuentascorreo row into a list, which becomes both the caller's DataContext and the grid's
' source. Nuevo and the Enlazar handler both open a ucCuentaCorreo through AbrirUcCL with the
' host's connection data and "NOMAYUSCULIZAR", and only the handler also passes the row id.
Imports System.ComponentModel
Imports System.Windows.Interop
Imports System.Xaml
Imports System.Windows.Markup
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports bd = bdGarlaVan.calnoriaEntities
Imports datos = bdGarlaVan.Datos
Imports tsWPF
Public Class ucCuentasCorreo
Implements IApLineas
Dim bd As bdGarlaVan.calnoriaEntities
Private WithEvents ApLineas As ApLineas

#Region "Propiedades necesarias"
Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
    Get
        Return "Cuentas de Correo"
    End Get
End Property
Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
    Dim id As Integer
    ' The clicked row is opened, identified by its idCuenta.
    id = CType(Celda.RowData.Row, bdGarlaVan.cuentascorreo).idCuenta
    Dim c = New ucCuentaCorreo
    ' The hosting window must be a dxwInicio, because its grupodoc is passed as the group the
    ' editor opens in.
    Dim doc As dxwInicio = Window.GetWindow(Me)
    AbrirUcCL(c, doc.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, "NOMAYUSCULIZAR", id)
End Sub
Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
    Try
        ' ToList runs the query here, so database errors are caught below and the grid holds a
        ' snapshot until the next load.
        Dim l = (From c In bd.cuentascorreo Select c).ToList()
        DataContext = l
        gc.ItemsSource = l
    Catch ex As Exception
        ' On failure the message is shown and DataContext and the grid keep their previous values.
        MsgBox(ex.Message)
    End Try
End Sub
Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
    Get
        Return "cuentascorreo"
    End Get
End Property
Public Sub Nuevo() Implements IApLineas.Nuevo
    Dim c = New ucCuentaCorreo
    Dim doc As dxwInicio = Window.GetWindow(Me)
    AbrirUcCL(c, doc.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, "NOMAYUSCULIZAR")
End Sub
Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
    Return gc
End Function
Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
    Me.ApLineas = ApLin
End Sub
Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
    ' Only the first database in the connection data is used, and the context replaces any earlier
    ' bd for every later member.
    bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0))
    Return bd
End Function
Public Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
    Dim Funcionalidad As String
    Funcionalidad = "AP.CUENTASCORREO"
    ' Permissions are looked up for this control's functionality key and the host's current user.
    Return Comun.ObtienePermisos(bd, Funcionalidad, ApLineas.dsc.idUsuario)
End Function
Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
    ' This is the same key the Enlazar handler reads from the clicked row.
    Return "idCuenta"
End Function
#End Region
End Class
