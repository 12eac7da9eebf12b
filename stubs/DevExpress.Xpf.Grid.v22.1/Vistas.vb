' Stand-in for DevExpress.Xpf.Grid (DevExpress.Xpf.Grid.v22.1): the views of a grid (DataViewBase,
' GridViewBase, TableView, TreeListView). A view holds the focused row and the options the XAML sets;
' nothing is drawn, printed or exported.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Controls

Namespace DevExpress.Xpf.Grid

    Public Enum NewItemRowPosition
        None
        Top
        Bottom
    End Enum

    Public Enum GridViewNavigationStyle
        Row
        Cell
    End Enum

    Public Enum ShowFilterPanelMode
        [Default]
        Never
        ShowForFilteredColumns
    End Enum

    Public Enum ShowSearchPanelMode
        [Default]
        Always
        Never
    End Enum

    <Flags>
    Public Enum ScrollBarAnnotationMode
        None = 0
        DisplayColorAndLocation = 64
    End Enum

    ''' <summary>Base of the views: the grid it shows, the focused row and editing.</summary>
    Public Class DataViewBase
        Inherits Control

        Private _filaEnfocada As Integer = DataControlBase.InvalidRowHandle

        Public Property DataControl As DataControlBase

        Public Property FocusedRowHandle As Integer
            Get
                Return _filaEnfocada
            End Get
            Set(value As Integer)
                _filaEnfocada = value
                If DataControl IsNot Nothing AndAlso value >= 0 Then DataControl.CurrentItem = DataControl.GetRow(value)
            End Set
        End Property

        Friend Sub SincronizaFoco(handle As Integer)
            _filaEnfocada = handle
        End Sub

        Public Property AllowEditing As Boolean = True
        Public Property AllowScrollAnimation As Boolean
        Public Property EnableImmediatePosting As Boolean
        Public Property AllowColumnFiltering As Boolean = True
        Public Property AllowSorting As Boolean = True
        Public Property AllowColumnMoving As Boolean = True
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowFilterPanelMode As ShowFilterPanelMode
        Public Property ShowSearchPanelMode As ShowSearchPanelMode
        Public Property ShowSearchPanelCloseButton As Boolean = True
        Public Property ShowSearchPanelFindButton As Boolean
        Public Property ShowSearchPanelMRUButton As Boolean
        Public Property SearchDelay As Integer
        Public Property NavigationStyle As GridViewNavigationStyle
        Public Property ScrollBarAnnotationMode As ScrollBarAnnotationMode
        Public Property ShowTotalSummary As Boolean
        Public Property ShowFixedTotalSummary As Boolean
        Public Property AllowConditionalFormattingMenu As Boolean
        Public Property AllowRestoreSelectionAndFocusOnDatasourceChanged As Boolean
        Public ReadOnly Property RowCellMenuCustomizations As New ObservableCollection(Of Object)
        Public ReadOnly Property FormatConditions As New ObservableCollection(Of Object)

        ''' <summary>Ends the edit of the current cell; the value is already in the row.</summary>
        Public Function CommitEditing() As Boolean
            ' Both CommitEditing overloads always give True and post nothing in this stub, unlike
            ' DevExpress, which can give False when the edited value fails validation.
            Return True
        End Function

        Public Function CommitEditing(forceCommit As Boolean, Optional cleanError As Boolean = False) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' ShowPrintPreview and both ExportToXlsx overloads do nothing here, unlike DevExpress,
        ''' which opens a preview and writes an XLSX file.
        ''' </summary>
        Public Sub ShowPrintPreview(owner As Window)
        End Sub

        Public Sub ExportToXlsx(stream As Stream)
        End Sub

        Public Sub ExportToXlsx(filePath As String)
        End Sub
    End Class

    Public Class GridDataViewBase
        Inherits DataViewBase

        Public Property AllowGrouping As Boolean = True
        Public Property AllowBestFit As Boolean
        Public Property BestFitMaxRowCount As Integer = -1
        Public Property AutoWidth As Boolean
        Public Property ShowAutoFilterRow As Boolean
        Public Property ShowCriteriaInAutoFilterRow As Boolean
        Public Property RowStyle As Style
        Public Property ShowVerticalLines As Boolean = True
        Public Property AllowPerPixelScrolling As Boolean
        Public Property VerticalScrollbarVisibility As ScrollBarVisibility = ScrollBarVisibility.Auto
        Public Property ShowIndicator As Boolean = True
        Public Property AllowHorizontalScrollingVirtualization As Boolean = True

        ''' <summary>
        ''' None of these events is ever raised in this stub, unlike DevExpress, which raises them
        ''' as rows are created, edited and validated.
        ''' </summary>
        Public Event InitNewRow As InitNewRowEventHandler
        Public Event RowUpdated As RowEventHandler
        Public Event CellValueChanging As CellValueChangedEventHandler
        Public Event CellValueChanged As CellValueChangedEventHandler
        Public Event ValidateRow As GridRowValidationEventHandler
        Public Event ShowingEditor As ShowingEditorEventHandler
        Public Event ShownEditor As EditorEventHandler
        Public Event InvalidRowException As InvalidRowExceptionEventHandler

        Public Function IsRowSelected(rowHandle As Integer) As Boolean
            Return DataControl IsNot Nothing AndAlso DataControl.SelectedItems.Contains(DataControl.GetRow(rowHandle))
        End Function
    End Class

    Public Class GridViewBase
        Inherits GridDataViewBase

        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowGroupedColumns As Boolean
        Public ReadOnly Property GroupSummary As New GridSummaryItemCollection
    End Class

    Public Class TableView
        Inherits GridViewBase

        Public Property NewItemRowPosition As NewItemRowPosition
        Public Property AllowColumnResizing As Boolean = True
        Public Property AllowDragDrop As Boolean
        Public Property ShowCheckBoxSelectorColumn As Boolean
        Public Property NavigateOnEnter As Boolean
        Public Property RowMinHeight As Double
        Public Property GroupFooterCellStyle As Style
    End Class

    ''' <summary>Tree view of a grid: rows are nodes linked by KeyFieldName / ParentFieldName.</summary>
    Public Class TreeListView
        Inherits GridDataViewBase

        Public Property KeyFieldName As String
        Public Property ParentFieldName As String

        Public Function GetNodeByRowHandle(rowHandle As Integer) As TreeListNode
            ' Builds a new node with only Content on each call and ignores KeyFieldName and
            ' ParentFieldName, unlike DevExpress, which returns the tree's own node.
            Dim fila = DataControl?.GetRow(rowHandle)
            Return If(fila Is Nothing, Nothing, New TreeListNode With {.Content = fila})
        End Function
    End Class

    Public Class TreeListNode
        Public Property Content As Object
    End Class

    Public Enum DropTargetType
        None
        InsertRowsIntoNode
    End Enum

End Namespace
