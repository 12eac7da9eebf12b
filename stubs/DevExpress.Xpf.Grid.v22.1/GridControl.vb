' Stand-in for DevExpress.Xpf.Grid (DevExpress.Xpf.Grid.v22.1): DataControlBase, GridControl, columns,
' summaries. A plain grid with no rendering: rows are the items of ItemsSource in their order, the row
' handle of a row is its index, cell values are read and written through the row's properties.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Markup

Namespace DevExpress.Xpf.Grid

    Public Enum AutoGenerateColumnsMode
        None
        KeepOld
        AddNew
    End Enum

    Public Enum MultiSelectMode
        None
        Row
        MultipleRow
    End Enum

    Public Enum ColumnFilterMode
        Value
        DisplayText
    End Enum

    Public Enum BestFitMode
        [Default]
        AllRows
        Smart
    End Enum

    Public Enum UnboundColumnType
        Bound
        [Integer]
        [String]
        [Boolean]
    End Enum

    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum

    Public Enum SummaryItemType
        Sum
    End Enum

    ''' <summary>Base of the grid controls: data source, rows, current item and selection.</summary>
    Public Class DataControlBase
        Inherits Control

        Public Const InvalidRowHandle As Integer = Integer.MinValue
        Public Const NewItemRowHandle As Integer = -2147483647
        Public Const AutoFilterRowHandle As Integer = -2147483646

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(DataControlBase))
        Public Shared ReadOnly CurrentItemProperty As DependencyProperty = DependencyProperty.Register("CurrentItem", GetType(Object), GetType(DataControlBase),
            New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf CurrentItemCambiado))
        Public Shared ReadOnly SelectedItemsProperty As DependencyProperty = DependencyProperty.Register("SelectedItems", GetType(IList), GetType(DataControlBase))
        Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(DataViewBase), GetType(DataControlBase),
            New PropertyMetadata(Nothing, AddressOf ViewCambiada))

        Public Sub New()
            SelectedItems = New ObservableCollection(Of Object)
        End Sub

        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property CurrentItem As Object
            Get
                Return GetValue(CurrentItemProperty)
            End Get
            Set(value As Object)
                SetValue(CurrentItemProperty, value)
            End Set
        End Property

        Public Property SelectedItems As IList
            Get
                Return GetValue(SelectedItemsProperty)
            End Get
            Set(value As IList)
                SetValue(SelectedItemsProperty, value)
            End Set
        End Property

        Public Property View As DataViewBase
            Get
                Return GetValue(ViewProperty)
            End Get
            Set(value As DataViewBase)
                SetValue(ViewProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' AutoGenerateColumns is only stored in this stub, and no column is ever created from the
        ''' rows, unlike DevExpress, which generates columns from the data source's properties.
        ''' </summary>
        Public Property AutoGenerateColumns As AutoGenerateColumnsMode
        Public Property EnableSmartColumnsGeneration As Boolean
        Public Property SelectionMode As MultiSelectMode
        Public Property ShowLoadingPanel As Boolean
        Public Property ShowBorder As Boolean = True
        Public Property AllowLiveDataShaping As Boolean?
        ''' <summary>
        ''' FilterCriteria is only stored here and filters no rows, so VisibleRowCount and the row
        ''' handles cover every item of ItemsSource, unlike DevExpress, where rows left out by the
        ''' filter are not visible.
        ''' </summary>
        Public Property FilterCriteria As Object

        Public Event CurrentItemChanged As CurrentItemChangedEventHandler

        ''' <summary>Without multiple selection (SelectionMode None) the selected row is the focused one.</summary>
        Private Shared Sub CurrentItemCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim dc = CType(d, DataControlBase)
            If dc.View IsNot Nothing Then dc.View.SincronizaFoco(dc.IndiceDe(e.NewValue))
            If dc.SelectionMode = MultiSelectMode.None AndAlso dc.SelectedItems IsNot Nothing Then
                dc.SelectedItems.Clear()
                If e.NewValue IsNot Nothing Then dc.SelectedItems.Add(e.NewValue)
            End If
            dc.OnCurrentItemChanged(New CurrentItemChangedEventArgs(dc))
        End Sub

        Protected Overridable Sub OnCurrentItemChanged(e As CurrentItemChangedEventArgs)
            RaiseEvent CurrentItemChanged(Me, e)
        End Sub

        Private Shared Sub ViewCambiada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            If e.NewValue IsNot Nothing Then CType(e.NewValue, DataViewBase).DataControl = CType(d, DataControlBase)
        End Sub

        ''' <summary>The rows of the data source, in order.</summary>
        Protected Friend Function Filas() As IList
            Dim fuente = ItemsSource
            If TypeOf fuente Is IListSource Then fuente = CType(fuente, IListSource).GetList()
            If fuente Is Nothing Then Return New List(Of Object)
            If TypeOf fuente Is IList Then Return CType(fuente, IList)
            Return CType(fuente, IEnumerable).Cast(Of Object)().ToList()
        End Function

        Protected Friend Function IndiceDe(fila As Object) As Integer
            If fila Is Nothing Then Return InvalidRowHandle
            Dim i = Filas().IndexOf(fila)
            Return If(i < 0, InvalidRowHandle, i)
        End Function

        Public ReadOnly Property VisibleRowCount As Integer
            Get
                Return Filas().Count
            End Get
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            Dim f = Filas()
            If rowHandle >= 0 AndAlso rowHandle < f.Count Then Return f(rowHandle)
            Return Nothing
        End Function

        Public Function GetFocusedRow() As Object
            Return CurrentItem
        End Function

        ''' <summary>
        ''' The handle is the visible index itself in this stub, while in DevExpress the two differ
        ''' once rows are sorted, grouped or filtered.
        ''' </summary>
        Public Function GetRowHandleByVisibleIndex(visibleIndex As Integer) As Integer
            Return If(visibleIndex >= 0 AndAlso visibleIndex < VisibleRowCount, visibleIndex, InvalidRowHandle)
        End Function

        Public Function GetRowHandleByListIndex(listIndex As Integer) As Integer
            Return GetRowHandleByVisibleIndex(listIndex)
        End Function

        Public Function IsGroupRowHandle(rowHandle As Integer) As Boolean
            Return rowHandle < 0 AndAlso rowHandle <> InvalidRowHandle AndAlso rowHandle <> NewItemRowHandle AndAlso rowHandle <> AutoFilterRowHandle
        End Function

        ''' <summary>Child rows of a group row: there are no group rows in the stand-in.</summary>
        Public Function GetChildRowCount(rowHandle As Integer) As Integer
            ' Always 0 in this stub, unlike DevExpress, which gives the number of rows inside a
            ' group row.
            Return 0
        End Function

        Public Function GetChildRowHandle(rowHandle As Integer, childIndex As Integer) As Integer
            ' Always InvalidRowHandle here, unlike DevExpress, which gives the handle of the given
            ' child of a group row.
            Return InvalidRowHandle
        End Function

        Public Function FindRowByValue(fieldName As String, value As Object) As Integer
            Dim f = Filas()
            For i = 0 To f.Count - 1
                If Object.Equals(LeeCampo(f(i), fieldName), value) Then Return i
            Next
            Return InvalidRowHandle
        End Function

        Public Overridable Function GetCellValue(rowHandle As Integer, fieldName As String) As Object
            Return LeeCampo(GetRow(rowHandle), fieldName)
        End Function

        Public Overridable Sub SetCellValue(rowHandle As Integer, fieldName As String, value As Object)
            EscribeCampo(GetRow(rowHandle), fieldName, value)
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, unlike DevExpress, which redraws the row from its data.
        ''' </summary>
        Public Sub RefreshRow(rowHandle As Integer)
        End Sub

        ''' <summary>
        ''' Does nothing here, unlike DevExpress, which reloads the rows from the data source.
        ''' </summary>
        Public Sub RefreshData()
        End Sub

        Public Sub SelectItem(rowHandle As Integer)
            Dim fila = GetRow(rowHandle)
            If fila IsNot Nothing AndAlso Not SelectedItems.Contains(fila) Then SelectedItems.Add(fila)
        End Sub

        Public Sub UnselectItem(rowHandle As Integer)
            SelectedItems.Remove(GetRow(rowHandle))
        End Sub

        Public Sub SelectAll()
            For Each fila In Filas()
                If Not SelectedItems.Contains(fila) Then SelectedItems.Add(fila)
            Next
        End Sub

        Public Sub UnselectAll()
            SelectedItems.Clear()
        End Sub

        ''' <summary>Reads a property path ("a.b.c") of a row.</summary>
        Friend Shared Function LeeCampo(fila As Object, ruta As String) As Object
            If fila Is Nothing OrElse String.IsNullOrEmpty(ruta) Then Return Nothing
            Dim valor = fila
            For Each parte In ruta.Split("."c)
                If valor Is Nothing Then Return Nothing
                Dim p = TypeDescriptor.GetProperties(valor).Find(parte, True)
                If p Is Nothing Then Return Nothing
                valor = p.GetValue(valor)
            Next
            Return valor
        End Function

        Friend Shared Sub EscribeCampo(fila As Object, ruta As String, valor As Object)
            If fila Is Nothing OrElse String.IsNullOrEmpty(ruta) Then Return
            Dim i = ruta.LastIndexOf("."c)
            Dim destino = If(i < 0, fila, LeeCampo(fila, ruta.Substring(0, i)))
            If destino Is Nothing Then Return
            Dim p = TypeDescriptor.GetProperties(destino).Find(ruta.Substring(i + 1), True)
            If p Is Nothing OrElse p.IsReadOnly Then Return
            Dim tipo = If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)
            If valor IsNot Nothing AndAlso Not tipo.IsInstanceOfType(valor) AndAlso TypeOf valor Is IConvertible Then valor = Convert.ChangeType(valor, tipo)
            p.SetValue(destino, valor)
        End Sub
    End Class

    ''' <summary>The grid: columns, summaries, groups and unbound columns.</summary>
    <ContentProperty("Columns")>
    Public Class GridControl
        Inherits DataControlBase

        ''' <summary>A grid given no view shows its rows in a TableView.</summary>
        Public Sub New()
            View = New TableView
        End Sub

        Public ReadOnly Property Columns As New GridColumnCollection

        Public ReadOnly Property GroupSummary As New GridSummaryItemCollection
        Public ReadOnly Property TotalSummary As New GridSummaryItemCollection
        Public Property AutoExpandAllGroups As Boolean

        Public Property CurrentColumn As GridColumn

        Public Event CustomUnboundColumnData As GridColumnDataEventHandler
        ''' <summary>
        ''' CustomSummary is never raised in this stub and no summary is ever computed, unlike
        ''' DevExpress, which raises it while calculating custom summaries.
        ''' </summary>
        Public Event CustomSummary As CustomSummaryEventHandler

        ''' <summary>An unbound column's value comes from CustomUnboundColumnData.</summary>
        Public Overrides Function GetCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim col = Columns(fieldName)
            If col IsNot Nothing AndAlso col.UnboundType <> UnboundColumnType.Bound AndAlso GetRow(rowHandle) IsNot Nothing Then
                Dim e As New GridColumnDataEventArgs(Me, col, rowHandle, True, Nothing)
                OnCustomUnboundColumnData(e)
                Return e.Value
            End If
            Return MyBase.GetCellValue(rowHandle, fieldName)
        End Function

        Public Overrides Sub SetCellValue(rowHandle As Integer, fieldName As String, value As Object)
            Dim col = Columns(fieldName)
            If col IsNot Nothing AndAlso col.UnboundType <> UnboundColumnType.Bound Then
                OnCustomUnboundColumnData(New GridColumnDataEventArgs(Me, col, rowHandle, False, value))
            Else
                MyBase.SetCellValue(rowHandle, fieldName, value)
            End If
        End Sub

        Protected Overridable Sub OnCustomUnboundColumnData(e As GridColumnDataEventArgs)
            RaiseEvent CustomUnboundColumnData(Me, e)
        End Sub

        ''' <summary>
        ''' Does nothing here, unlike DevExpress, which expands every group row.
        ''' </summary>
        Public Sub ExpandAllGroups()
        End Sub

        ''' <summary>
        ''' Does nothing here, unlike DevExpress, which opens the detail of the master row.
        ''' </summary>
        Public Sub ExpandMasterRow(rowHandle As Integer, Optional detailDescriptor As Object = Nothing)
        End Sub
    End Class

    Public Delegate Sub CustomSummaryEventHandler(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs)

    ''' <summary>Columns of a grid; a column is also found by its FieldName.</summary>
    Public Class GridColumnCollection
        Inherits ObservableCollection(Of GridColumn)

        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ''' <summary>Base of grid and tree-list columns.</summary>
    Public Class ColumnBase
        Inherits FrameworkContentElement

        Public Shared ReadOnly FieldNameProperty As DependencyProperty = DependencyProperty.Register("FieldName", GetType(String), GetType(ColumnBase))
        Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(Object), GetType(ColumnBase))
        Public Shared ReadOnly VisibleProperty As DependencyProperty = DependencyProperty.Register("Visible", GetType(Boolean), GetType(ColumnBase), New PropertyMetadata(True))
        Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = DependencyProperty.Register("ReadOnly", GetType(Boolean), GetType(ColumnBase))
        Public Shared ReadOnly AllowEditingProperty As DependencyProperty = DependencyProperty.Register("AllowEditing", GetType(DevExpress.Utils.DefaultBoolean), GetType(ColumnBase),
            New PropertyMetadata(DevExpress.Utils.DefaultBoolean.Default))
        Public Shared ReadOnly WidthProperty As DependencyProperty = DependencyProperty.Register("Width", GetType(GridColumnWidth), GetType(ColumnBase))
        Public Shared ReadOnly VisibleIndexProperty As DependencyProperty = DependencyProperty.Register("VisibleIndex", GetType(Integer), GetType(ColumnBase), New PropertyMetadata(-1))

        Public Property FieldName As String
            Get
                Return GetValue(FieldNameProperty)
            End Get
            Set(value As String)
                SetValue(FieldNameProperty, value)
            End Set
        End Property

        Public Property Header As Object
            Get
                Return GetValue(HeaderProperty)
            End Get
            Set(value As Object)
                SetValue(HeaderProperty, value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return GetValue(VisibleProperty)
            End Get
            Set(value As Boolean)
                SetValue(VisibleProperty, value)
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return GetValue(ReadOnlyProperty)
            End Get
            Set(value As Boolean)
                SetValue(ReadOnlyProperty, value)
            End Set
        End Property

        Public Property AllowEditing As DevExpress.Utils.DefaultBoolean
            Get
                Return GetValue(AllowEditingProperty)
            End Get
            Set(value As DevExpress.Utils.DefaultBoolean)
                SetValue(AllowEditingProperty, value)
            End Set
        End Property

        Public Property Width As GridColumnWidth
            Get
                Return GetValue(WidthProperty)
            End Get
            Set(value As GridColumnWidth)
                SetValue(WidthProperty, value)
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return GetValue(VisibleIndexProperty)
            End Get
            Set(value As Integer)
                SetValue(VisibleIndexProperty, value)
            End Set
        End Property

        Public Property Binding As BindingBase
        Public Property MinWidth As Double
        Public Property MaxWidth As Double = Double.PositiveInfinity
        Public Property FixedWidth As Boolean
        Public Property EditSettings As DevExpress.Xpf.Editors.Settings.BaseEditSettings
        Public Property CellStyle As Style
        Public Property CellTemplate As DataTemplate
        Public Property HeaderToolTip As Object
        Public Property HeaderHorizontalAlignment As HorizontalAlignment
        Public Property ColumnFilterMode As ColumnFilterMode
        Public Property AllowColumnFiltering As DevExpress.Utils.DefaultBoolean
        Public Property AllowAutoFilter As Boolean = True
        Public Property AllowGrouping As DevExpress.Utils.DefaultBoolean
        Public Property ShowInColumnChooser As Boolean = True
        Public Property BestFitMode As BestFitMode
        Public Property IsSmart As Boolean
        Public Property UnboundType As UnboundColumnType
        Public Property SortIndex As Integer = -1
        Public Property SortOrder As ColumnSortOrder

        ''' <summary>
        ''' Validate is never raised in this stub, unlike DevExpress, which raises it when an edited
        ''' cell value is posted.
        ''' </summary>
        Public Event Validate As GridCellValidationEventHandler
    End Class

    Public Class GridColumnBase
        Inherits ColumnBase
    End Class

    Public Class GridColumn
        Inherits GridColumnBase

        Public Property GroupIndex As Integer = -1
    End Class

    ''' <summary>Width of a column: a number of pixels, "Auto" or a star share ("15*", "*").</summary>
    <TypeConverter(GetType(GridColumnWidthConverter))>
    Public Structure GridColumnWidth
        Public ReadOnly Property Value As Double
        Public ReadOnly Property IsAuto As Boolean
        Public ReadOnly Property IsStar As Boolean

        Public Sub New(value As Double, Optional esAuto As Boolean = False, Optional esEstrella As Boolean = False)
            Me.Value = value
            IsAuto = esAuto
            IsStar = esEstrella
        End Sub

        Public Shared Function Parse(texto As String) As GridColumnWidth
            texto = texto.Trim()
            If texto.Equals("Auto", StringComparison.OrdinalIgnoreCase) Then Return New GridColumnWidth(Double.NaN, True)
            If texto.EndsWith("*") Then
                Dim parte = texto.TrimEnd("*"c)
                Return New GridColumnWidth(If(parte = "", 1.0, Double.Parse(parte, Globalization.CultureInfo.InvariantCulture)), False, True)
            End If
            Return New GridColumnWidth(Double.Parse(texto, Globalization.CultureInfo.InvariantCulture))
        End Function

        Public Overrides Function ToString() As String
            If IsAuto Then Return "Auto"
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture) & If(IsStar, "*", "")
        End Function
    End Structure

    Public Class GridColumnWidthConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
            Return sourceType Is GetType(String) OrElse sourceType Is GetType(Double) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
            If TypeOf value Is String Then Return GridColumnWidth.Parse(CStr(value))
            If TypeOf value Is Double Then Return New GridColumnWidth(CDbl(value))
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
    End Class

    Public Class GridSummaryItem
        Inherits FrameworkContentElement

        Public Property FieldName As String
        Public Property SummaryType As SummaryItemType
        Public Property DisplayFormat As String
    End Class

    Public Class GridSummaryItemCollection
        Inherits ObservableCollection(Of GridSummaryItem)
    End Class

    ''' <summary>Search box bound to a view.</summary>
    Public Class GridSearchControl
        Inherits Control

        Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(DataViewBase), GetType(GridSearchControl))

        Public Property View As DataViewBase
            Get
                Return GetValue(ViewProperty)
            End Get
            Set(value As DataViewBase)
                SetValue(ViewProperty, value)
            End Set
        End Property
    End Class

    ''' <summary>Cell editor element, target of CellStyle.</summary>
    Public Class LightweightCellEditor
        Inherits Control
    End Class

    Public Class GroupFooterCellPresenter
        Inherits Control
    End Class

    ''' <summary>Style settings of a grid (a marker object).</summary>
    Public Class StyleSettings
        Inherits DependencyObject
    End Class

    ''' <summary>Attached editor options.</summary>
    Public Class Editor
        Public Shared ReadOnly ShowLineProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShowLine", GetType(Boolean), GetType(Editor))

        Public Shared Sub SetShowLine(d As DependencyObject, value As Boolean)
            d.SetValue(ShowLineProperty, value)
        End Sub
    End Class

    ''' <summary>Grid commands.</summary>
    Public NotInheritable Class GridCommand
        Public Shared ReadOnly Property ClearCellValue As New RoutedCommand("ClearCellValue", GetType(GridCommand))
    End Class

End Namespace
