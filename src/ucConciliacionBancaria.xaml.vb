' Lets a user mark cash entries as reconciled: it gathers paid receipts, returned receipts and
' cash movements for the cash boxes the user may see, shows them in one grid, and writes the
' grid's row selection back as supervision flags. The host must be handed in through
' EstableceApLin, and the context created through ObtieneContexto, before EstableceDataContext
' runs, because both fields are used there. EstableceDataContext builds the box list once and then
' calls ObtieneApuntes to build the rows. The date editors and the supervised checkbox call
' ObtieneApuntes again. Saving passes every grid row through EstableceConciliacion, saves the
' context and reloads.
Imports System.Data.Entity
Imports System.Data.Objects
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars
Imports bdGarlaVan

Public Class ucConciliacionBancaria
    Implements tsWPF.IApLineas
    ''' <summary>
    ''' Entity context created by ObtieneContexto. Every query, lookup and save in the control goes
    ''' through it, so it must exist before any data method runs.
    ''' </summary>
    Private bd As calnoriaEntities
    Private WithEvents ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Set after the first EstableceDataContext, so the box list and idCajs are computed once.
    ''' ObtieneApuntes does nothing while it is False.
    ''' </summary>
    Private DatosCargados As Boolean
    Private TotalPagado As Double
    Private TotalDevuelto As Double
    Private TotalPagadoAgrupado As Double
    Private TotalDevueltoAgrupado As Double
    Private ApuntesAGuardar As List(Of Integer)
    ''' <summary>
    ''' Ids of the boxes kept in cajs. Every receipt and movement query is limited to them, and an
    ''' empty array makes ObtieneApuntes raise the select-a-box error.
    ''' </summary>
    Private idCajs As Integer()
    ''' <summary>
    ''' Permitted boxes. Row building looks up each row's box description here by idCaja, and the
    ''' lookup finds a match because rows come only from boxes in idCajs.
    ''' </summary>
    Private cajs As List(Of cajas)

    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Conciliación Bancaria"
        End Get
    End Property

    ''' <summary>
    ''' Runs once the host has loaded. It turns on grid editing so rows can be selected, hides four
    ''' host buttons, and adds a save button whose link is inserted at position 0 of the first bar
    ''' so it shows first.
    ''' </summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        tv.AllowEditing = True
        ApLineas.ContenedorL.btEliminar.IsVisible = False
        ApLineas.ContenedorL.btNuevo.IsVisible = False
        ApLineas.ContenedorL.btInvertir.IsVisible = False
        ApLineas.ContenedorL.btSeleccionar.IsVisible = False
        Dim Guardar = New BarButtonItem() With {.Name = "btGuardarConciliacion",
                                                .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png")),
                                                .Hint = "Guardar",
                                                .IsEnabled = True}
        ApLineas.ContenedorL.BarraBotones.Items.Add(Guardar)
        Dim bb = New DevExpress.Xpf.Bars.BarButtonItemLink() With {.Name = "ilGuardar", .BarItemName = Guardar.Name}
        ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Insert(0, bb)
        AddHandler Guardar.ItemClick, New ItemClickEventHandler(AddressOf Guardar_ItemClick)
    End Sub

    ''' <summary>
    ''' Receipt and return rows carry the receipt id in NumeroRecibo, which is used to find the
    ''' receipt's invoice and open it in ucFactura. Rows whose NumeroRecibo is Nothing open nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim ap = DirectCast(Celda.RowData.Row, Apuntes)
        Dim ucf = New ucFactura()
        ' DirectCast throws if the hosting window is not a dxwInicio; its grupodoc is passed on to
        ' the invoice form.
        Dim cl = DirectCast(Windows.Window.GetWindow(Me), dxwInicio)
        If ap.NumeroRecibo IsNot Nothing Then Comun.AbrirUcCL(ucf, cl.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, bd.recibos.First(Function(x) x.idrecibo = ap.NumeroRecibo).idFactura, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            ' The box list is built once per control instance. Later calls, such as the one after
            ' saving, go straight to reloading rows.
            If Not DatosCargados Then
                cajs = (From c In bd.cajas Where c.FechaBaja Is Nothing And c.enumeraciones.Codigo <> "TIPCAJ.METALICO" And c.enumeraciones.Codigo <> "TIPCAJ.DIRECTIVOS" Order By c.Descripcion).ToList()
                ' Walks backwards so that removing an item does not shift the index of items still
                ' to be checked. A box stays only if the user's permission for it grants Otros.
                For ia = cajs.Count - 1 To 0 Step -1
                    Dim Permisos = Comun.ObtienePermisos(bd, cajs(ia).idPermiso, ApLineas.dsc.idUsuario)
                    If Not Permisos.Otros Then cajs.Remove(cajs(ia))
                Next
                ' Keeps the shared default box valid. If none is set, one is chosen only when
                ' exactly one box remains; if the one set is not among the permitted boxes, it
                ' falls back to the first box by description.
                If cajs.Count > 0 Then
                    If Not Comun.idCajaPredeterminada.HasValue Then
                        If cajs.Count = 1 Then Comun.idCajaPredeterminada = cajs.First.idCaja
                    Else
                        If cajs.Where(Function(c) c.idCaja = Comun.idCajaPredeterminada).Count = 0 Then Comun.idCajaPredeterminada = cajs.First.idCaja
                    End If
                    Dim Caja = (From c In bd.cajas Where c.idCaja = Comun.idCajaPredeterminada).First
                End If
                idCajs = (From x In cajs Select x.idCaja).ToArray
            End If
            DatosCargados = True
            ObtieneApuntes()
            DataContext = gc.DataContext
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        ' Connects to the first database in the connection data and keeps the context in bd for
        ' all later work.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        ' Screen-level permission uses the AP.CONCILIACIONBANCARIA key for the current user,
        ' separate from the per-box Otros check.
        Return Comun.ObtienePermisos(bd, "AP.CONCILIACIONBANCARIA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return ""
    End Function

    ''' <summary>
    ''' Builds the rows from three sources in turn: paid receipts, returned receipts and cash
    ''' movements. Each is filtered by box, by date range and, unless the checkbox is ticked, by not
    ''' yet being supervised. Num counts rows across all three, so it gives each row a unique
    ''' idApunte and also breaks ties in the final sort.
    ''' </summary>
    Private Sub ObtieneApuntes()
        Try
            If DatosCargados Then
                Dim Num As Integer
                Dim rcs As IEnumerable(Of recibos)
                Dim recs As List(Of recibos)
                Dim l As List(Of Apuntes)
                Dim apu As Apuntes
                Dim ImporteAc As Double, DevolucionAc As Double
                Dim mvs As IEnumerable(Of movimientoscaja), mvsR As IQueryable(Of movimientoscaja)
                Dim movs As List(Of movimientoscaja)
                ApuntesAGuardar = New List(Of Integer)
                l = New List(Of Apuntes)
                If idCajs.Count > 0 Then
                    rcs = bd.recibos.Where(Function(r) idCajs.Contains(r.idCaja))
                    ' The start date is cut to 00:00:00 and the end date pushed to 23:59:59, so
                    ' both whole days are included whatever time the editor holds. An empty editor
                    ' leaves that side of the range open.
                    If teFechaInicial.EditValue IsNot Nothing Then
                        Dim fi = CDate(teFechaInicial.EditValue)
                        Dim ffi = New Date(fi.Year, fi.Month, fi.Day, 0, 0, 0)
                        rcs = rcs.Where(Function(r) r.FechaPago >= ffi)
                    End If
                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim ff = CDate(teFechaFinal.EditValue)
                        Dim fff = New Date(ff.Year, ff.Month, ff.Day, 23, 59, 59)
                        rcs = rcs.Where(Function(r) r.FechaPago <= fff)
                    End If

                    If Not cbIncluirSupervisados.IsChecked Then rcs = rcs.Where(Function(r) r.Supervisado = False)

                    recs = rcs.ToList
                    For Each r In recs
                        Num += 1
                        apu = New Apuntes
                        apu.Caja = cajs.Where(Function(x) x.idCaja = r.idCaja).First.Descripcion
                        ' Mes holds year times 100 plus month. Mes Mod 100 gives the month passed
                        ' to MesCastellano and Mes \ 100 gives the year, so 202403 shows month 3
                        ' and 2024.
                        If r.facturas.Mes IsNot Nothing Then
                            apu.Descripcion = "Recibo de " & r.facturas.RazonSocial & " Mensualidad: " & tsl5.Utilidades.MesCastellano(r.facturas.Mes Mod 100) & " " & (r.facturas.Mes \ 100).ToString
                        Else
                            apu.Descripcion = "Recibo de " & r.facturas.RazonSocial
                        End If
                        ' The time part is dropped so that rows sort by day.
                        apu.Fecha = r.FechaPago.Date
                        apu.ImporteEntrada = r.Importe
                        apu.ImporteSalida = 0
                        ' Both fields get the receipt id. NumeroRecibo drives the drill-down, and
                        ' idMovimientoORecibo is what EstableceConciliacion looks up according to
                        ' Tipo.
                        apu.NumeroRecibo = r.idrecibo
                        apu.Tipo = bdGarlaVan.Utilidades.TipoMovimiento.Recibo
                        apu.Usuario = If(r.usuarios Is Nothing, "", r.usuarios.Nombre)
                        apu.idApunte = Num
                        apu.FechaSupervision = r.FechaSupervision
                        apu.idMovimientoORecibo = r.idrecibo
                        l.Add(apu)
                    Next
                    ImporteAc = recs.Sum(Function(x) x.Importe)

                    ' Returns are a second pass over receipts. They are keyed by FechaDevolucion
                    ' instead of FechaPago and filtered on the separate DevolucionSupervisada
                    ' flag, so one receipt can appear twice: once as its payment and once as its
                    ' return.
                    rcs = bd.recibos.Where(Function(r) idCajs.Contains(r.idCaja) And r.FechaDevolucion IsNot Nothing)
                    If teFechaInicial.EditValue IsNot Nothing Then
                        Dim fi = CDate(teFechaInicial.EditValue)
                        Dim ffi = New Date(fi.Year, fi.Month, fi.Day, 0, 0, 0)
                        rcs = From r In rcs Where r.FechaDevolucion >= ffi
                    End If
                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim ff = CDate(teFechaFinal.EditValue)
                        Dim fff = New Date(ff.Year, ff.Month, ff.Day, 23, 59, 59)
                        rcs = From r In rcs Where r.FechaDevolucion <= fff
                    End If

                    If Not cbIncluirSupervisados.IsChecked Then rcs = rcs.Where(Function(r) r.DevolucionSupervisada = False)

                    recs = rcs.ToList
                    For Each r In recs
                        Num += 1
                        apu = New Apuntes
                        apu.Caja = cajs.Where(Function(x) x.idCaja = r.idCaja).First.Descripcion
                        If r.facturas.Mes IsNot Nothing Then
                            apu.Descripcion = "Devolución Recibo de " & r.facturas.RazonSocial & " Mensualidad: " & tsl5.Utilidades.MesCastellano(r.facturas.Mes Mod 100) & " " & (r.facturas.Mes \ 100).ToString
                        Else
                            apu.Descripcion = "Devolución Recibo de " & r.facturas.RazonSocial
                        End If
                        apu.Fecha = r.FechaDevolucion.Value.Date
                        apu.ImporteEntrada = 0
                        ' The whole receipt amount goes out as ImporteSalida, and the returning
                        ' user comes from usuarios1 rather than usuarios.
                        apu.ImporteSalida = r.Importe
                        apu.NumeroRecibo = r.idrecibo
                        apu.Tipo = bdGarlaVan.Utilidades.TipoMovimiento.Devolucion
                        apu.Usuario = If(r.usuarios1 Is Nothing, "", r.usuarios1.Nombre)
                        apu.idApunte = Num
                        apu.FechaSupervision = r.FechaSupervisionDevolucion
                        apu.idMovimientoORecibo = r.idrecibo
                        l.Add(apu)
                    Next
                    DevolucionAc = recs.Sum(Function(x) x.Importe)

                    ' Movements of Cierre or Regularizacion type are left out of the list.
                    mvs = From mv In bd.movimientoscaja Where idCajs.Contains(mv.idCaja) And mv.Tipo <> CInt(Utilidades.TipoMovimiento.Cierre) And mv.Tipo <> CInt(Utilidades.TipoMovimiento.Regularizacion)
                    If teFechaInicial.EditValue IsNot Nothing Then
                        Dim fi = CDate(teFechaInicial.EditValue)
                        Dim ffi = New Date(fi.Year, fi.Month, fi.Day, 0, 0, 0)
                        mvs = From mv In mvs Where mv.Fecha >= ffi
                    End If
                    If teFechaFinal.EditValue IsNot Nothing Then
                        Dim ff = CDate(teFechaFinal.EditValue)
                        Dim fff = New Date(ff.Year, ff.Month, ff.Day, 23, 59, 59)
                        mvs = From mv In mvs Where mv.Fecha <= fff
                    End If

                    If Not cbIncluirSupervisados.IsChecked Then mvs = mvs.Where(Function(mv) mv.Supervisado = False)

                    movs = mvs.ToList
                    For Each mv In movs
                        Num += 1
                        apu = New Apuntes
                        apu.Caja = cajs.Where(Function(x) x.idCaja = mv.idCaja).First.Descripcion
                        apu.Descripcion = mv.Descripcion
                        apu.Fecha = mv.Fecha.Value.Date
                        apu.ImporteSalida = mv.ImporteSalida
                        apu.ImporteEntrada = mv.ImporteEntrada
                        ' Tipo is copied from the movement, so EstableceConciliacion treats any
                        ' value other than Recibo or Devolucion as a movement.
                        apu.Tipo = mv.Tipo
                        apu.Usuario = mv.usuarios.Nombre
                        apu.idApunte = Num
                        apu.FechaSupervision = mv.FechaSupervision
                        apu.idMovimientoORecibo = mv.idMovimiento
                        l.Add(apu)
                    Next
                    ' Entradas add to the paid total and salidas to the returned total, after the
                    ' receipt and return sums.
                    ImporteAc = ImporteAc + movs.Sum(Function(x) x.ImporteEntrada)
                    DevolucionAc = DevolucionAc + movs.Sum(Function(x) x.ImporteSalida)

                    If idCajs.Count > 0 Then

                        ' Totals of everything not yet tied to a closing movement: open receipts,
                        ' open returns and non-regularization movements. GetValueOrDefault turns a
                        ' null sum into 0.
                        recs = bd.recibos.Where(Function(r) idCajs.Contains(r.idCaja) And r.idMovimientoCierre Is Nothing).ToList
                        Dim AcPreviosImporte As Double? = recs.Sum(Function(r) r.Importe)
                        recs = bd.recibos.Where(Function(r) idCajs.Contains(r.idCaja) And r.idMovimientoCierreDevolucion Is Nothing And r.FechaDevolucion IsNot Nothing).ToList
                        Dim AcPreviosDevuelto As Double? = recs.Sum(Function(r) r.Importe)

                        mvsR = From mv In bd.movimientoscaja Where idCajs.Contains(mv.idCaja) And mv.idMovimientoCierre Is Nothing And mv.Tipo <> CInt(Utilidades.TipoMovimiento.Regularizacion)
                        Dim EntradaAcPrevios = mvsR.Sum(Function(mv) mv.ImporteEntrada)
                        Dim SalidaAcPrevios = mvsR.Sum(Function(mv) mv.ImporteSalida)

                        Dim PagadoAgrupado As Double = EntradaAcPrevios.GetValueOrDefault + AcPreviosImporte.GetValueOrDefault
                        Dim DevueltoAgrupado As Double = SalidaAcPrevios.GetValueOrDefault + AcPreviosDevuelto.GetValueOrDefault
                    End If
                Else
                    ' ObtieneApuntes rewraps this, and the calling handlers show it in a message
                    ' box.
                    Throw New Exception("Seleccione primero la caja")
                End If
                ' Sorts by day, then by Num. For example, a receipt numbered 1 and a movement
                ' numbered 7 on the same day keep that order, so within a day payments come first,
                ' then returns, then movements.
                l = l.OrderBy(Function(x) x.Fecha).ThenBy(Function(x) x.idApunte).ToList
                gc.ItemsSource = l

                'Bucle para marcar los registros seleccionados
                Dim rw As Integer
                ' Pre-selects each row that already has a supervision date, so the selection
                ' starts from the stored state that EstableceConciliacion later reads back.
                For vi = 0 To gc.VisibleRowCount - 1
                    rw = gc.GetRowHandleByVisibleIndex(vi)
                    MarcaSeleccionados(rw)
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Group rows hold no Apuntes, so the method recurses into their children until it reaches data
    ''' rows, which also covers nested groups.
    ''' </summary>
    Private Sub MarcaSeleccionados(rw As Integer)
        If Not gc.IsGroupRowHandle(rw) Then
            Dim ap = CType(gc.GetRow(rw), Apuntes)
            If ap.FechaSupervision IsNot Nothing Then gc.SelectItem(rw)
        Else
            For rch = 0 To gc.GetChildRowCount(rw) - 1
                MarcaSeleccionados(gc.GetChildRowHandle(rw, rch))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any change to the range rebuilds the rows. Errors such as having no permitted box are shown
    ''' to the user rather than thrown.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        Try
            ObtieneApuntes()
            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        Try
            ObtieneApuntes()
            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Both checkbox states reload, because ObtieneApuntes reads the checkbox when it filters
    ''' supervised entries.
    ''' </summary>
    Private Sub cbIncluirSupervisados_Checked(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ObtieneApuntes()
            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub cbIncluirSupervisados_Unchecked(sender As Object, e As Windows.RoutedEventArgs)
        Try
            ObtieneApuntes()
            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Commits pending cell edits first so the grid state read below is final.
        tv.CommitEditing()
        ' One timestamp is taken for the whole save, so every row newly marked in this pass gets
        ' the same supervision date.
        Dim ahora = Comun.AhoraMysql(bd)
        ' Clears the filter so that every row is visible. The loop below reaches only visible
        ' rows, and a row hidden by the filter would keep its old flags.
        gc.FilterCriteria = Nothing

        For vi = 0 To gc.VisibleRowCount - 1
            Dim rw As Integer = gc.GetRowHandleByVisibleIndex(vi)

            If Not gc.IsGroupRowHandle(rw) Then
                EstableceConciliacion(rw, ahora)
            Else
                For rch = 0 To gc.GetChildRowCount(rw) - 1
                    EstableceConciliacion(gc.GetChildRowHandle(rw, rch), ahora)
                Next
            End If
        Next

        ' Changes are written only after all rows are processed, through a single SaveChanges.
        bd.SaveChanges()
        ' Reloads with DatosCargados already True, so only the rows are rebuilt. While the
        ' supervised filter is off, newly marked rows drop out of the list.
        EstableceDataContext(DataContext)
    End Sub

    ''' <summary>
    ''' Maps one grid row back to its entity by Tipo and sets or clears the matching flag and date
    ''' from the row's selection. A flag already in the wanted state is left alone, so a supervised
    ''' row that stays selected keeps its first supervision date, while deselecting clears both flag
    ''' and date.
    ''' </summary>
    Private Sub EstableceConciliacion(rw As Integer, ahora As Date)
        Dim ap As Apuntes
        If Not gc.IsGroupRowHandle(rw) Then
            ap = CType(gc.GetRow(rw), Apuntes)
            Select Case ap.Tipo
                Case Utilidades.TipoMovimiento.Recibo
                    ' First throws if the receipt cannot be found, which ends the save before
                    ' SaveChanges is reached.
                    Dim rec = bd.recibos.First(Function(x) x.idrecibo = ap.idMovimientoORecibo)
                    If tv.IsRowSelected(rw) Then
                        If Not rec.Supervisado Then
                            rec.Supervisado = True
                            rec.FechaSupervision = ahora
                        End If
                    Else
                        If rec.Supervisado Then
                            rec.Supervisado = False
                            rec.FechaSupervision = Nothing
                        End If
                    End If
                Case Utilidades.TipoMovimiento.Devolucion
                    ' Returns use their own flag and date, so reconciling a return does not change
                    ' the payment's supervision.
                    Dim rec = bd.recibos.First(Function(x) x.idrecibo = ap.idMovimientoORecibo)
                    If tv.IsRowSelected(rw) Then
                        If Not rec.DevolucionSupervisada Then
                            rec.DevolucionSupervisada = True
                            rec.FechaSupervisionDevolucion = ahora
                        End If
                    Else
                        If rec.DevolucionSupervisada Then
                            rec.DevolucionSupervisada = False
                            rec.FechaSupervisionDevolucion = Nothing
                        End If
                    End If
                Case Else
                    ' Every other Tipo is a cash movement, found by its idMovimiento.
                    Dim mo = bd.movimientoscaja.First(Function(x) x.idMovimiento = ap.idMovimientoORecibo)
                    If tv.IsRowSelected(rw) Then
                        If Not mo.Supervisado Then
                            mo.Supervisado = True
                            mo.FechaSupervision = ahora
                        End If
                    Else
                        If mo.Supervisado Then
                            mo.Supervisado = False
                            mo.FechaSupervision = Nothing
                        End If
                    End If
            End Select
        Else
            ' Same recursion as MarcaSeleccionados. The save loop expands only a group's direct
            ' children, so deeper groups are reached through here.
            For rch = 0 To gc.GetChildRowCount(rw) - 1
                EstableceConciliacion(gc.GetChildRowHandle(rw, rch), ahora)
            Next
        End If
    End Sub
End Class
