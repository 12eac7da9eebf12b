' Lists clients in a grid and opens a client's detail view from it, acting as the page that an
' ApLineas host drives through the IApLineas interface. The host must supply its ApLineas through
' EstableceApLin and call ObtieneContexto before EstableceDataContext or ObtienePermisos, because
' both read the context that ObtieneContexto stores. EstableceDataContext fills the grid, and the
' include-withdrawn checkbox handlers re-run it. Cell activations raised by ApLineas either start
' a mail message or open ucCliente for a client.
Imports System.Windows
Imports System.Windows.Controls
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports tsWPF

Public Class ucClientes
    Implements IApLineas

    Private bd As calnoriaEntities
    ''' <summary>
    ''' Supplies the connection data passed to AbrirUcCL and raises the Cargado and Enlazar events
    ''' handled here.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Clientes"
        End Get
    End Property

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

    End Sub

    Private Sub ApLineas_Enlazar(ByVal Celda As EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        ' When Defecto is set, the grid's current row is opened whichever cell raised the event.
        If Defecto Then
            Dim id = CType(gc.CurrentItem, clientes).idCliente
            Dim u = New ucCliente()
            Dim w = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(u, w.grupodoc, Nothing, Me.ApLineas.dcfg, Me.ApLineas.dcn, 0, Me.ApLineas.dsc, Me.ApLineas.OtrosParametros, id, True)
        Else
            ' The column name is lower-cased, so the match ignores the case of the grid's field
            ' names.
            Select Case Celda.Column.FieldName.ToLower
                Case "email1"
                    ' An empty email cell does nothing, and any error from starting the mail
                    ' handler is ignored.
                    If Celda.Value Is Nothing Then Exit Select
                    Dim strMailTo = "mailto:" & Celda.Value.ToString
                    Try
                        System.Diagnostics.Process.Start(strMailTo)
                    Catch
                    End Try

                Case "razonsocial"
                    ' Opens the row that owns the clicked cell, which need not be the grid's
                    ' current item.
                    Dim c = CType(Celda.RowData.Row, clientes)
                    Dim u = New ucCliente()
                    Dim w = CType(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(u, w.grupodoc, Nothing, Me.ApLineas.dcfg, Me.ApLineas.dcn, 0, Me.ApLineas.dsc, Me.ApLineas.OtrosParametros, c.idCliente, True)

            End Select
        End If
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim lista As List(Of clientes)
            ' Any filter mode other than SIN_FILTRO keeps only clients whose idCentroAcademico is
            ' in Comun.idCentros, and both branches sort by RazonSocial.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    lista = bd.clientes.OrderBy(Function(c) c.RazonSocial).ToList
                Case Else
                    lista = bd.clientes.Where(Function(c) Comun.idCentros.Contains(c.idCentroAcademico)).OrderBy(Function(c) c.RazonSocial).ToList
            End Select
            ' Withdrawn clients, those with a FechaBaja, are removed in memory after the query,
            ' and only when the box is exactly unchecked.
            If cbIncluirBajas.IsChecked = False Then
                lista = lista.Where(Function(x) Not x.FechaBaja.HasValue).ToList
            End If
            ' The same list goes back through the ByRef argument and onto the grid.
            DataContext = lista
            CType(gc, tsGridControl).DataContext = lista
            CType(gc, tsGridControl).ItemsSource = lista


        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "clientes"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim u = New ucCliente()
        Dim w = CType(Window.GetWindow(Me), dxwInicio)
        ' Passes Nothing instead of an idCliente, so ucCliente opens with no existing client.
        AbrirUcCL(u, w.grupodoc, Nothing, Me.ApLineas.dcfg, Me.ApLineas.dcn, 0, Me.ApLineas.dsc, Me.ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(ByVal dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.CLIENTES", Me.ApLineas.dsc.idUsuario)
        ' Deletion is always denied here, whatever the stored permissions allow.
        p.Eliminar = False
        Return p
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        ' Reloads using the control's current DataContext, then assigns the returned list back to
        ' it.
        Dim d = Me.DataContext
        EstableceDataContext(d)
        Me.DataContext = d
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        Dim d = Me.DataContext
        EstableceDataContext(d)
        Me.DataContext = d
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idCliente"
    End Function
End Class
