' Shows and records the cash movements of one cash box (caja). Receipts paid into it, refunds of
' those receipts and manual records from movimientoscaja are merged into one list of Movimientos
' rows for the grid gc. The host set through EstableceApLin and the context made by
' ObtieneContexto are used by EstableceDataContext, which fills the combos and only then sets
' DatosCargados, so ObtieneMovimientos starts returning rows. Every change of caja, date range or
' the pending-only box reloads the grid through ObtieneMovimientos, which also recomputes the
' balance and the income and expense totals. btAnnadir_Click writes expenses, incomes, transfers
' between cajas or a closing (CIERRE) that stamps every unclosed item and opens the next period
' with the carried balance.
Imports bdGarlaVan
Imports tsl5
Imports tsWPF
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraReports.UI
Imports bdGarlaVan.Utilidades
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Docking
Imports System.Windows
Imports DevExpress.Data

Public Class ucMovimientosCaja
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Entity context created by ObtieneContexto and used for every read in this control;
    ''' btAnnadir_Click writes through its own short-lived context instead.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

#Region "Interface"

    ''' <summary>
    ''' Host of this control, set through EstableceApLin; it supplies the user (dsc.idUsuario), the
    ''' connection data (dcn) and the parameters passed on when an invoice is opened, and it raises
    ''' Cargado and Enlazar.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas


    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Movimientos de Caja"
        End Get
    End Property

    ''' <summary>
    ''' Once the host has loaded, gives the grid a one-item context menu that prints a closing
    ''' movement; _tsgc_Opened enables or disables that item for the current row each time the menu
    ''' opens.
    ''' </summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        Dim cm As New System.Windows.Controls.ContextMenu
        Dim opcion As System.Windows.Controls.MenuItem
        opcion = New System.Windows.Controls.MenuItem
        opcion.Tag = "MI_ELIMINA"
        opcion.Header = "Imprime Movimento de Cierre"
        AddHandler opcion.Click, AddressOf _ImprimeMovimientoCierre
        cm.Items.Add(opcion)

        gc.ContextMenu = cm
        AddHandler gc.ContextMenu.Opened, AddressOf _tsgc_Opened
    End Sub
    ''' <summary>
    ''' Enables the menu items only when the grid's current row is a Movimientos whose Tipo text
    ''' equals "CIERRE"; with no current row all items are disabled. Any exception, such as a failed
    ''' cast, is swallowed and leaves the items as they were.
    ''' </summary>
    Private Sub _tsgc_Opened(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim o As Object
            o = DirectCast(DirectCast(sender, System.Windows.Controls.ContextMenu).PlacementTarget, tsGridControl).CurrentItem
            If o Is Nothing Then
                For Each opt In DirectCast(sender, System.Windows.Controls.ContextMenu).Items
                    opt.isenabled = False
                Next
            Else
                Dim mov As Movimientos
                mov = o
                Dim menu As System.Windows.Controls.ItemCollection
                menu = DirectCast(sender, System.Windows.Controls.ContextMenu).Items
                If (mov.Tipo = "CIERRE") Then
                    For Each opt In menu
                        opt.isenabled = True
                    Next
                Else
                    For Each opt In menu
                        opt.isenabled = False
                    Next
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the host follows the link of a grid cell. Only rows built from receipts or refunds
    ''' carry NumeroRecibo, so only they open a ucFactura, loaded with the idFactura of that
    ''' receipt; rows from manual movements do nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        Dim bmp As Movimientos = CType(Celda.RowData.Row, Movimientos)
        Dim uc = New ucFactura

        'Abre ventana. Antes se hacía en el padre
        Dim dxwPadre As dxwInicio = Window.GetWindow(Me)
        If bmp.NumeroRecibo.HasValue Then
            'Buscar factura que corresponde a ese recibo
            Comun.AbrirUcCL(uc, dxwPadre.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, bd.recibos.First(Function(x) (x.idrecibo = bmp.NumeroRecibo)).idFactura, True)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Loads the cajas the user may use, picks the default one, fills the type, destination and
    ''' academic-centre combos and loads the grid. DatosCargados is set only after cbCaja.EditValue
    ''' is assigned, so the reload fired by that assignment returns Nothing and the real load
    ''' happens once, further down. Errors are shown in a message box, and the host's DataContext is
    ''' then left unchanged.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try

            Dim listado As List(Of bdGarlaVan.cajas)
            ' Only cajas without FechaBaja are candidates, ordered by Descripcion.
            listado = (From c In bd.cajas Where c.FechaBaja Is Nothing
                       Order By c.Descripcion).ToList

            'filtro cajas segun permiso del usuario
            For i As Integer = listado.Count - 1 To 0 Step -1
                ' Walking the list backwards lets Remove drop an entry without shifting the ones
                ' still to be checked; a caja stays only if the user's permission for its
                ' idPermiso grants Otros.
                Dim permisos = Comun.ObtienePermisos(bd, listado(i).idPermiso, ApLineas.dsc.idUsuario)
                If Not permisos.Otros Then
                    listado.Remove(listado(i))
                End If
            Next

            If listado.Count > 0 Then

                'Averiguar caja predeterminada
                If Not Comun.idCajaPredeterminada.HasValue Then
                    ' With no default yet, one is stored only when exactly one caja is left; with
                    ' several, the first is selected below without being stored as the default.
                    If listado.Count = 1 Then
                        Comun.idCajaPredeterminada = listado.First.idCaja
                    End If
                Else
                    ' A stored default that the user can no longer see is replaced by the first
                    ' visible caja.
                    If listado.Where(Function(c) c.idCaja = Comun.idCajaPredeterminada).Count = 0 Then
                        Comun.idCajaPredeterminada = listado.First.idCaja
                    End If
                End If

                Dim cajaPredeterminada = (From cc In bd.cajas Select cc Where cc.idCaja = Comun.idCajaPredeterminada).First

            End If
            cbCaja.ItemsSource = listado

            ' Transfers may only target cajas whose type is not the TIPCAJ.TPV enumeration, so the
            ' destination combo gets a filtered view of the same list.
            Dim tpv = bd.enumeraciones.First(Function(x) x.Codigo = "TIPCAJ.TPV").idEnumeracion
            cbCajaDestino.ItemsSource = listado.Where(Function(x) x.idTipo <> tpv)

            ' Ids of the cajas the user may see.
            ListadoCajas = listado.Select(Function(c) c.idCaja).ToList

            'Seleccionamos la caja predeterminada
            If Not Comun.idCajaPredeterminada.HasValue Then
                ' With an empty list and no stored default, First throws here and the catch shows
                ' the message.
                cbCaja.EditValue = listado.First.idCaja

            Else
                cbCaja.EditValue = Comun.idCajaPredeterminada
            End If

            ' The default movement date comes from Comun.AhoraMysql rather than the local clock.
            Dim ahora = Comun.AhoraMysql(bd)
            deFecha.EditValue = ahora

            ' Cargar Tipo de Movimiento Disponibles
            Dim TipMovsSoloVisibles As New List(Of TipMov)
            ' Only these four types can be entered by hand; receipt collections, refunds and
            ' openings appear in this control only as derived or automatic rows.
            TipMovsSoloVisibles.Add(New TipMov With {.id = TipoMovimiento.GASTO, .Descripcion = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.GASTO)})
            TipMovsSoloVisibles.Add(New TipMov With {.id = TipoMovimiento.INGRESO, .Descripcion = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.INGRESO)})
            TipMovsSoloVisibles.Add(New TipMov With {.id = TipoMovimiento.TRASPASOCAJA, .Descripcion = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.TRASPASOCAJA)})
            TipMovsSoloVisibles.Add(New TipMov With {.id = TipoMovimiento.CIERRE, .Descripcion = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.CIERRE)})

            cbTipo.ItemsSource = TipMovsSoloVisibles

            ' The amount starts at 0, which btAnnadir_Click rejects for every type id except 3.
            teImporte.EditValue = 0
            deFecha.EditValue = ahora

            ' Opens the gate checked by ObtieneMovimientos; every earlier change event that
            ' reloaded the grid got Nothing.
            DatosCargados = True

            'Ahora ya carga movimientos, puesto que es producto de la selecciòn de caja
            'Carga de movimientos
            gc.ItemsSource = ObtieneMovimientos()

            cbCentroAcademico.ItemsSource = bd.centrosacademicos.ToList

            ' The ByRef parameter hands the grid's DataContext back to the host.
            DataContext = gc.DataContext

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Empty name, so no base table is given to the host; ObtieneCampoIndice likewise returns an
    ''' empty field name.
    ''' </summary>
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo

    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function


    Public Sub EstableceApLin(ApLin As ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' Creates the context on the first database of the connection and keeps it in bd; the reads
    ''' throughout this control depend on this having run.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        Me.bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Uses the AP.MOVIMIENTOSCAJA permission but forces Nuevos to False; entries are created
    ''' through btAnnadir_Click, and Nuevo is empty.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements tsWPF.IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.MOVIMIENTOSCAJA", ApLineas.dsc.idUsuario)
        p.Nuevos = False
        Return p
    End Function

#Region "Otros"
    Private ListadoCajas As List(Of Integer)
    ''' <summary>
    ''' False until EstableceDataContext has filled the combos; while it is false,
    ''' ObtieneMovimientos returns Nothing.
    ''' </summary>
    Private DatosCargados As Boolean

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return ""
    End Function
#End Region

    Private TotalPagado As Double
    Private TotalDevuelto As Double
    Private TotalPagadoAgrupado As Double
    Private TotalDevueltoAgrupado As Double

    ''' <summary>
    ''' Builds the grid rows for the caja in cbCaja and refreshes the balance, income and expense
    ''' boxes. Paid receipts become entry rows, refunded receipts become exit rows, and
    ''' movimientoscaja records are copied with their own amounts. All rows are numbered in that
    ''' order and sorted by Fecha, then by that number. It returns Nothing before DatosCargados is
    ''' set, throws when no caja is chosen, and rethrows every error with the same message for the
    ''' handlers to show.
    ''' </summary>
    Private Function ObtieneMovimientos() As List(Of Movimientos)
        Try
            If DatosCargados Then ' No precarga hasta haber cargado los combos

                Dim consultaIngresosRecibos As IEnumerable(Of recibos)
                Dim consultaDevolucionesRecibos As IEnumerable(Of recibos)
                Dim consultaMovimientos As IEnumerable(Of movimientoscaja)

                Dim listado As New List(Of Movimientos)
                ' A null or zero caja makes the If below false and leads to the "Seleccione
                ' primero la caja" exception.
                Dim idCaja As Integer? = cbCaja.EditValue

                Dim listadoIngresosRecibos As List(Of recibos)
                Dim listadoDevolucionesRecibos As List(Of recibos)
                Dim listadoMovimientos As List(Of movimientoscaja)

                If idCaja Then
                    If cbSoloPendientes.IsChecked.Value Then
                        ' Pending-only view: receipts not yet stamped by a closing, refunds with a
                        ' FechaDevolucion but no closing for the refund, and manual movements that
                        ' are neither closed nor closings themselves.
                        consultaIngresosRecibos = From r In bd.recibos
                                                  Where r.idMovimientoCierre Is Nothing And
                                                        r.idCaja = idCaja

                        consultaDevolucionesRecibos = From r In bd.recibos
                                                      Where r.FechaDevolucion IsNot Nothing And
                                                            r.idMovimientoCierreDevolucion Is Nothing And
                                                            r.idCaja = idCaja

                        consultaMovimientos = From mv In bd.movimientoscaja
                                              Where mv.idMovimientoCierre Is Nothing And
                                                    mv.Tipo <> TipoMovimiento.CIERRE And
                                                    mv.idCaja = idCaja
                    Else
                        ' Full history of the caja, limited only by the date bounds applied below.
                        consultaIngresosRecibos = From r In bd.recibos
                                                  Where r.idCaja = idCaja

                        consultaDevolucionesRecibos = From r In bd.recibos
                                                      Where r.idCaja = idCaja And
                                                            r.FechaDevolucion IsNot Nothing

                        consultaMovimientos = From mv In bd.movimientoscaja
                                              Where mv.idCaja = idCaja

                    End If

                    'Aplicamos los filtros de fecha
                    If teFechaInicial.EditValue IsNot Nothing Then
                        ' The start bound is midnight of the chosen day. Because the query
                        ' variables are typed IEnumerable, these extra conditions run in memory
                        ' over the rows the database query returns.
                        Dim fechaInicial As Date = CType(teFechaInicial.EditValue, Date).Date
                        Dim fecha = New Date(fechaInicial.Year, fechaInicial.Month, fechaInicial.Day, 0, 0, 0)

                        consultaIngresosRecibos = From r In consultaIngresosRecibos Where r.FechaPago >= fecha
                        consultaDevolucionesRecibos = From r In consultaDevolucionesRecibos Where r.FechaDevolucion >= fecha
                        consultaMovimientos = From mv In consultaMovimientos Where mv.Fecha >= fecha

                    End If

                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim fechaFiltro As Date = CType(teFechaFinal.EditValue, Date).Date
                        ' 23:59:59 makes the final day inclusive: a payment at 18:30 on that day
                        ' passes, while one just after the following midnight does not.
                        Dim fecha = New Date(fechaFiltro.Year, fechaFiltro.Month, fechaFiltro.Day, 23, 59, 59)

                        consultaIngresosRecibos = From r In consultaIngresosRecibos Where r.FechaPago <= fecha
                        consultaDevolucionesRecibos = From r In consultaDevolucionesRecibos Where r.FechaDevolucion <= fecha
                        consultaMovimientos = From mv In consultaMovimientos Where mv.Fecha <= fecha

                    End If
                    ' Each query runs once here, and the resulting lists feed both the rows and
                    ' the totals.
                    listadoIngresosRecibos = consultaIngresosRecibos.ToList
                    listadoDevolucionesRecibos = consultaDevolucionesRecibos.ToList
                    listadoMovimientos = consultaMovimientos.ToList

                    Dim mov As Movimientos
                    ' Running row number shared by all three loops; it becomes mov.id and breaks
                    ' ties between rows with the same Fecha.
                    Dim contador As Integer = 0

                    Dim TotalPagado As Double
                    Dim rec As recibos
                    For Each rec In listadoIngresosRecibos
                        mov = New Movimientos
                        contador = contador + 1
                        mov.id = contador
                        ' Rows that are not yet closed get 0 instead of null.
                        mov.idMovimientoCierre = If(rec.idMovimientoCierre, 0)
                        ' Mes holds year times 100 plus month: for 100*Y + M, Mod 100 gives M and
                        ' \ 100 gives Y, which label monthly invoices. Invoices without a student
                        ' are named by RazonSocial, the others by the student's upper-case full
                        ' name.
                        If rec.facturas.Mes IsNot Nothing Then
                            If rec.facturas.idAlumno Is Nothing Then
                                mov.Descripcion = "Recibo de " + rec.facturas.RazonSocial + " Mensualidad: " + tsl5.Utilidades.MesCastellano(rec.facturas.Mes Mod 100) + " " + (rec.facturas.Mes \ 100).ToString
                            Else
                                mov.Descripcion = "Recibo de " + rec.facturas.alumnos.NombreCompletoMayusculas + " Mensualidad: " + tsl5.Utilidades.MesCastellano(rec.facturas.Mes Mod 100) + " " + (rec.facturas.Mes \ 100).ToString
                            End If

                        Else
                            If rec.facturas.idAlumno Is Nothing Then
                                mov.Descripcion = "Recibo de " + rec.facturas.RazonSocial


                            Else
                                mov.Descripcion = "Recibo de " + rec.facturas.alumnos.NombreCompletoMayusculas
                            End If
                            ' Non-monthly invoices also show their first detail line, prefixed by
                            ' its product description when it has one. More than one line adds " +
                            ' OTROS", and an invoice without lines gets no suffix.
                            If rec.facturas.detallesfacturas.Count = 1 Then
                                If rec.facturas.detallesfacturas.First.idProducto IsNot Nothing Then
                                    mov.Descripcion += " (" + (rec.facturas.detallesfacturas.First.productos.Descripcion + " " + rec.facturas.detallesfacturas.First.Concepto).Trim + ")"
                                Else
                                    mov.Descripcion += " (" + rec.facturas.detallesfacturas.First.Concepto.Trim + ")"
                                End If


                            Else
                                If rec.facturas.detallesfacturas.Count > 1 Then
                                    If rec.facturas.detallesfacturas.First.idProducto IsNot Nothing Then
                                        mov.Descripcion += " (" + (rec.facturas.detallesfacturas.First.productos.Descripcion + " " + rec.facturas.detallesfacturas.First.Concepto).Trim + " + OTROS)"
                                    Else
                                        mov.Descripcion += " (" + rec.facturas.detallesfacturas.First.Concepto.Trim + " + OTROS)"
                                    End If
                                End If
                            End If
                        End If

                        mov.Fecha = rec.FechaPago

                        mov.ImporteEntrada = rec.Importe
                        mov.ImporteSalida = 0
                        mov.NumeroRecibo = rec.idrecibo
                        ' Receipt rows carry the COBROFACTURA description and NumeroRecibo, which
                        ' ApLineas_Enlazar uses to open the invoice.
                        mov.Tipo = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.COBROFACTURA)
                        mov.Usuario = If(rec.usuarios Is Nothing, "* Desconocido *", rec.usuarios.Nombre)
                        If rec.facturas.idCentroAcademico IsNot Nothing Then
                            mov.CentroAcademico = rec.facturas.centrosacademicos.Descripcion
                        End If
                        listado.Add(mov)
                    Next

                    ' The income total starts with every listed receipt; manual entries are added
                    ' after the third loop.
                    TotalPagado = listadoIngresosRecibos.Sum(Function(x) x.Importe)

                    Dim TotalDevuelto As Double

                    Dim reciboDevuelto As recibos
                    For Each reciboDevuelto In listadoDevolucionesRecibos
                        mov = New Movimientos
                        contador = contador + 1
                        mov.id = contador
                        ' Refunds are closed through idMovimientoCierreDevolucion, apart from the
                        ' receipt's own idMovimientoCierre, so one receipt can be closed once as a
                        ' payment and again as a refund.
                        mov.idMovimientoCierre = If(reciboDevuelto.idMovimientoCierreDevolucion, 0)
                        ' Refund text always uses RazonSocial, even for invoices that have a
                        ' student.
                        If reciboDevuelto.facturas.Mes IsNot Nothing Then
                            mov.Descripcion = "Devolución Recibo de " + reciboDevuelto.facturas.RazonSocial + " Mensualidad: " + tsl5.Utilidades.MesCastellano(reciboDevuelto.facturas.Mes Mod 100) + " " + (reciboDevuelto.facturas.Mes \ 100).ToString
                        Else
                            mov.Descripcion = "Devolución Recibo de " + reciboDevuelto.facturas.RazonSocial
                        End If
                        mov.Fecha = reciboDevuelto.FechaDevolucion
                        mov.ImporteEntrada = 0
                        mov.ImporteSalida = reciboDevuelto.Importe
                        mov.NumeroRecibo = reciboDevuelto.idrecibo
                        mov.Tipo = Movimientos.ObtieneDescripcionTipoMovimiento(TipoMovimiento.REINTEGROCOBRO)
                        ' The refunding user is read through usuarios1, not usuarios.
                        mov.Usuario = If(reciboDevuelto.usuarios1 Is Nothing, "* Desconocido *", reciboDevuelto.usuarios1.Nombre)
                        If reciboDevuelto.facturas.idCentroAcademico IsNot Nothing Then
                            mov.CentroAcademico = reciboDevuelto.facturas.centrosacademicos.Descripcion
                        End If
                        listado.Add(mov)
                    Next

                    TotalDevuelto = listadoDevolucionesRecibos.Sum(Function(x) x.Importe)

                    Dim movimiento As movimientoscaja

                    For Each movimiento In listadoMovimientos
                        mov = New Movimientos
                        contador = contador + 1
                        mov.id = contador
                        mov.idMovimientoCierre = If(movimiento.idMovimientoCierre, 0)
                        ' Only manual rows get idMovimiento, which _ImprimeMovimientoCierre uses
                        ' to reload the record.
                        mov.idMovimiento = movimiento.idMovimiento
                        mov.Descripcion = movimiento.Descripcion
                        mov.Fecha = movimiento.Fecha
                        mov.ImporteSalida = movimiento.ImporteSalida
                        mov.ImporteEntrada = movimiento.ImporteEntrada
                        mov.Tipo = Movimientos.ObtieneDescripcionTipoMovimiento(movimiento.Tipo)
                        mov.Usuario = If(movimiento.usuarios Is Nothing, "* Desconocido *", movimiento.usuarios.Nombre)
                        If movimiento.idCentroAcademico IsNot Nothing Then
                            mov.CentroAcademico = movimiento.centrosacademicos.Descripcion
                        End If
                        listado.Add(mov)
                    Next

                    ' Closings and openings are left out of the income and expense boxes. For
                    ' example, listed receipts of 100, an INGRESO of 20 and an APERTURA of 50 show
                    ' 120 as income.
                    TotalPagado = TotalPagado + listadoMovimientos.Where(Function(k) k.Tipo <> TipoMovimiento.CIERRE AndAlso
                                                                 k.Tipo <> TipoMovimiento.APERTURA).Sum(Function(x) x.ImporteEntrada)
                    TotalDevuelto = TotalDevuelto + listadoMovimientos.Where(Function(k) k.Tipo <> TipoMovimiento.CIERRE AndAlso
                                                                 k.Tipo <> TipoMovimiento.APERTURA).Sum(Function(x) x.ImporteSalida)


                    ' The balance ignores the date range and the pending box. It always sums every
                    ' unclosed receipt, refund and non-closing movement of the caja, APERTURA
                    ' included. These are the same sums that the CIERRE branch of btAnnadir_Click
                    ' settles, so the two must change together.
                    If idCaja Then

                        listadoIngresosRecibos = (From r In bd.recibos
                                                  Where r.idCaja = idCaja And
                                                        r.idMovimientoCierre Is Nothing).ToList
                        Dim sumIngresosRecibos As Double? = listadoIngresosRecibos.Sum(Function(r) r.Importe)

                        Dim listadoDevolucionesPendientes = (From r In bd.recibos
                                                             Where r.idCaja = idCaja And
                                                                   r.idMovimientoCierreDevolucion Is Nothing And
                                                                   r.FechaDevolucion IsNot Nothing).ToList
                        Dim sumDevolucionesRecibos As Double? = listadoDevolucionesPendientes.Sum(Function(r) r.Importe)

                        Dim movimientosPendientes = From mv In bd.movimientoscaja
                                                    Where mv.idCaja = idCaja And
                                                          mv.idMovimientoCierre Is Nothing And
                                                          mv.Tipo <> TipoMovimiento.CIERRE

                        Dim sumColumnaEntradas As Double? = movimientosPendientes.Sum(Function(mv) mv.ImporteEntrada)
                        Dim sumColumnaSalidas As Double? = movimientosPendientes.Sum(Function(mv) mv.ImporteSalida)

                        ' Null sums count as 0.
                        Dim totalEntradas As Double = If(sumColumnaEntradas, 0) + If(sumIngresosRecibos, 0)
                        Dim totalSalidas As Double = If(sumColumnaSalidas, 0) + If(sumDevolucionesRecibos, 0)

                        'SumaColumnas contienen importes de recibos que no están de cierre
                        teSaldoActual.EditValue = totalEntradas - totalSalidas

                        teIngresos.EditValue = TotalPagado
                        teGastos.EditValue = TotalDevuelto

                    Else

                        teSaldoActual.EditValue = 0
                        teIngresos.EditValue = 0
                        teGastos.EditValue = 0
                    End If

                    ' Sorted by date, then by the running number, so on equal dates receipts come
                    ' before refunds and refunds before manual movements.
                    Return listado.OrderBy(Function(mv) mv.Fecha).ThenBy(Function(mv) mv.id).ToList
                Else
                    Throw New Exception("Seleccione primero la caja")

                End If

            Else
                Return Nothing

            End If
        Catch ex As Exception

            ' Rethrown with the same message and the original exception as inner exception.
            Throw New Exception(ex.Message, ex)

        End Try


    End Function


    ''' <summary>
    ''' Each change of date reloads the grid and also rebinds the control's DataContext to the new
    ''' list.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        Try
        gc.ItemsSource = ObtieneMovimientos()
        Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        Try
        gc.ItemsSource = ObtieneMovimientos()
        Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Besides reloading, sets cbCentroAcademico to the centre of the chosen caja. Errors are shown
    ''' and also passed to Comun.GeneraRegistroCorreoExcepcion.
    ''' </summary>
    Private Sub cbCaja_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCaja.EditValueChanged
        Try
            gc.ItemsSource = ObtieneMovimientos()

            Dim idcaja As Integer? = cbCaja.EditValue
            If idcaja.HasValue Then
                Dim idCentroAcademico As Integer? = bd.cajas.First(Function(x) x.idCaja = idcaja.Value).idCentroAcademico

                cbCentroAcademico.EditValue = idCentroAcademico
            End If

            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
            Comun.GeneraRegistroCorreoExcepcion(Nothing, ex, "cbCaja_EditValueChanged.", Nothing)
        End Try
    End Sub

    Private Sub grid_CustomSummary(ByVal sender As Object, ByVal e As DevExpress.Data.CustomSummaryEventArgs)


    End Sub


    ''' <summary>
    ''' Validates the form and writes the new movement through a separate context, bmc, which is
    ''' disposed at the end; reads such as caja names still go through bd. On success the grid is
    ''' reloaded and the form reset. Any exception, including a validation one, only shows a
    ''' warning.
    ''' </summary>
    Private Sub btAnnadir_Click(sender As Object, e As RoutedEventArgs)
        Try

            Using bmc As calnoriaEntities = NuevaConexion(ApLineas.dcn.BasesDatos(0), False, False)


            Dim idCaja As Integer? = cbCaja.EditValue
            If idCaja Is Nothing OrElse idCaja = 0 Then
                Throw New Exception("Seleccione primero la caja")
            End If
            Dim Descripcion As String = CType(teDescripcion.EditValue, String)
            Dim idTipoMovimiento As Integer? = CType(cbTipo.EditValue, Integer?)
            ' An empty or non-numeric value makes Double.Parse throw and the warning show; the
            ' amount is rounded to two decimals, so 12.3456 becomes 12.35.
            Dim Importe As Double? = Math.Round(Double.Parse(CStr(teImporte.EditValue)), 2)
            If idTipoMovimiento Is Nothing OrElse idTipoMovimiento = 0 Then
                Throw New Exception("El tipo de movimiento es obligatorio")
            End If

            ' The TPV check applies to the source caja; the destination combo already excludes TPV
            ' cajas.
            If idTipoMovimiento = TipoMovimiento.TRASPASOCAJA AndAlso bd.cajas.Any(Function(x) x.idCaja = idCaja And x.enumeraciones.Codigo = "TIPCAJ.TPV") Then
                Throw New Exception("Operación no permitida con cajas de tipo TPV")
            End If

            ' A zero amount passes only for type id 3; INGRESO and GASTO check it again below.
            If Importe = 0.0 AndAlso Not idTipoMovimiento = 3 Then
                Throw New Exception("El importe debe ser diferente a 0")
            End If

            Dim RegistroEntrada = New movimientoscaja

            RegistroEntrada.Fecha = deFecha.EditValue
            RegistroEntrada.idCaja = idCaja
            RegistroEntrada.idUsuario = ApLineas.dsc.idUsuario
            RegistroEntrada.Tipo = idTipoMovimiento
            RegistroEntrada.idCentroAcademico = cbCentroAcademico.EditValue

            Select Case idTipoMovimiento
                ' A closing sums exactly the unclosed items used for teSaldoActual in
                ' ObtieneMovimientos and records them with inflows and outflows swapped, so the
                ' period nets to zero. It then stamps each item with the new id and books an
                ' APERTURA that carries the net balance forward. For example, unclosed inflows of
                ' 150 and outflows of 50 give a CIERRE with ImporteEntrada 50 and ImporteSalida
                ' 150, then an APERTURA with ImporteEntrada 100.
                Case TipoMovimiento.CIERRE
                    RegistroEntrada.Descripcion = "CIERRE DE CAJA"
                    Dim FiltrodeRecibos = (From r In bmc.recibos
                                           Where r.idCaja = idCaja And
                                                 r.idMovimientoCierre Is Nothing).ToList

                    Dim RecibosIngresos As Double? = FiltrodeRecibos.Sum(Function(r) r.Importe)

                    Dim FiltrodeDevoluciones = (From r In bmc.recibos
                                                Where r.idCaja = idCaja And
                                                      r.idMovimientoCierreDevolucion Is Nothing And
                                                      r.FechaDevolucion IsNot Nothing).ToList
                    Dim RecibosDevoluciones As Double? = FiltrodeDevoluciones.Sum(Function(r) r.Importe)

                    Dim registros = From mv In bmc.movimientoscaja
                                    Where mv.idCaja = idCaja And
                                          mv.idMovimientoCierre Is Nothing And
                                          mv.Tipo <> TipoMovimiento.CIERRE


                    Dim TotalesEntrada = registros.Sum(Function(mv) mv.ImporteEntrada)
                    Dim TotalesSalida = registros.Sum(Function(mv) mv.ImporteSalida)

                    Dim TotalPago = If(TotalesEntrada, 0) + If(RecibosIngresos, 0)
                    Dim TotalDevolucion = If(TotalesSalida, 0) + If(RecibosDevoluciones, 0)


                    RegistroEntrada.ImporteEntrada = Math.Round(TotalDevolucion, 2)
                    RegistroEntrada.ImporteSalida = Math.Round(TotalPago, 2)

                    bmc.movimientoscaja.AddObject(RegistroEntrada)

                    ' Saved first so that the store assigns RegistroEntrada.idMovimiento before it
                    ' is copied into the closed items.
                    bmc.SaveChanges()

                    ' These stamps are written by the second SaveChanges below.
                    For Each f In FiltrodeRecibos
                        f.idMovimientoCierre = RegistroEntrada.idMovimiento
                    Next
                    For Each f In FiltrodeDevoluciones
                        f.idMovimientoCierreDevolucion = RegistroEntrada.idMovimiento
                    Next
                    ' Enumerating registros runs its query again; the just-saved CIERRE is left
                    ' out by its Tipo, and the APERTURA has not been added yet.
                    For Each mv In registros
                        mv.idMovimientoCierre = RegistroEntrada.idMovimiento
                    Next

                    'APERTURA DE CAJA AUTOMÁTICAMENTE

                    Dim RegistrodeApertura = New movimientoscaja

                    RegistrodeApertura.idCaja = idCaja
                    RegistrodeApertura.Fecha = deFecha.EditValue


                    RegistrodeApertura.Descripcion = "APERTURA DE CAJA"

                    RegistrodeApertura.idUsuario = ApLineas.dsc.idUsuario
                    RegistrodeApertura.Tipo = TipoMovimiento.APERTURA

                    ' Only the net amount is booked, on the side that matches its sign, and equal
                    ' totals give an APERTURA of 0 on both sides. The APERTURA stays unclosed, so
                    ' it counts in the next balance and the next closing.
                    If TotalDevolucion > TotalPago Then
                        RegistrodeApertura.ImporteSalida = Math.Round(TotalDevolucion - TotalPago, 2)
                        RegistrodeApertura.ImporteEntrada = 0.0
                    Else
                        RegistrodeApertura.ImporteEntrada = Math.Round(TotalPago - TotalDevolucion, 2)
                        RegistrodeApertura.ImporteSalida = 0.0
                    End If

                    bmc.movimientoscaja.AddObject(RegistrodeApertura)
                    bmc.SaveChanges()

                    Dim listado As New List(Of movimientoscaja)
                    listado.Add(RegistroEntrada)

                    ' Only the CIERRE record is printed.
                    Dim rpt = New PlantillaMovimientosCaja
                    Informes.ImprimeInforme(rpt, listado)

                Case TipoMovimiento.INGRESO, TipoMovimiento.GASTO
                    ' The description must be non-blank and the amount non-zero; INGRESO books the
                    ' amount as an entry and GASTO as an exit.
                    If Descripcion IsNot Nothing AndAlso Descripcion.Trim <> "" AndAlso CDbl(Importe) <> 0 Then
                        RegistroEntrada.Descripcion = Descripcion
                    Else
                        Throw New Exception("La descripción y el importe son obligatorios")
                    End If
                    If idTipoMovimiento = TipoMovimiento.INGRESO Then
                        RegistroEntrada.ImporteEntrada = Importe
                        RegistroEntrada.ImporteSalida = 0.0
                    Else
                        RegistroEntrada.ImporteEntrada = 0.0
                        RegistroEntrada.ImporteSalida = Importe
                    End If
                    bmc.movimientoscaja.AddObject(RegistroEntrada)
                    bmc.SaveChanges()

                ' A transfer writes two TRASPASOCAJA records: an exit from the source caja and an
                ' entry of the same amount in the destination, saved by one SaveChanges. Any typed
                ' description is replaced by texts that name the other caja.
                Case TipoMovimiento.TRASPASOCAJA

                    Dim idcajaTraspaso As Integer

                    If cbCajaDestino.EditValue Is Nothing Then
                        Throw New Exception("La caja destino es obligatoria")
                    End If
                    If cbCajaDestino.EditValue = cbCaja.EditValue Then
                        Throw New Exception("La caja destino tiene que ser diferente a la de origen")
                    End If
                    RegistroEntrada.ImporteEntrada = 0.0
                    RegistroEntrada.ImporteSalida = Importe


                    idcajaTraspaso = CInt(cbCajaDestino.EditValue)

                    Dim nombrecaja As String = bd.cajas.First(Function(x) x.idCaja = idcajaTraspaso).Descripcion

                    RegistroEntrada.Descripcion = "TRASPASO A CAJA " + nombrecaja
                    bmc.movimientoscaja.AddObject(RegistroEntrada)


                    Dim RegistroEntrada1 = New movimientoscaja

                    RegistroEntrada1.Fecha = deFecha.EditValue
                    RegistroEntrada1.idCaja = idcajaTraspaso
                    RegistroEntrada1.idUsuario = ApLineas.dsc.idUsuario
                    RegistroEntrada1.Tipo = idTipoMovimiento

                    Dim nombrecaja2 = bd.cajas.First(Function(x) x.idCaja = idCaja).Descripcion


                    RegistroEntrada1.Descripcion = "TRASPASO DE CAJA " + nombrecaja2
                    RegistroEntrada1.ImporteEntrada = Importe
                    RegistroEntrada1.ImporteSalida = 0.0
                    bmc.movimientoscaja.AddObject(RegistroEntrada1)

                    bmc.SaveChanges()

            End Select

            ' Reloads the grid with the new rows and resets type, amount, description and date,
            ' taking the new date from Comun.AhoraMysql again.
            gc.ItemsSource = ObtieneMovimientos()
            cbTipo.EditValue = Nothing
            teImporte.EditValue = 0
            teDescripcion.EditValue = ""
            deFecha.EditValue = Comun.AhoraMysql(bd)
            End Using

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#Region "TraspasoCaja"
    ''' <summary>
    ''' Choosing TRASPASOCAJA clears the destination, enables it and locks the description, which
    ''' cbCajaDestino_EditValueChanged then fills. Leaving TRASPASOCAJA clears the generated
    ''' description, while switching between other types keeps typed text; in that case the
    ''' destination is cleared and disabled.
    ''' </summary>
    Private Sub cbTipo_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs)
        If e.NewValue = TipoMovimiento.TRASPASOCAJA Then
            cbCajaDestino.EditValue = Nothing
            Me.cbCajaDestino.IsEnabled = False
            If cbCajaDestino.EditValue IsNot Nothing Then
                Dim IdCajaDestino As Integer = cbCajaDestino.EditValue

                Dim NombreCaja As String = bd.cajas.First(Function(x) x.idCaja = IdCajaDestino).Descripcion
                teDescripcion.EditValue = "TRASPASO A CAJA " + NombreCaja
            End If
            Me.teDescripcion.IsEnabled = False
            Me.cbCajaDestino.IsEnabled = True

        Else
            If e.OldValue = TipoMovimiento.TRASPASOCAJA Then
                teDescripcion.EditValue = ""
            End If
            teDescripcion.IsEnabled = True
            Me.cbCajaDestino.IsEnabled = False
            cbCajaDestino.EditValue = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Acts only while the type is TRASPASOCAJA and a destination is chosen; the text matches what
    ''' btAnnadir_Click stores for the source record.
    ''' </summary>
    Private Sub cbCajaDestino_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCajaDestino.EditValueChanged
        If e.NewValue IsNot Nothing AndAlso cbTipo.EditValue IsNot Nothing AndAlso CInt(cbTipo.EditValue) = TipoMovimiento.TRASPASOCAJA Then
            Dim idcajaTraspaso As Integer

            idcajaTraspaso = CInt(cbCajaDestino.EditValue)
            Dim nombrecaja As String = bd.cajas.First(Function(x) x.idCaja = idcajaTraspaso).Descripcion

            teDescripcion.EditValue = "TRASPASO A CAJA " + nombrecaja
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Unchecking with empty bounds sets both to Now, so the full history starts limited to today,
    ''' since the filter uses only the date part. Checking clears both bounds, so pending items of
    ''' any date are listed. Each bound assignment also fires its own date handler's reload before
    ''' the final one here.
    ''' </summary>
    Private Sub cbSoloPendientes_Checked(sender As Object, e As RoutedEventArgs)
        Try
        If Not cbSoloPendientes.IsChecked AndAlso teFechaInicial.EditValue Is Nothing Then
            teFechaInicial.EditValue = Now
        End If
        If Not cbSoloPendientes.IsChecked AndAlso teFechaFinal.EditValue Is Nothing Then
            teFechaFinal.EditValue = Now
        End If
        If cbSoloPendientes.IsChecked Then
            teFechaInicial.EditValue = Nothing
        End If
        If cbSoloPendientes.IsChecked Then
            teFechaFinal.EditValue = Nothing
        End If

        gc.ItemsSource = ObtieneMovimientos()
        Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Prints the movimientoscaja record behind the current row; the menu is enabled only on CIERRE
    ''' rows, which are manual rows carrying idMovimiento.
    ''' </summary>
    Private Sub _ImprimeMovimientoCierre(sender As Object, e As RoutedEventArgs)
        Dim mov As Movimientos
        mov = gc.CurrentItem
        Dim movimientosCierre As New List(Of movimientoscaja)
        movimientosCierre.Add(bd.movimientoscaja.First(Function(x) x.idMovimiento = mov.idMovimiento))
        Dim rpt = New PlantillaMovimientosCaja
        Informes.ImprimeInforme(rpt, movimientosCierre)
    End Sub

    ''' <summary>
    ''' Item for cbTipo: id is the TipoMovimiento value read back through cbTipo.EditValue, and
    ''' Descripcion is the text shown.
    ''' </summary>
    Public Class TipMov
        Public Property id As Integer
        Public Property Descripcion As String
    End Class
End Class
