' Builds a screen, hosted in the ApCabLin framework, that generates student invoices for a chosen
' month, year and academic centre, lists them in a grid and saves the selected ones.
' ObtieneContexto creates the shared context `bd`; permissions, the centre list, the default dates
' and saving all use it, so it must exist before they run. On load, the framework's standard
' buttons are hidden and a custom save button is added. Action 1 fills `fras` from the generator,
' and the save button adds the selected invoices to `bd` and persists them.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports bdGarlaVan
Imports tsWPF
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core

Public Class ucGeneracionfacturas
    Implements IApCabLin
    ''' <summary>
    ''' Shared context, assigned only in ObtieneContexto; every other data access in this class goes
    ''' through it.
    ''' </summary>
    Dim bd As calnoriaEntities
    ''' <summary>
    ''' Candidate invoices bound to the grid; each generation run clears it and then replaces it
    ''' with the generator's list.
    ''' </summary>
    Dim fras As New List(Of facturasSeleccionable)
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Custom save button; it is enabled only after a run that produced invoices and is disabled
    ''' once saving starts.
    ''' </summary>
    Dim bi As BarButtonItem
    ''' <summary>
    ''' The screen edits no base table, so the standard save, delete, new, state and refresh buttons
    ''' are hidden and only the custom save button acts on data.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False
        apCL.ContenedorCL.btActualizar.IsVisible = False

        bi = New BarButtonItem With {.Name = "btGuardarfacturas", .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/Images/Save/Save_16x16.png")), .Hint = "Guardar Facturas seleccionadas"}
        bi.IsEnabled = False
        apCL.ContenedorCL.BarraBotones.Items.Add(bi)
        Dim ili As BarButtonItemLink = New BarButtonItemLink With {.Name = "ilGuardarfacturas"}
        ili.BarItemName = bi.Name
        ' Inserting at Count - 1 places the new link just before the bar's current last link.
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Insert(apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Count - 1, ili)

        AddHandler bi.ItemClick, AddressOf Guardarfacturas_ItemClick
    End Sub


    ''' <summary>
    ''' Validation failures are raised as exceptions so that the single catch block shows them as a
    ''' message.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    If cbMes.EditValue Is Nothing Then Throw New Exception("El mes es obligatorio")
                    If teAnno.EditValue Is Nothing Then Throw New Exception("El año es obligatorio")
                    ' Accepts only years 2014 to 2100, so 2013 or 2101 is rejected.
                    If teAnno.EditValue < 2014 Or teAnno.EditValue > 2100 Then Throw New Exception("El año parece ser erroneo")
                    fras.Clear()
                    ' A centre value of 0 is the "all centres" entry added in
                    ' EstableceOrigenDatosAuxiliares.
                    Dim g As Generacionfacturas = New Generacionfacturas(apCL.dcn.BasesDatos(0), CInt(teAnno.EditValue), CInt(cbMes.EditValue), CDate(deFechaFactura.EditValue), CInt(cbCentro.EditValue))
                    g.Iniciar()
                    ' The generator reports failure through its ex property rather than by
                    ' throwing, so it is rethrown here.
                    If g.ex IsNot Nothing Then Throw g.ex
                    fras = g.facturasGeneradas
                    gcfras.ItemsSource = fras
                    gcfras.RefreshData()
                    ' The button state is set before the empty check, so an empty run leaves the
                    ' button disabled and then shows its message.
                    bi.IsEnabled = fras.Count > 0
                    If fras.Count = 0 Then Throw New Exception("No hay nada que generar")
                    ' Every row starts selected, so saving covers all generated invoices unless
                    ' the user deselects some.
                    gcfras.SelectAll()

            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' A click on the company-name or student-name cell opens the student screen for the student in
    ''' the grid's current row.
    ''' </summary>
    Private Sub apCL_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "factura.razonsocial", "alumno.nombrecompletomayusculas"
                Dim IdAlumnoSeleccionado As Integer = CType(gcfras.CurrentItem, facturasSeleccionable).Alumno.idAlumno
                Dim ufc As New ucAlumno
                ' The cast requires the host window to be a dxwInicio; any other window throws
                ' here.
                Dim w As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(ufc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, IdAlumnoSeleccionado, True)
        End Select
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Editando
            Case EstadosCablin.Visualizando
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Generación Facturas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Stores the new context in `bd` as well as returning it to the framework.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GENERARFACTURAS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Generación de Facturas"
    End Function

    Private Sub Guardarfacturas_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Guardando Facturas por favor espere ...")

            ' Commits any cell still being edited, so an amount that is being typed is included in
            ' the save.
            gcfras.View.CommitEditing()

            If gcfras.SelectedItems.Count = 0 Then Throw New Exception("Seleccione alguna factura que guardar")
            bi.IsEnabled = False

            ' Copies the edited Importe into the base amount, the first detail line's price and
            ' amount, and the pending amount; for example, Importe 120 sets all four to 120. First
            ' throws if an invoice has no detail lines.
            For Each f As facturasSeleccionable In gcfras.SelectedItems
                f.Factura.BaseImponible = f.Factura.Importe
                f.Factura.detallesfacturas.First.Precio = f.Factura.Importe
                f.Factura.detallesfacturas.First.Importe = f.Factura.Importe
                f.Factura.ImportePendiente = f.Factura.Importe
                bd.facturas.AddObject(f.Factura)
            Next
            ' All selected invoices are persisted with one SaveChanges call.
            bd.SaveChanges()
            DevExpress.Xpf.Core.DXSplashScreen.Close()
            DXMessageBox.Show(gcfras.SelectedItems.Count.ToString & " Facturas Generadas.", "Generación de facturas")
            bd.Connection.Close()
        Catch ex As Exception
            ' Detaches every entity still marked Added, so a failed batch is not left pending in
            ' the shared context.
            For Each pendiente In bd.ObjectStateManager.GetObjectStateEntries(System.Data.EntityState.Added).ToList
                If pendiente.Entity IsNot Nothing Then bd.Detach(pendiente.Entity)
            Next
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            DXMessageBox.Show(Me, ex.Message, "Error")
        End Try
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' Lists the real centres plus a pseudo-entry with id 0, which is selected by default.
        Dim centros As List(Of centrosacademicos) = (From c In bd.centrosacademicos Select c).ToList
        centros.Add(New centrosacademicos With {.idCentroAcademico = 0, .Descripcion = "** TODOS LOS CENTROS **"})
        cbCentro.ItemsSource = centros
        cbCentro.EditValue = 0
    End Sub

    ''' <summary>
    ''' Only initialises the controls and the action list; it returns no data context object.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        gcfras.ItemsSource = fras
        cbMes.ItemsSource = tsl5.Utilidades.Meses()
        Dim ac As New List(Of Accion)
        ac.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FACTURAS DE ALUMNOS"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = ac
        apCL.ContenedorCL.beAcciones.EditValue = ac.First.idAccion

        ' The default year and invoice date come from the database's clock, through AhoraMysql,
        ' not from the local machine.
        Dim ahora As DateTime = Comun.AhoraMysql(bd)

        teAnno.EditValue = ahora.Year
        deFechaFactura.EditValue = ahora

        Return Nothing
    End Function

    ''' <summary>
    ''' Moves the grid's current column to the amount column.
    ''' </summary>
    Private Sub sf_gotfocus(sender As Object, e As RoutedEventArgs)
        gcfras.CurrentColumn = gcImporte
    End Sub

End Class

''' <summary>
''' Grid row model that pairs a student with an invoice that is built but not yet saved; Seleccionar
''' defaults to true.
''' </summary>
Public Class facturasSeleccionable
    Inherits System.Data.Objects.DataClasses.EntityObject

    Public Property Seleccionar As Boolean = True
    Public Property Alumno As alumnos
    Public Property CentroAcademico As String
    Public Property DescripcionClase As String
    Public Property Factura As facturas
    Public Property AñoMes As Integer
End Class
