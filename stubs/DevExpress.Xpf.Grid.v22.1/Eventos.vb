' Stand-in for DevExpress.Xpf.Grid (DevExpress.Xpf.Grid.v22.1): event arguments and handlers of the grid
' and its views, and the cell data that link handlers receive (EditGridCellData).
Namespace DevExpress.Xpf.Grid

    Public Delegate Sub CurrentItemChangedEventHandler(sender As Object, e As CurrentItemChangedEventArgs)
    Public Delegate Sub GridColumnDataEventHandler(sender As Object, e As GridColumnDataEventArgs)
    Public Delegate Sub InitNewRowEventHandler(sender As Object, e As InitNewRowEventArgs)
    Public Delegate Sub RowEventHandler(sender As Object, e As RowEventArgs)
    Public Delegate Sub CellValueChangedEventHandler(sender As Object, e As CellValueChangedEventArgs)
    Public Delegate Sub GridRowValidationEventHandler(sender As Object, e As GridRowValidationEventArgs)
    Public Delegate Sub GridCellValidationEventHandler(sender As Object, e As GridCellValidationEventArgs)
    Public Delegate Sub ShowingEditorEventHandler(sender As Object, e As ShowingEditorEventArgs)
    Public Delegate Sub EditorEventHandler(sender As Object, e As EditorEventArgs)
    Public Delegate Sub InvalidRowExceptionEventHandler(sender As Object, e As InvalidRowExceptionEventArgs)

    Public Enum ExceptionMode
        DisplayError
        NoAction
    End Enum

    Public Class CurrentItemChangedEventArgs
        Inherits RoutedEventArgs

        Public Sub New(source As Object)
            MyBase.New(Nothing, source)
        End Sub
    End Class

    ''' <summary>Value of an unbound column, asked (IsGetData) or given.</summary>
    Public Class GridColumnDataEventArgs
        Inherits EventArgs

        Private ReadOnly _grid As DataControlBase

        Public Sub New(grid As DataControlBase, column As GridColumn, listSourceRowIndex As Integer, isGetData As Boolean, value As Object)
            _grid = grid
            Me.Column = column
            Me.ListSourceRowIndex = listSourceRowIndex
            Me.IsGetData = isGetData
            Me.Value = value
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property ListSourceRowIndex As Integer
        Public ReadOnly Property IsGetData As Boolean
        Public Property Value As Object

        Public Function GetListSourceFieldValue(fieldName As String) As Object
            Return DataControlBase.LeeCampo(_grid.GetRow(ListSourceRowIndex), fieldName)
        End Function
    End Class

    Public Class RowEventArgs
        Inherits RoutedEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object)
            MyBase.New(Nothing, source)
            Me.RowHandle = rowHandle
            Me.Row = row
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Row As Object
    End Class

    Public Class InitNewRowEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer)
            MyBase.New(source, rowHandle, Nothing)
        End Sub
    End Class

    Public Class CellValueChangedEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object, column As GridColumn, value As Object, oldValue As Object)
            MyBase.New(source, rowHandle, row)
            Me.Column = column
            Me.Value = value
            Me.OldValue = oldValue
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public ReadOnly Property OldValue As Object
    End Class

    Public Class GridRowValidationEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object, value As Object)
            MyBase.New(source, rowHandle, row)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Object
        Public Property IsValid As Boolean = True

        ''' <summary>
        ''' The error content is dropped and only IsValid becomes False; DevExpress also keeps that
        ''' content as the error shown for the row or cell.
        ''' </summary>
        Public Sub SetError(errorContent As Object)
            IsValid = False
        End Sub
    End Class

    Public Class GridCellValidationEventArgs
        Inherits GridRowValidationEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object, value As Object, cellValue As Object)
            MyBase.New(source, rowHandle, row, value)
            Me.CellValue = cellValue
        End Sub

        ''' <summary>The value the cell holds before the edit.</summary>
        Public ReadOnly Property CellValue As Object
    End Class

    Public Class ShowingEditorEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object, column As GridColumn)
            MyBase.New(source, rowHandle, row)
            Me.Column = column
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public Property Cancel As Boolean
    End Class

    Public Class EditorEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object)
            MyBase.New(source, rowHandle, row)
        End Sub
    End Class

    Public Class InvalidRowExceptionEventArgs
        Inherits RowEventArgs

        Public Sub New(source As Object, rowHandle As Integer, row As Object)
            MyBase.New(source, rowHandle, row)
        End Sub

        Public Property ExceptionMode As ExceptionMode
    End Class

    ''' <summary>Data of one cell: its row, column, value and view.</summary>
    Public Class GridColumnData
        Inherits DependencyObject

        Public Property Column As ColumnBase
        Public Property Value As Object
        Public Property RowData As RowData
        Public Property View As DataViewBase

        Public ReadOnly Property Row As Object
            Get
                Return If(RowData Is Nothing, Nothing, RowData.Row)
            End Get
        End Property
    End Class

    Public Class GridCellData
        Inherits GridColumnData
    End Class

    Public Class EditGridCellData
        Inherits GridCellData

        ''' <summary>Data of the cell of a grid at a row and column.</summary>
        Public Sub New(view As DataViewBase, rowHandle As Integer, column As ColumnBase)
            Me.View = view
            Me.Column = column
            Dim fila = If(view?.DataControl Is Nothing, Nothing, view.DataControl.GetRow(rowHandle))
            RowData = New RowData With {.Row = fila}
            If column IsNot Nothing Then Value = DataControlBase.LeeCampo(fila, column.FieldName)
        End Sub
    End Class

    Public Class RowData
        Inherits DependencyObject

        Public Property Row As Object
    End Class

End Namespace
