' Lists users who have at least one related profesores entry, using the same IApLineas wiring as
' the other list controls. EstableceApLin and ObtieneContexto must run first, because the other
' members depend on the ApLineas field and the bd context. The query is not materialized, so the
' DataContext and the grid receive a deferred query that runs whenever it is enumerated. New and
' existing rows open a ucUsuario editor through AbrirUcCL, which forwards the host's
' OtrosParametros rather than a fixed string.
Imports System.ComponentModel
Imports System.Windows.Interop
Imports System.Xaml
Imports System.Windows.Markup
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports bd = bdGarlaVan.calnoriaEntities
Imports datos = bdGarlaVan.Datos
Imports tsWPF
Public Class ucUsuarios
Implements IApLineas
Dim bd As bdGarlaVan.calnoriaEntities
Private WithEvents ApLineas As ApLineas

#Region "Propiedades necesarias"
Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
    Get
        Return "Usuarios"
    End Get
End Property
Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
    Dim id As Integer
    ' Read late-bound from the clicked row, so that row object must expose idUsuario.
    id = Celda.RowData.Row.idUsuario
    Dim c = New ucUsuario
    Dim doc As dxwInicio = Window.GetWindow(Me)
    AbrirUcCL(c, doc.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros, id)
End Sub
Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
    Try
        ' For example, a user with two profesores appears in the list, while a user with none is
        ' left out.
        Dim l = (From u In bd.usuarios
                 Where Not u.profesores.Count = 0
                 Select u)
        ' Without ToList the database is queried when the grid enumerates the query, so errors
        ' raised there escape this Try.
        DataContext = l
        gc.ItemsSource = l
    Catch ex As Exception
        MsgBox(ex.Message)
    End Try
End Sub
Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
    Get
        Return "usuarios"
    End Get
End Property
Public Sub Nuevo() Implements IApLineas.Nuevo
    Dim c = New ucUsuario
    Dim doc As dxwInicio = Window.GetWindow(Me)
    ' Same call as the Enlazar handler, but without an id.
    AbrirUcCL(c, doc.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros)
End Sub
Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
    Return gc
End Function
Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
    Me.ApLineas = ApLin
End Sub
Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
    ' Replaces bd with a context on the first listed database, and that context is used by both
    ' loading and permissions.
    bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0))
    Return bd
End Function
Public Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
    Dim Funcionalidad As String
    Funcionalidad = "AP.USUARIOS"
    ' Permissions are checked against the "AP.USUARIOS" key for the host's current user.
    Return Comun.ObtienePermisos(bd, Funcionalidad, ApLineas.dsc.idUsuario)
End Function
Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
    ' This matches the idUsuario member the Enlazar handler reads late-bound.
    Return "idUsuario"
End Function
#End Region
End Class
