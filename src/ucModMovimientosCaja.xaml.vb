' Shows cash movements in an editable grid, filtered by cash box, date range and a pending-only
' check box, and saves edits made to them. The host must call EstableceApLin and ObtieneContexto
' first, because permissions read ApLineas and every query and the save use the context bd.
' EstableceDataContext then fills the combos and the grid. Each filter change rebuilds the list
' through ObtieneMovimientos. ApLineas_Cargado adds a save button that writes the shared context's
' pending changes.
Imports System.Data.SqlClient
Imports System.Data.Objects
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports System.Windows
Imports tsl5.Datos
Imports bdGarlaVan
Public Class ucModMovimientosCaja
    Implements IApLineas

    ''' <summary>
    ''' Grid rows and combo lists all come from this one context, so the SaveChanges call in
    ''' Guardar_ItemClick writes edits made to the grid rows.
    ''' </summary>
    Dim bd As calnoriaEntities

    Private WithEvents ApLineas As ApLineas
    Dim ListadoCajas As List(Of Integer)
    ''' <summary>
    ''' While False, ObtieneMovimientos returns Nothing without querying. cbSoloPendientes_Checked
    ''' clears it so that its own date assignments do not each run a query.
    ''' </summary>
    Dim DatosCargados As Boolean

    Private TotalPagado, TotalDevuelto, TotalPagadoAgrupado, TotalDevueltoAgrupado As Double


    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Mod. Movimientos de Caja"
        End Get
    End Property

    ''' <summary>
    ''' Only cash boxes with no FechaBaja are offered, ordered by description. Errors are shown in a
    ''' message box instead of being propagated.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim lstCajas = bd.cajas.Where(Function(c) c.FechaBaja Is Nothing).OrderBy(Function(c) c.Descripcion).ToList

            cbCaja.ItemsSource = lstCajas
            ' Set before the first grid load, so ObtieneMovimientos actually queries.
            DatosCargados = True

            cbCentro.ItemsSource = bd.centrosacademicos.ToList

            gc.ItemsSource = ObtieneMovimientos()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property


    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' Uses the first database of the connection data, and the result is kept in bd for every
        ' later call.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.MODMOVIMIENTOSCAJA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return ""
    End Function

    ''' <summary>
    ''' Narrows the query one filter at a time and runs it once at the end. Errors are rethrown with
    ''' the same message and the original kept as the inner exception.
    ''' </summary>
    Private Function ObtieneMovimientos() As List(Of movimientoscaja)
        Try
            If DatosCargados Then

                ' An empty selection or a value of 0 means every cash box.
                Dim idCaja As Integer? = DirectCast(cbCaja.EditValue, Integer?)

                Dim movimientos As IEnumerable(Of movimientoscaja)
                ' Both branches exclude the Devuelto, Pagado and DevueltoTarjeta types, so only
                ' other movement types are listed.
                If idCaja.HasValue AndAlso idCaja <> 0 Then
                    movimientos = From mv In bd.movimientoscaja
                                  Where mv.idCaja = idCaja And
                                        mv.Tipo <> Utilidades.TipoMovimiento.Devuelto And
                                        mv.Tipo <> Utilidades.TipoMovimiento.Pagado And
                                        mv.Tipo <> Utilidades.TipoMovimiento.DevueltoTarjeta
                Else
                    movimientos = From mv In bd.movimientoscaja
                                  Where mv.Tipo <> Utilidades.TipoMovimiento.Devuelto And
                                        mv.Tipo <> Utilidades.TipoMovimiento.Pagado And
                                        mv.Tipo <> Utilidades.TipoMovimiento.DevueltoTarjeta
                End If
                ' Pending means the movement has no idMovimientoCierre yet.
                If cbSoloPendientes.IsChecked.Value Then
                    movimientos = movimientos.Where(Function(x) Not x.idMovimientoCierre.HasValue)
                End If
                If teFechaInicial.EditValue IsNot Nothing Then
                    Dim FInic = DirectCast(teFechaInicial.EditValue, Date).Date
                    ' Any time of day is dropped, so a start value of 14:30 becomes 00:00:00 of
                    ' that day and the whole first day is included.
                    FInic = New Date(FInic.Year, FInic.Month, FInic.Day, 0, 0, 0)
                    movimientos = movimientos.Where(Function(mv) mv.Fecha >= FInic)
                End If
                If teFechaFinal.EditValue IsNot Nothing Then
                    Dim FFin = DirectCast(teFechaFinal.EditValue, Date).Date
                    ' The end moves to 23:59:59 of the chosen day, so movements later that same
                    ' day still pass.
                    FFin = New Date(FFin.Year, FFin.Month, FFin.Day, 23, 59, 59)
                    movimientos = movimientos.Where(Function(mv) mv.Fecha <= FFin)
                End If

                ' Because movimientos is typed IEnumerable, the Where calls added after the first
                ' query are applied in memory to the rows it returns.
                Dim ret = movimientos.ToList

                Return ret
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Function


    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        gc.ItemsSource = ObtieneMovimientos()
        ' The control's DataContext is also pointed at the new list.
        Me.DataContext = gc.ItemsSource
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        gc.ItemsSource = ObtieneMovimientos()
        Me.DataContext = gc.ItemsSource
    End Sub

    ''' <summary>
    ''' Unlike the date handlers, this one catches errors, shows them and passes them to
    ''' Comun.GeneraRegistroCorreoExcepcion.
    ''' </summary>
    Private Sub cbCaja_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCaja.EditValueChanged
        Try

            gc.ItemsSource = ObtieneMovimientos()
            Me.DataContext = gc.ItemsSource
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
            Comun.GeneraRegistroCorreoExcepcion(Nothing, ex, "cbCaja_EditValueChanged.", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Checking clears both dates, so every pending movement is shown. Unchecking fills any empty
    ''' date with the current time, which limits the view to today.
    ''' </summary>
    Private Sub cbSoloPendientes_Checked(sender As Object, e As RoutedEventArgs)
        If teFechaInicial Is Nothing Then Exit Sub ' IsChecked="True" of the XAML raises Checked inside InitializeComponent
        ' The date assignments below raise EditValueChanged, and those reloads return Nothing
        ' until the single reload at the end.
        DatosCargados = False
        If Not cbSoloPendientes.IsChecked And teFechaInicial.EditValue Is Nothing Then teFechaInicial.EditValue = Now
        If Not cbSoloPendientes.IsChecked And teFechaFinal.EditValue Is Nothing Then teFechaFinal.EditValue = Now
        If cbSoloPendientes.IsChecked Then teFechaInicial.EditValue = Nothing
        If cbSoloPendientes.IsChecked Then teFechaFinal.EditValue = Nothing
        DatosCargados = True
        gc.ItemsSource = ObtieneMovimientos()
        Me.DataContext = gc.ItemsSource
    End Sub

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Builds the save button and links it at index 0 of the first bar, which places it before
        ' the existing buttons.
        Dim btGuardar As New BarButtonItem With {.Name = "btGuardar", .Glyph = New Media.Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png")), .Hint = "Guardar", .IsEnabled = True}
        ApLineas.ContenedorL.BarraBotones.Items.Add(btGuardar)

        Dim ilGuardar As New BarButtonItemLink With {.Name = "ilGuardar", .BarItemName = btGuardar.Name}
        ApLineas.ContenedorL.BarraBotones.Bars.Item(0).ItemLinks.Insert(0, ilGuardar)
        AddHandler btGuardar.ItemClick, AddressOf Guardar_ItemClick

        ' Only the centre column is made editable here, and its values come from cbCentro's list
        ' of academic centres.
        gcCentro.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcCentro.ReadOnly = False
    End Sub

    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Writes every pending change tracked by bd, not only the centre edits.
        bd.SaveChanges()
    End Sub
End Class
