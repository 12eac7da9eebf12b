' Shows products in a grid and plugs into an ApLineas host through IApLineas, and runs batch jobs
' that rebuild stock figures. The host must call EstableceApLin and ObtieneContexto first, because
' bd and ApLineas are used by EstableceDataContext, ObtienePermisos and every action.
' EstableceDataContext loads products with their stocks and lists the actions offered.
' EjecutarAccion works on movements and invoice lines through bd and saves once at the end of each
' case. Opening a row or creating a product hands off to ucProducto through AbrirUcCL.
Imports System.Data.Entity
Imports tsWPF
Imports bdGarlaVan

Public Class ucProductos
    Implements IApLineas

    ''' <summary>
    ''' Shared entity context for all queries and saves here; it is Nothing until ObtieneContexto
    ''' runs.
    ''' </summary>
    Dim bd As calnoriaEntities
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Productos"
        End Get
    End Property

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever instance EstableceApLin assigns.
    ''' </summary>
    Dim WithEvents ApLineas As ApLineas
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                ' Products, movements, invoice lines, centers and stocks are all loaded into
                ' memory up front, so the nested loops below filter lists instead of querying per
                ' product and center.
                Dim lista = bd.productos.Where(Function(x) x.enumeraciones.Codigo = "FAMPRO.LIBROS" Or x.enumeraciones.Codigo = "FAMPRO.SOLOSTOCKS").ToList
                Dim movimientosProducto = bd.movimientosproductos.ToList
                ' Invoice lines count as outgoing units, attributed to the center stored on their
                ' invoice.
                Dim lineasFactura = (From x In bd.detallesfacturas
                                        Select New With {.idProducto = x.idProducto, .idCentroAcademico = x.facturas.idCentroAcademico, .Cantidad = x.Cantidad}).ToList
                Dim adas = 0
                Dim cas = bd.centrosacademicos.ToList
                Dim stocks = bd.stocks.ToList
                For Each producto In lista
                    adas += 1
                    For Each ca In cas
                        ' Stock per product and center is all movement quantities minus all
                        ' invoiced quantities; for example, movements 10 and -3 and 4 invoiced
                        ' give 10 - 3 - 4 = 3.
                        Dim Entradas = movimientosProducto.Where(Function(x) x.idProducto = producto.idProducto AndAlso x.idCentroAcademico = ca.idCentroAcademico).Sum(Function(x) x.Cantidad)
                        Dim Salidas = lineasFactura.Where(Function(x) x.idProducto = producto.idProducto AndAlso x.idCentroAcademico = ca.idCentroAcademico).Sum(Function(x) x.Cantidad)
                        Dim STOCKREAL = Entradas - Salidas

                        Dim stock = stocks.FirstOrDefault(Function(x) x.idProducto = producto.idProducto AndAlso x.idCentroAcademico = ca.idCentroAcademico)
                        ' A stock row is created only for a nonzero result, while an existing row
                        ' is overwritten even with zero or a negative value.
                        If stock Is Nothing AndAlso Not STOCKREAL = 0 Then
                            stock = New stocks
                            stock.idCentroAcademico = ca.idCentroAcademico
                            stock.idProducto = producto.idProducto
                            bd.stocks.AddObject(stock)
                        End If
                        If Not stock Is Nothing Then stock.Unidades = STOCKREAL
                    Next
                    ' The product total ignores centers, so it also counts movements and invoice
                    ' lines whose center is not among the loaded centers or is empty.
                    producto.TotalStocks = movimientosProducto.Where(Function(x) x.idProducto = producto.idProducto).Sum(Function(x) x.Cantidad) - lineasFactura.Where(Function(x) x.idProducto = producto.idProducto).Sum(Function(x) x.Cantidad)
                Next
                bd.SaveChanges()
            Case 2
                ' Books only: units recorded at every center other than 1 are booked as one
                ' outgoing movement at center 1, so 5 at center 2 plus 3 at center 3 gives -8 at
                ' center 1.
                Dim lista = bd.productos.Where(Function(x) x.enumeraciones.Codigo = "FAMPRO.LIBROS").ToList
                For Each producto In lista
                    Dim cantidad As Integer = 0
                    ' The Any check keeps Sum from running on an empty set, leaving cantidad at 0.
                    If bd.movimientosproductos.Any(Function(x) x.idProducto = producto.idProducto AndAlso x.idCentroAcademico <> 1) Then
                        cantidad = bd.movimientosproductos.Where(Function(x) x.idProducto = producto.idProducto AndAlso x.idCentroAcademico <> 1).Sum(Function(x) x.Cantidad)
                    End If
                    ' Zero or negative totals create no movement.
                    If cantidad > 0 Then
                        Dim mov As New movimientosproductos
                        mov.idCentroAcademico = 1
                        mov.idProducto = producto.idProducto
                        mov.Descripcion = "Salida a otras Centros Académicos"
                        mov.Fecha = Now
                        mov.Cantidad = cantidad * -1
                        bd.movimientosproductos.AddObject(mov)
                    End If
                Next
                bd.SaveChanges()
            Case 3
                ' Carga todo el Stock anterior a 9/2016, priemro volcamos los libros que tengan Alumnos a su CentroAcademico Correcto
                For Each factura In bd.facturas.Where(Function(x) x.idCentroAcademico.HasValue = False AndAlso x.idAlumno.HasValue).ToList
                    ' Saving before the queries below matters, because those queries run against
                    ' the database and would not see unsaved centers.
                    factura.idCentroAcademico = factura.alumnos.idCentroAcademico
                Next
                bd.SaveChanges()

                Dim libros = bd.productos.Where(Function(x) x.enumeraciones.Codigo = "FAMPRO.LIBROS").ToList
                Dim cas = bd.centrosacademicos.ToList
                ' The VB date literal is month/day/year, so this is September 1, 2016.
                Dim f As Date = #9/1/2016#

                For Each producto In libros
                    For Each ca In cas
                        Dim unidades As Integer = 0

                        ' Units invoiced before the cutoff for this book and center are added back
                        ' as a positive entry movement.
                        If bd.detallesfacturas.Any(Function(X) X.facturas.idCentroAcademico = ca.idCentroAcademico AndAlso X.idProducto = producto.idProducto AndAlso X.facturas.FechaEmision.Value < f) Then
                            unidades = bd.detallesfacturas.Where(Function(X) X.facturas.idCentroAcademico = ca.idCentroAcademico AndAlso X.idProducto = producto.idProducto AndAlso X.facturas.FechaEmision.Value < f).Sum(Function(X) X.Cantidad)
                        End If
                        If unidades > 0 Then
                            Dim stock As New movimientosproductos
                            stock.idCentroAcademico = ca.idCentroAcademico
                            stock.idProducto = producto.idProducto
                            stock.Descripcion = "Stock años anteriores al 2.016"
                            stock.Fecha = Now
                            stock.Cantidad = unidades
                            bd.movimientosproductos.AddObject(stock)
                        End If
                    Next
                Next
                bd.SaveChanges()
        End Select
    End Sub

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Expects a selected row; the product id opens the detail view on that product.
        Dim producto As Integer = CType(gc.CurrentItem, productos).idProducto
        Dim uc As New ucProducto
        Dim w As dxwInicio = Window.GetWindow(Me)
        ' Same call as Nuevo except that the product id is passed instead of Nothing.
        AbrirUcCL(uc, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, producto, True)
    End Sub

    ''' <summary>
    ''' DataContext is ByRef, so the caller's variable receives the loaded list.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim lista As List(Of productos)
            ' Unchecked, products with a FechaBaja are left out; both branches sort by Descripcion
            ' and load stocks eagerly.
            If cbIncluirTodos.IsChecked Then
                lista = bd.productos.OrderBy(Function(p) p.Descripcion).Include(Function(x) x.stocks).ToList
            Else
                lista = bd.productos.Where(Function(p) Not p.FechaBaja.HasValue).OrderBy(Function(p) p.Descripcion).Include(Function(x) x.stocks).ToList
            End If
            DataContext = lista
            gc.DataContext = lista
            gc.ItemsSource = lista
            Dim lacciones As New List(Of Accion)

            lacciones.Add(New Accion With {.idAccion = 1, .Descripcion = "CORRIGE STOKS LIBROS"})

            ' The action list offered to the host toolbar; its first entry is preselected.
            ApLineas.ContenedorL.cbAcciones.ItemsSource = lacciones
            ApLineas.ContenedorL.beAcciones.EditValue = lacciones.First.idAccion

        Catch ex As Exception
            ' Load errors are shown in a message box instead of being rethrown.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
        ' Passing Me.DataContext ByRef writes the new list back into the control's DataContext.
        EstableceDataContext(Me.DataContext)
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "productos"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucProducto
        Dim w As dxwInicio = Window.GetWindow(Me)
        AbrirUcCL(uc, w.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Each call builds a fresh context and replaces bd, so entities loaded earlier belong to
        ' the old context.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), True, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim permisosUsuario As Permisos = Comun.ObtienePermisos(bd, "AP.PRODUCTOS", ApLineas.dsc.idUsuario)
        ' Delete is always turned off, whatever the stored permissions allow.
        permisosUsuario.Eliminar = False
        Return permisosUsuario
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(Me.DataContext)
    End Sub
    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(Me.DataContext)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Must match the key property of productos used by the host.
        Return "idProducto"
    End Function
End Class
