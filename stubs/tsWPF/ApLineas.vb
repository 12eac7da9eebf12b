' Stand-in for tsWPF (tsWPF assembly): ApLineas, the host of a list screen (IApLineas). It puts the
' screen under a toolbar in a DocumentPanel, applies the screen's permissions, makes the main grid
' read-only with a selection column, loads the list (EstableceDataContext), knows when the list
' holds edits not yet saved, and handles New, open (Enlazar), delete, refresh, selection, export,
' print templates and actions.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Objects
Imports DevExpress.Mvvm.UI.Interactivity
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.DragDrop

Namespace tsWPF

    Public Class ApLineas
        Implements IAnfitrion

        ''' <summary>FieldName of the selection column added to the main grid.</summary>
        Public Const CampoSeleccion As String = "tsWPF_Seleccionar"

        Private _Rejilla As tsGridControl
        Private _ColumnaSeleccion As GridColumn
        Private _ListaMovida As Boolean

        Public Event Cargado()
        Public Event Enlazar(Celda As EditGridCellData, Defecto As Boolean)
        Public Event EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)
        Public Event ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer)
        Public Event InvertirSeleccion()
        Public Event SeleccionMultipleHabilitadoCambiado(Habilitar As Boolean)

        Public Sub New(Pantalla As IApLineas, GrupoDocumentos As DocumentGroup, dcfg As tsl5.Datos.DatosConfiguracionCliente,
                       dcn As tsl5.Datos.DatosConexionCliente, dsc As tsl5.Datos.DatosSesionCliente, OtrosParametros As String)
            Me.Pantalla = Pantalla
            Me.dcfg = dcfg
            Me.dcn = dcn
            Me.dsc = dsc
            Me.OtrosParametros = If(OtrosParametros, "")
            ContenedorL = New ContenedorApLineas(TryCast(Pantalla, UIElement))
            DocPanel = New DocumentPanel With {.Caption = Pantalla.Titulo, .Content = ContenedorL, .Tag = "lista|" & Guid.NewGuid.ToString}
            AddHandler ContenedorL.btNuevo.ItemClick, AddressOf btNuevo_ItemClick
            AddHandler ContenedorL.btEliminar.ItemClick, AddressOf btEliminar_ItemClick
            AddHandler ContenedorL.btActualizar.ItemClick, AddressOf btActualizar_ItemClick
            AddHandler ContenedorL.btSeleccionar.ItemClick, AddressOf btSeleccionar_ItemClick
            AddHandler ContenedorL.btInvertir.ItemClick, AddressOf btInvertir_ItemClick
            AddHandler ContenedorL.btImprimir.ItemClick, AddressOf btImprimir_ItemClick
            AddHandler ContenedorL.btEjecutar.ItemClick, AddressOf btEjecutar_ItemClick
            AddHandler ContenedorL.btExportar.ItemClick, AddressOf btExportar_ItemClick
        End Sub

        Public ReadOnly Property Pantalla As IApLineas
        Public ReadOnly Property DocPanel As DocumentPanel Implements IAnfitrion.DocPanel
        Public ReadOnly Property ContenedorL As ContenedorApLineas
        Public ReadOnly Property dcfg As tsl5.Datos.DatosConfiguracionCliente
        Public ReadOnly Property dcn As tsl5.Datos.DatosConexionCliente
        Public ReadOnly Property dsc As tsl5.Datos.DatosSesionCliente
        Public ReadOnly Property OtrosParametros As String
        Public ReadOnly Property Contexto As ObjectContext
        Public ReadOnly Property Permisos As New Permisos
        ''' <summary>The list shown (what EstableceDataContext gave).</summary>
        Public Property DataContext As Object
        Public Property Refrescar As Boolean Implements IAnfitrion.Refrescar
        ''' <summary>Key field of the rows (ObtieneCampoIndice).</summary>
        Public ReadOnly Property CampoIndice As String
        ''' <summary>The rows ticked in the selection column, by key.</summary>
        Public ReadOnly Property ElementosSeleccionados As New SeleccionElementos

#Region " Opening and loading "

        ''' <summary>
        ''' Hands the screen this host, gets its context and permissions (False, and nothing more, when
        ''' the user may not consult it), prepares the main grid, loads the list and raises Cargado.
        ''' </summary>
        Public Function Abrir() As Boolean
            Pantalla.EstableceApLin(Me)
            _Contexto = Pantalla.ObtieneContexto(dcn)
            _Permisos = If(Pantalla.ObtienePermisos(), New Permisos)
            If Not Permisos.Consultar Then Return False
            _Rejilla = Pantalla.ObtieneRejilla()
            _CampoIndice = If(Pantalla.ObtieneCampoIndice(), "")
            PreparaRejilla()
            AplicaPermisos()
            CargaLista(False)
            RaiseEvent Cargado()
            DocPanel.Caption = Pantalla.Titulo
            Comun.Anfitriones.Add(Me)
            Return True
        End Function

        Private Sub CargaLista(BackGround As Boolean)
            Dim dc As Object = Nothing
            Pantalla.EstableceDataContext(dc, BackGround)
            ' The list given back becomes the screen's DataContext; a screen that gives none back
            ' may have set its DataContext itself.
            Dim fe = TryCast(Pantalla, FrameworkElement)
            If fe IsNot Nothing Then
                If dc IsNot Nothing Then fe.DataContext = dc Else dc = fe.DataContext
            End If
            DataContext = dc
            If _Rejilla IsNot Nothing Then _Rejilla.Contexto = Contexto
        End Sub

        ''' <summary>
        ''' The main grid: its columns read-only (Cargado handlers re-enable some), a hidden selection
        ''' column (shown by btSeleccionar), links → Enlazar, deletion through the context, its
        ''' ApLinBarButtonItems on the toolbar. A drop in a grid of the screen (rows the screen moves
        ''' in memory until it saves them) leaves the list moved until the main grid gets its rows
        ''' again.
        ''' </summary>
        Private Sub PreparaRejilla()
            If _Rejilla Is Nothing Then Return
            _Rejilla.SoloLectura = True
            _ColumnaSeleccion = _Rejilla.Columns.FirstOrDefault(Function(c) String.Equals(c.FieldName, CampoSeleccion, StringComparison.OrdinalIgnoreCase))
            If _ColumnaSeleccion Is Nothing Then
                _ColumnaSeleccion = New GridColumn With {.FieldName = CampoSeleccion, .Header = "Seleccionar"}
                _Rejilla.Columns.Insert(0, _ColumnaSeleccion)
            End If
            _ColumnaSeleccion.UnboundType = UnboundColumnType.Boolean
            For Each c In _Rejilla.Columns
                c.ReadOnly = c IsNot _ColumnaSeleccion
                c.AllowEditing = If(c Is _ColumnaSeleccion, DevExpress.Utils.DefaultBoolean.True, DevExpress.Utils.DefaultBoolean.False)
            Next
            _ColumnaSeleccion.Visible = False
            AddHandler _Rejilla.CustomUnboundColumnData, AddressOf Rejilla_CustomUnboundColumnData
            AddHandler _Rejilla.EnlaceSolicitado, AddressOf Rejilla_EnlaceSolicitado
            ContenedorL.AgregaBotonesRejilla(_Rejilla)
            For Each gc In ApCabLin.Descendientes(CType(Pantalla, DependencyObject)).OfType(Of DataControlBase)()
                For Each m In Interaction.GetBehaviors(gc).OfType(Of TreeListDragDropManager)()
                    AddHandler m.Drop, AddressOf Rejilla_Drop
                Next
            Next
            DependencyPropertyDescriptor.FromProperty(DataControlBase.ItemsSourceProperty, GetType(DataControlBase)).
                AddValueChanged(_Rejilla, Sub() _ListaMovida = False)
        End Sub

        Private Sub Rejilla_Drop(sender As Object, e As TreeListDropEventArgs)
            _ListaMovida = True
        End Sub

        ''' <summary>True when rows were moved and not reloaded, or the context holds changes not yet saved.</summary>
        Friend Function HayCambiosPendientes() As Boolean Implements IAnfitrion.HayCambiosPendientes
            Return _ListaMovida OrElse ApCabLin.CambiosPendientes(Contexto)
        End Function

        Private Sub AplicaPermisos()
            With ContenedorL
                .btNuevo.IsEnabled = Permisos.Nuevos
                .btEliminar.IsEnabled = Permisos.Eliminar
                .bePlantilla.IsEnabled = Permisos.Impresion
                .btImprimir.IsEnabled = Permisos.Impresion
                .beAcciones.IsEnabled = Permisos.Otros
                .btEjecutar.IsEnabled = Permisos.Otros
                .btExportar.IsEnabled = Permisos.Exportar
            End With
        End Sub

        ''' <summary>
        ''' Reloads the list through a new context of the screen (ObtieneContexto) and
        ''' EstableceDataContext(BackGround). p1 is accepted for the callers (a list has no auxiliaries).
        ''' </summary>
        Public Sub RefrescaUC(p1 As Boolean, BackGround As Boolean) Implements IAnfitrion.RefrescaUC
            _Contexto = Pantalla.ObtieneContexto(dcn)
            CargaLista(BackGround)
            Refrescar = False
        End Sub

#End Region

#Region " Selection "

        Private Function ClaveDe(Fila As Object) As Object
            If Fila Is Nothing OrElse CampoIndice = "" Then Return Fila
            Dim p = Fila.GetType.GetProperty(CampoIndice, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            Return If(p Is Nothing, Fila, p.GetValue(Fila, Nothing))
        End Function

        Private Sub Rejilla_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs)
            If e.Column IsNot _ColumnaSeleccion Then Return
            Dim clave = If(CampoIndice <> "", e.GetListSourceFieldValue(CampoIndice),
                           _Rejilla.GetRow(_Rejilla.GetRowHandleByListIndex(e.ListSourceRowIndex)))
            If e.IsGetData Then
                e.Value = ElementosSeleccionados.GetIsSelected(clave)
            Else
                ElementosSeleccionados.SetIsSelected(clave, CBool(If(e.Value, False)))
            End If
        End Sub

        Private Iterator Function Filas() As IEnumerable(Of Object)
            Dim fuente = If(_Rejilla Is Nothing, Nothing, TryCast(_Rejilla.ItemsSource, IEnumerable))
            If fuente Is Nothing Then Return
            For Each f In fuente
                Yield f
            Next
        End Function

        ''' <summary>A click on the check item has toggled IsChecked: the selection mode follows it.</summary>
        Private Sub btSeleccionar_ItemClick(sender As Object, e As ItemClickEventArgs)
            SeleccionCambiada()
        End Sub

        Private Sub SeleccionCambiada()
            Dim habilitar = ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault
            If _ColumnaSeleccion IsNot Nothing Then _ColumnaSeleccion.Visible = habilitar
            If Not habilitar Then ElementosSeleccionados.Limpiar()
            _Rejilla?.RefreshData()
            RaiseEvent SeleccionMultipleHabilitadoCambiado(habilitar)
        End Sub

        Private Sub btInvertir_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault Then
                ContenedorL.btSeleccionar.IsChecked = True
                SeleccionCambiada()
            End If
            For Each f In Filas()
                Dim clave = ClaveDe(f)
                ElementosSeleccionados.SetIsSelected(clave, Not ElementosSeleccionados.GetIsSelected(clave))
            Next
            _Rejilla?.RefreshData()
            RaiseEvent InvertirSeleccion()
        End Sub

#End Region

#Region " Toolbar "

        Private Sub btNuevo_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Permisos.Nuevos Then Ejecuta(Sub() Pantalla.Nuevo())
        End Sub

        Private Sub Rejilla_EnlaceSolicitado(Celda As EditGridCellData, Defecto As Boolean)
            RaiseEvent Enlazar(Celda, Defecto)
        End Sub

        ''' <summary>
        ''' Deletes the ticked rows (or, without selection, the current one) through the context,
        ''' after confirmation, and reloads the list.
        ''' </summary>
        Private Sub btEliminar_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Eliminar OrElse _Rejilla Is Nothing Then Return
            Dim aBorrar As List(Of Object)
            If ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault Then
                aBorrar = Filas().Where(Function(f) ElementosSeleccionados.GetIsSelected(ClaveDe(f))).ToList
            Else
                aBorrar = New List(Of Object)
                If _Rejilla.CurrentItem IsNot Nothing Then aBorrar.Add(_Rejilla.CurrentItem)
            End If
            If aBorrar.Count = 0 Then Return
            If DXMessageBox.Show("¿Desea eliminar " & aBorrar.Count & " registro(s)?", Pantalla.Titulo, MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then Return
            Ejecuta(Sub()
                        Dim entrada As ObjectStateEntry = Nothing
                        For Each f In aBorrar
                            If Contexto.ObjectStateManager.TryGetObjectStateEntry(f, entrada) Then Contexto.DeleteObject(f)
                        Next
                        Contexto.SaveChanges()
                        ElementosSeleccionados.Limpiar()
                        RefrescaUC(False, False)
                    End Sub)
        End Sub

        Private Sub btActualizar_ItemClick(sender As Object, e As ItemClickEventArgs)
            Ejecuta(Sub() RefrescaUC(False, False))
        End Sub

        Private Sub btImprimir_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Impresion OrElse ContenedorL.bePlantilla.EditValue Is Nothing Then Return
            Ejecuta(Sub() RaiseEvent ImprimirPlantilla(sender, e, CInt(ContenedorL.bePlantilla.EditValue)))
        End Sub

        Private Sub btEjecutar_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Otros OrElse ContenedorL.beAcciones.EditValue Is Nothing Then Return
            Ejecuta(Sub() RaiseEvent EjecutarAccion(sender, e, CInt(ContenedorL.beAcciones.EditValue)))
        End Sub

        ''' <summary>Exports the main grid to an Excel file the user names.</summary>
        Private Sub btExportar_ItemClick(sender As Object, e As ItemClickEventArgs)
            If Not Permisos.Exportar OrElse _Rejilla Is Nothing OrElse _Rejilla.View Is Nothing Then Return
            Dim nombre = If(GridExportar.GetNombre(_Rejilla), Pantalla.Titulo)
            Dim dlg As New Microsoft.Win32.SaveFileDialog With {.FileName = nombre & ".xlsx", .Filter = "Excel|*.xlsx"}
            If dlg.ShowDialog() = True Then Ejecuta(Sub() _Rejilla.View.ExportToXlsx(dlg.FileName))
        End Sub

        Private Sub Ejecuta(Accion As Action)
            Try
                Accion()
            Catch ex As Exception
                DXMessageBox.Show(ApCabLin.TextoError(ex), Pantalla.Titulo)
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>The rows ticked in a list's selection column, by key.</summary>
    Public Class SeleccionElementos
        Private ReadOnly _Claves As New HashSet(Of Object)

        Public Function GetIsSelected(Clave As Object) As Boolean
            Return Clave IsNot Nothing AndAlso _Claves.Contains(Clave)
        End Function

        Public Sub SetIsSelected(Clave As Object, Seleccionado As Boolean)
            If Clave Is Nothing Then Return
            If Seleccionado Then _Claves.Add(Clave) Else _Claves.Remove(Clave)
        End Sub

        Public Sub Limpiar()
            _Claves.Clear()
        End Sub
    End Class

End Namespace
