Imports System.Windows.Media.Imaging
Imports bdGarlaVan.Utilidades
Imports tsl5.Datos
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports DevExpress.Xpf.NavBar

Public Class ucGeneracionfacturasMatricula
    Implements IApCabLin
    Private bd As calnoriaEntities
    Dim fras As new List(Of facturasSeleccionable)
    Private WithEvents apCL As ApCabLin

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The standard buttons are hidden, so saving only goes through the button added below.
        apCL.ContenedorCL.btGuardar.IsVisible = False
        apCL.ContenedorCL.btEliminar.IsVisible = False
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False
        apCL.ContenedorCL.btActualizar.IsVisible = False
        ' Starts disabled, because there is nothing to save until a generation returns invoices.
        bi = New BarButtonItem With {.Name = "btGuardarfacturas", .Glyph = New BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/Images/Save/Save_16x16.png")), _
                                        .Hint = "Guardar Facturas seleccionadas", .IsEnabled = False}
        apCL.ContenedorCL.BarraBotones.Items.Add(bi)
        Dim il As New BarButtonItemLink With {.Name = "ilGuardarfacturas", .BarItemName = bi.Name}
        ' Count - 1 puts the new button before the last existing link of the first bar, so that
        ' link stays at the end.
        apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Insert(apCL.ContenedorCL.BarraBotones.Bars(0).ItemLinks.Count - 1, il)
        AddHandler bi.ItemClick, AddressOf Guardarfacturas_ItemClick
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try

            Select Case idAccion

                Case 1
                    fras.Clear()
                    Dim generacion As New GeneracionfacturasMatricula(apCL.dcn.BasesDatos(0), deFechaMatriculaInicial.EditValue, deFechaFactura.EditValue)

                    generacion.Iniciar()

                    ' Generation reports its failure through ex instead of throwing. It is
                    ' rethrown here so the catch below shows the message.
                    If generacion.ex IsNot Nothing Then
                        Throw generacion.ex

                    Else
                        fras = generacion.facturasGeneradas
                        gcfras.ItemsSource = fras
                        gcfras.RefreshData()
                        bi.IsEnabled = fras.Count > 0
                        ' An empty result is reported through the catch as a message, after the
                        ' grid has been emptied and the save button disabled.
                        If fras.Count = 0 Then Throw New Exception("No hay nada que generar")


                    End If
            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' Za pantailan dauden botoien eta menuetako itemen enable eta disable funtzioak hemen aktiba daitezke estadoaren arabera.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Buscando
            Case EstadosCablin.Consultando
        End Select
    End Sub
    ''' <summary>
    ''' Devuelve el titulo de la pantalla. Aparece en la pestaña de la ventana que lo contiene.
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Generación Facturas"
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el campo que ha de usarse como indice en la ventana de consulta o vacio si no tiene.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Si el campo indice no es numerico, indica cual es el nombre de la tabla principal para buscar su valor a partir del maximo.
    ''' </summary>
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Almacena la referenci a al objeto de Gestion que contiene esta instancia.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Devuelve el tipo de contexto requerido para las pantallas de gestión en las que este soportada.
    ''' </summary>
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto

        ' bd is created only here. ObtienePermisos, ObtieneDataContext and saving all use it, so
        ' this must run before them.
        bd = NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' La ventana de Gestion llama esta funcion tras crear la instancia del control que para asignar los permisos de usuario.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GENERARFACTURAS", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Devuelve el titulo que aparecera en la pestaña de la ventana que contiene este control
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Generación de Facturas"
    End Function
    Dim bi As BarButtonItem

    Private Sub Guardarfacturas_ItemClick(sender As Object, e As ItemClickEventArgs)
        Try
            DXSplashScreen.Show(Of SplashScreenTecnosis)()

            DXSplashScreen.SetState("Guardando Facturas por favor espere ...")
            ' Pushes any checkbox edit still open in the grid into Seleccionar, so the filter
            ' below sees the user's last change.
            Me.gcfras.View.CommitEditing()

            ' Disabled before saving so a second click cannot add the same invoices to bd again.
            ' Only a new generation with results enables it again.
            bi.IsEnabled = False

            ' Only the rows the user ticked are saved, so the reported count can be lower than the
            ' number generated.
            Dim res = fras.Where(Function(f) f.Seleccionar).ToList

            For Each p In res
                bd.facturas.AddObject(p.Factura)
                bd.matriculas.First(Function(m) m.idmatricula = p.Factura.idMatricula).facturas1 = p.Factura
            Next

            bd.SaveChanges()


            DXSplashScreen.Close()
            DXMessageBox.Show((res.Count).ToString & " Facturas Generadas.", "Generación de Facturas")

            bd.Connection.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            For Each entrada In bd.ObjectStateManager.GetObjectStateEntries(System.Data.EntityState.Added).ToList
                If Not entrada.IsRelationship Then bd.Detach(entrada.Entity)
            Next
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Me.gcfras.ItemsSource = Me.fras
        Dim acciones As New List(Of tsWPF.Accion)
        ' idAccion 1 must match Case 1 in apCL_EjecutarAccion, or the action does nothing.
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR Facturas DE MATRÍCULAS PENDIENTES"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion

        ' The invoice date defaults to the value Comun.AhoraMysql returns for bd. The user can
        ' still change it.
        deFechaFactura.EditValue = Comun.AhoraMysql(bd)
        Return Nothing
    End Function

    Private Sub TableView_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)

    End Sub


End Class
