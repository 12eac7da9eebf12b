' A WPF user control that edits one product record inside the ApCabLin header/lines host, which
' drives it through IApCabLin. The host hands itself over through EstableceApCabLin and gets the
' context from ObtieneContexto. That context is stored in bd, and ObtienePermisos and
' EstableceOrigenDatosAuxiliares query bd, so both calls must come first. ObtieneDataContext loads
' or creates the product and binds the movement, stock and invoice grids. The host's events then
' drive the post-save update, the deletion and the opening of related editors from invoice cells.
Imports System.Linq.Expressions
Imports bdGarlaVan
Imports tsl5
Imports tsWPF


Public Class ucProducto
    Implements IApCabLin

    Private bd As calnoriaEntities
    Private WithEvents apCL As ApCabLin
    Private ActualizaStock As Boolean

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Producto"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idProducto"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "productos"
        End Get
    End Property


    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub


    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' The context opened here is the one every other query in this control goes through, and
        ' it is also returned to the host.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), True, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from key "AP.PRODUCTOS" for the host's user, so apCL must already be
        ' set.
        Return Comun.ObtienePermisos(bd, "AP.PRODUCTOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim operacion As productos = apCL.DataContext
        Return operacion.Descripcion
    End Function


    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Families and VAT types both come from the enumerations table, told apart only by group
        ' code.
        cbFamilia.ItemsSource = bd.enumeraciones.Where(Function(x) x.gruposenumeraciones.Grupo = "FAMPRO").ToList
        cbLibro.ItemsSource = bd.libros.OrderBy(Function(x) x.Titulo).ToList
        cbTipoIva.ItemsSource = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "TIPIVA").ToList
        cbCentro.ItemsSource = bd.centrosacademicos.ToList
        Dim operacion As productos = DataContext
        ' If some movement has a teacher, the list is limited to those teachers; otherwise all
        ' teachers are offered.
        If operacion.movimientosproductos.Where(Function(x) x.idProfesor IsNot Nothing).Any Then
            ' GroupBy plus First yields distinct ids: movements with teachers 3, 3, 7 and one
            ' without give {3, 7}.
            Dim profs = operacion.movimientosproductos.Where(Function(x) x.idProfesor IsNot Nothing).GroupBy(Function(x) x.idProfesor).Select(Function(g) g.First.idProfesor)
            Me.cbProfesores.ItemsSource = Comun.ObtieneListaProfesores(bd, profs.ToArray)
        Else
            Me.cbProfesores.ItemsSource = Comun.ObtieneListaProfesores(bd)
        End If
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim producto As productos
        ' A new product leaves gcFacturas unassigned, so it keeps whatever source it had before.
        If ValorCampoIndice Is Nothing Then
            producto = New productos
        Else
            Dim idProducto As Integer = ValorCampoIndice
            ' First throws if no product has this id.
            producto = bd.productos.Where(Function(p) p.idProducto = idProducto).First
            gcFacturas.ItemsSource = bd.detallesfacturas.Where(Function(x) x.idProducto = producto.idProducto).OrderBy(Function(X) X.facturas.FechaEmision).ToList
        End If

        ' The grids bind to the product's own navigation collections, so rows edited there belong
        ' to the entity tracked by bd.
        gcEntradasSalidas.ItemsSource = producto.movimientosproductos
        gcStocks.ItemsSource = producto.stocks
        Return producto
    End Function

#Region "ApCL"
    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim producto As productos = DataContext
        ' Runs after the host saves, using the same context that loaded the product.
        producto.ActualizaProducto(bd)

    End Sub

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Grid and column names are lowercased so the Case labels match regardless of casing.
        Dim nombreGC As String = Celda.View.DataControl.Name.ToLower
        Select Case nombreGC
            Case "gcfacturas"
                Select Case Celda.Column.FieldName.ToLower

                    Case "idfactura", "facturas.numerofactura"
                        Dim MiObjeto As facturas = CType(Celda.RowData.Row, detallesfacturas).facturas
                        Dim uc As New ucFactura
                        ' The hosting window is cast to dxwInicio so its document group can
                        ' receive the new tab.
                        Dim w = CType(Window.GetWindow(Me), dxwInicio)
                        Comun.AbrirUcCL(uc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, MiObjeto.idFactura, True)
                        Exit Sub

                    Case "facturas.alumnos.nombrecompletomayusculas", "facturas.razonsocial"
                        Dim MiObjeto As facturas = CType(Celda.RowData.Row, detallesfacturas).facturas
                        ' Invoices without a student open nothing, even when the company-name cell
                        ' is clicked.
                        If MiObjeto.idAlumno.HasValue Then
                            Dim uc As New ucAlumno
                            Dim w = CType(Window.GetWindow(Me), dxwInicio)
                            Comun.AbrirUcCL(uc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, MiObjeto.idAlumno, True)
                        End If
                        Exit Sub
                End Select
        End Select
        Return
    End Sub


    Private Sub tvMovimientos_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvMovimientos.InitNewRow
        ' New movement rows start dated with the current date and time.
        gcEntradasSalidas.SetCellValue(e.RowHandle, "Fecha", Now)
    End Sub

#End Region

    Private Sub tvMovimientos_ShowingEditor(sender As Object, e As DevExpress.Xpf.Grid.ShowingEditorEventArgs) Handles tvMovimientos.ShowingEditor
        ' Outside that row handle, a movement already stored (idMovimiento above zero) cannot be
        ' edited; only rows with id zero or less open an editor.
        If e.RowHandle <> -2147483647 Then
            Dim mp As movimientosproductos = gcEntradasSalidas.GetRow(e.RowHandle)
            If mp.idMovimiento > 0 Then
                e.Cancel = True
                e.Handled = True
            End If
        End If

    End Sub

    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        ' Cancelar = True stops the host's own delete. The row is removed with direct SQL by id,
        ' then the host moves from Borrado to Lectura.
        Cancelar = True
        Dim producto As productos = DataContext
        bd.ExecuteStoreCommand("DELETE FROM PRODUCTOS WHERE IDPRODUCTO={0}", producto.idProducto)
        apCL.CambiarEstado(EstadosCablin.Borrado, EstadosCablin.Lectura, True)

    End Sub

End Class
