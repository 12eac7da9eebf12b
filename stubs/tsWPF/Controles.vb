' Stand-in for tsWPF (tsWPF assembly): the controls the screens' XAML uses. tsGridControl (grid with
' columns from its rows' properties when it declares none, row deletion through the host's context,
' cells raising the host's Enlazar and the grid's cell command, rows selected), tsGridColumn,
' GridColumnSettings, tsTableView, tsLayoutItem (knows its editor's field), tsTextEdit, the
' attached-property owners GridExportar and rOtroBut, grDocumentoXtraReports.
Imports System.Data
Imports System.Data.Objects
Imports System.Windows.Data
Imports System.Windows.Input
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid

Namespace tsWPF

    Public Class tsGridControl
        Inherits GridControl

        ' Switches of the grid's context menu and layout persistence (kept, nothing renders).
        Public Property ModuloProcedenciaGrid As String
        Public Property Descripcion As String
        Public Property ColumnMenu As Boolean
        Public Property MostrarOrdenSql As Boolean
        Public Property LocalizarMenu As Boolean
        Public Property CamposFijos As Boolean
        Public Property VistaElementosSeleccionados As Boolean
        Public Property CopiarPortapapeles As Boolean
        Public Property ConfigurarColumnas As Boolean
        Public Property ValorDefectoMenu As Boolean
        Public Property MascaraTelefono As Boolean
        Public Property GrupoPorMenu As Boolean
        Public Property AltoFilaAutomatico As Boolean
        Public Property EditarEstiloFilas As Boolean
        Public Property OmitirEditarValorCelda As Boolean
        Public Property BuscadorMenu As Boolean
        Public Property AutoGuardarLayOutGrid As Boolean
        Public Property AutoAjustarColumnas As Boolean
        Public Property FiltradoInmediato As Boolean
        Public Property GuardarLayOutGridEnd As Boolean
        Public Property AutoCargarLayOutGrid As Boolean
        Public Property EnterMueveFoco As Boolean
        Public Property MostrarMenuContextual As Boolean
        Public Property PermiteImportarDesdeExcel As Boolean
        ''' <summary>Delete (without Ctrl) also deletes the current row.</summary>
        Public Property BorrarFilasConDelete As Boolean
        ''' <summary>Bar items this grid adds to its host's toolbar (one BarItem or a list of them).</summary>
        Public Property ApLinBarButtonItems As Object
        ' View settings that the XAML sets on the grid itself.
        Public Property AllowBestFit As Boolean
        Public Property AllowedTypes As String
        Public Property AllowGrouping As Boolean = True
        Public Property AutoWidth As Boolean
        Public Property NavigationStyle As GridViewNavigationStyle
        Public Property ShowGroupPanel As Boolean = True
        Public Property AllowCascadeUpdate As Boolean
        Public Property IsTextSearchEnabled As Boolean
        Public Property AutoPopulateColumns As Boolean
        Public Property EditMode As String
        ''' <summary>Command run with the cell when a link is activated (instead of the host's Enlazar).</summary>
        Public Property ComandoDelegado As ICommand
        Public Property StyleSettings As DevExpress.Xpf.Grid.StyleSettings

        ''' <summary>The host's context: rows tracked by it are deleted through it.</summary>
        Friend Property Contexto As ObjectContext
        ''' <summary>True for the list grid of an ApLineas: its generated columns are read-only.</summary>
        Friend Property SoloLectura As Boolean

        Private _ColumnasGeneradas As Boolean

        ''' <summary>
        ''' The grid comes with its context menu (screens add their own entries to it) and makes its
        ''' columns from its rows when it declares none (AutoGenerateColumns KeepOld; a XAML None
        ''' keeps it from that, AddNew adds the fields that have no column).
        ''' </summary>
        Public Sub New()
            ContextMenu = New System.Windows.Controls.ContextMenu
            AutoGenerateColumns = AutoGenerateColumnsMode.KeepOld
        End Sub

        Public Event AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean)
        Public Event DespuesEliminar(gc As tsGridControl)
        ''' <summary>A link was activated: Defecto is True for a plain cell (open the row).</summary>
        Friend Event EnlaceSolicitado(Celda As EditGridCellData, Defecto As Boolean)

        ''' <summary>The rows the user selected in this grid.</summary>
        Public ReadOnly Property ElementosSeleccionados As IList
            Get
                Return If(SelectedItems Is Nothing, New ArrayList, New ArrayList(SelectedItems))
            End Get
        End Property

        ''' <summary>
        ''' Deletes the current row: AntesEliminar may cancel; a row tracked by the host's context is
        ''' deleted from it (saved with the record), any other is removed from the data source.
        ''' </summary>
        Public Function EliminaFilaActual() As Boolean
            Dim fila = CurrentItem
            If fila Is Nothing Then Return False
            Dim cancelar As Boolean
            RaiseEvent AntesEliminar(Me, cancelar)
            If cancelar Then Return False
            Dim entrada As ObjectStateEntry = Nothing
            If Contexto IsNot Nothing AndAlso Contexto.ObjectStateManager.TryGetObjectStateEntry(fila, entrada) Then
                Contexto.DeleteObject(fila)
            Else
                Dim lista = TryCast(ItemsSource, IList)
                If lista IsNot Nothing AndAlso Not lista.IsReadOnly AndAlso Not lista.IsFixedSize Then lista.Remove(fila)
            End If
            RaiseEvent DespuesEliminar(Me)
            RefreshData()
            Return True
        End Function

        ''' <summary>
        ''' Activates the current cell (a double-click selects its row, as a plain click does). A link
        ''' cell raises the host's Enlazar for its column (Defecto False). Any other cell raises
        ''' Enlazar with Defecto (open the row's record) and then runs the grid's cell command
        ''' (ComandoDelegado or View.Tag) if there is one, which handles the columns that open
        ''' something else (a teacher...). Columns marked ApCabLin.Enlace="N" do nothing.
        ''' </summary>
        Public Sub ActivaEnlace()
            If CurrentItem Is Nothing OrElse View Is Nothing Then Return
            Dim columna As GridColumn = If(TryCast(CurrentColumn, GridColumn), Columns.FirstOrDefault(Function(c) c.Visible))
            If columna IsNot Nothing AndAlso ApCabLin.GetEnlace(columna) = "N" Then Return
            If Not SelectedItems.Contains(CurrentItem) Then
                SelectedItems.Clear()
                SelectedItems.Add(CurrentItem)
            End If
            Dim celda As New EditGridCellData(View, View.FocusedRowHandle, columna)
            Dim comando = If(ComandoDelegado, TryCast(View.Tag, ICommand))
            Dim enlace = EsEnlace(celda)
            RaiseEvent EnlaceSolicitado(celda, Not enlace)
            If Not enlace AndAlso comando IsNot Nothing AndAlso comando.CanExecute(celda) Then comando.Execute(celda)
        End Sub

        ''' <summary>
        ''' A link cell: its column is marked ApCabLin.Enlace="S" or tsEditBehaviourType "abrir", or
        ''' the cell holds an e-mail address (a mailto link).
        ''' </summary>
        Private Shared Function EsEnlace(Celda As EditGridCellData) As Boolean
            Dim columna = TryCast(Celda.Column, GridColumn)
            If columna Is Nothing Then Return False
            If ApCabLin.GetEnlace(columna) = "S" Then Return True
            Dim c = TryCast(columna, tsGridColumn)
            If c IsNot Nothing AndAlso String.Equals(c.tsEditBehaviourType, "abrir", StringComparison.OrdinalIgnoreCase) Then Return True
            Return TypeOf Celda.Value Is String AndAlso CStr(Celda.Value) Like "?*@?*.?*"
        End Function

        Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.Property Is ItemsSourceProperty Then GeneraColumnas()
        End Sub

        ''' <summary>
        ''' Once the grid has rows of a known type, and unless AutoGenerateColumns is None or (KeepOld)
        ''' it declares columns of its own (ApLineas' selection column aside): a column for each simple
        ''' property of the rows that has none (editable where the property can be written and the view
        ''' allows editing, unless the grid is SoloLectura), and, hidden and read-only (in the column
        ''' chooser), one for each simple property of a record the rows refer to
        ''' ("clases.DescripcionDetallada"). Passwords and their hashes get no column.
        ''' </summary>
        Private Sub GeneraColumnas()
            If _ColumnasGeneradas OrElse AutoGenerateColumns = AutoGenerateColumnsMode.None Then Return
            If AutoGenerateColumns = AutoGenerateColumnsMode.KeepOld AndAlso
               Columns.Any(Function(c) Not String.Equals(c.FieldName, ApLineas.CampoSeleccion, StringComparison.OrdinalIgnoreCase)) Then Return
            Dim tipo = TipoFilas()
            If tipo Is Nothing Then Return
            _ColumnasGeneradas = True
            For Each p In Propiedades(tipo)
                If EsSimple(p.PropertyType) Then
                    AgregaColumna(p.Name, True, SoloLectura OrElse Not p.CanWrite)
                ElseIf Not GetType(IEnumerable).IsAssignableFrom(p.PropertyType) Then
                    For Each r In Propiedades(p.PropertyType).Where(Function(x) EsSimple(x.PropertyType))
                        AgregaColumna(p.Name & "." & r.Name, False, True)
                    Next
                End If
            Next
        End Sub

        Private Sub AgregaColumna(Campo As String, Visible As Boolean, SoloLectura As Boolean)
            If Columns(Campo) IsNot Nothing OrElse Campo.IndexOf("passw", StringComparison.OrdinalIgnoreCase) >= 0 Then Return
            Columns.Add(New tsGridColumn With {.FieldName = Campo, .Header = Campo, .Visible = Visible, .ReadOnly = SoloLectura,
                                               .AllowEditing = If(SoloLectura, DevExpress.Utils.DefaultBoolean.False, DevExpress.Utils.DefaultBoolean.Default)})
        End Sub

        ''' <summary>The type of the rows: the element type of the source, else that of its first row.</summary>
        Private Function TipoFilas() As Type
            If ItemsSource Is Nothing Then Return Nothing
            Dim t = ItemsSource.GetType
            Dim lista = t.GetInterfaces.Concat({t}).FirstOrDefault(Function(i) i.IsGenericType AndAlso i.GetGenericTypeDefinition Is GetType(IEnumerable(Of )))
            Dim tipo = If(lista Is Nothing, Nothing, lista.GetGenericArguments(0))
            If tipo Is Nothing OrElse tipo Is GetType(Object) Then
                Dim f = Filas()
                tipo = If(f.Count = 0 OrElse f(0) Is Nothing, Nothing, f(0).GetType)
            End If
            Return tipo
        End Function

        Private Shared Function Propiedades(Tipo As Type) As IEnumerable(Of Reflection.PropertyInfo)
            Return Tipo.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Where(Function(p) p.GetIndexParameters.Length = 0)
        End Function

        Private Shared Function EsSimple(Tipo As Type) As Boolean
            Tipo = If(Nullable.GetUnderlyingType(Tipo), Tipo)
            Return Tipo.IsPrimitive OrElse Tipo.IsEnum OrElse Tipo Is GetType(String) OrElse Tipo Is GetType(Decimal) OrElse
                   Tipo Is GetType(Date) OrElse Tipo Is GetType(TimeSpan) OrElse Tipo Is GetType(Guid)
        End Function

        Private Sub tsGridControl_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseDoubleClick
            ActivaEnlace()
        End Sub

        Private Sub tsGridControl_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
            If e.Key = Key.Delete AndAlso (BorrarFilasConDelete OrElse Keyboard.Modifiers = ModifierKeys.Control) Then
                e.Handled = EliminaFilaActual()
            End If
        End Sub
    End Class

    Public Class tsGridColumn
        Inherits GridColumn

        Public Property EsNumerico As Boolean
        ''' <summary>"abrir": the column is a link that opens the row's record.</summary>
        Public Property tsEditBehaviourType As String
        Public Property MainGridColumn As Boolean
        Public Property AllowUnboundColumn As Boolean
        Public Property Appearance As Object
        Public Property idEnumeracionEdicion As String
        Public Property idEnumeracionInforme As String
        Public Property idEnumeracionPuedeEnlazar As String
        Public Property TipoColumna As String
        Public Property Settings As GridColumnSettings
    End Class

    Public Class GridColumnSettings
        Public Property AllowEditing As Boolean
    End Class

    Public Class tsTableView
        Inherits TableView

        Public Property Mostrar As Boolean
        ' Spellings the XAML sets that the DevExpress view does not declare.
        Public Shadows Property ShowEditor As Boolean = True
        Public Property AddNewRowButtonVisibility As Visibility
        Public Shadows Property VerticalScrollBarVisibility As System.Windows.Controls.ScrollBarVisibility
        Public Property ShowGroupFooter As Boolean
        ''' <summary>Where the total summary row sits ("Bottom", "Top").</summary>
        Public Property TotalSummaryPlacement As String
    End Class

    ''' <summary>A layout item whose editor is bound to a field of the record.</summary>
    Public Class tsLayoutItem
        Inherits DevExpress.Xpf.LayoutControl.LayoutItem

        Private Shared _Contador As Integer
        Private ReadOnly _Numero As Integer = Threading.Interlocked.Increment(_Contador)

        ''' <summary>Permission code of the item.</summary>
        Public Property dcp As String
        Public Property Text As String

        ''' <summary>The field its editor's value is bound to; Nothing when the editor has no binding.</summary>
        Public ReadOnly Property PropiedadesTS As PropiedadesTS
            Get
                Dim editor = TryCast(Content, DependencyObject)
                If editor Is Nothing Then Return Nothing
                Dim b = BindingOperations.GetBinding(editor, BaseEdit.EditValueProperty)
                If b Is Nothing OrElse b.Path Is Nothing OrElse String.IsNullOrEmpty(b.Path.Path) Then Return Nothing
                Return New PropiedadesTS With {.NombreCampo = b.Path.Path, .NumeroObjeto = _Numero}
            End Get
        End Property
    End Class

    Public Class tsTextEdit
        Inherits TextEdit

        ''' <summary>"PESTANA": the value feeds the tab caption.</summary>
        Public Property tsEtiqueta As String
        Public Property tsTituloMayusculas As Boolean
    End Class

    ''' <summary>Owner of the attached Nombre: file name of a grid's export.</summary>
    Public Class GridExportar
        Public Shared ReadOnly NombreProperty As DependencyProperty = DependencyProperty.RegisterAttached("Nombre", GetType(String), GetType(GridExportar))
        Public Shared Function GetNombre(d As DependencyObject) As String
            Return CStr(d.GetValue(NombreProperty))
        End Function
        Public Shared Sub SetNombre(d As DependencyObject, valor As String)
            d.SetValue(NombreProperty, valor)
        End Sub
    End Class

    ''' <summary>Owner of the attached Ver: visibility of a grid's extra buttons.</summary>
    Public Class rOtroBut
        Public Shared ReadOnly VerProperty As DependencyProperty = DependencyProperty.RegisterAttached("Ver", GetType(Visibility), GetType(rOtroBut), New PropertyMetadata(Visibility.Visible))
        Public Shared Sub SetVer(d As DependencyObject, valor As Visibility)
            d.SetValue(VerProperty, valor)
        End Sub
    End Class

    ''' <summary>The document group of the main window, where the hosts put their tabs.</summary>
    Public Class grDocumentoXtraReports
        Inherits DevExpress.Xpf.Docking.DocumentGroup
    End Class

End Namespace
