' Stand-in for DevExpress.Xpf.Grid.DragDrop (DevExpress.Xpf.Grid.v22.1 extensions): the drag-and-drop
' behaviours of a grid and a tree list, with their events. Nothing is dragged by the stand-in.
Namespace DevExpress.Xpf.Grid.DragDrop

    Public Delegate Sub TreeListDragOverEventHandler(sender As Object, e As TreeListDragOverEventArgs)
    Public Delegate Sub TreeListDropEventHandler(sender As Object, e As TreeListDropEventArgs)

    Public Class DragDropManagerBase
        Inherits DevExpress.Mvvm.UI.Interactivity.Behavior(Of FrameworkElement)

        Public Property AllowDrag As Boolean = True
        Public Property AllowDrop As Boolean = True
        Public Property ViewInfo As New DragDropViewInfo

        ''' <summary>The view of the grid the behaviour is attached to.</summary>
        Public ReadOnly Property View As DataViewBase
            Get
                Dim grid = TryCast(AssociatedObject, DataControlBase)
                Return If(grid Is Nothing, Nothing, grid.View)
            End Get
        End Property
    End Class

    Public Class DragDropViewInfo
        Public Property DropTargetType As DropTargetType
    End Class

    Public Class GridDragDropManager
        Inherits DragDropManagerBase
    End Class

    Public Class TreeListDragDropManager
        Inherits DragDropManagerBase

        ''' <summary>
        ''' No code here raises DragOver or Drop, so handlers attached to them never run, unlike
        ''' DevExpress, where dragging over the tree list raises them.
        ''' </summary>
        Public Event DragOver As TreeListDragOverEventHandler
        Public Event Drop As TreeListDropEventHandler
    End Class

    Public Class TreeListHitInfo
        Public Property RowHandle As Integer
    End Class

    Public Class TreeListDragEventArgsBase
        Inherits EventArgs

        Public Property Manager As DragDropManagerBase
        Public Property SourceManager As DragDropManagerBase
        Public Property DraggedRows As IList
        Public Property Handled As Boolean
    End Class

    Public Class TreeListStartDragEventArgs
        Inherits TreeListDragEventArgsBase
    End Class

    Public Class TreeListDragOverEventArgs
        Inherits TreeListDragEventArgsBase

        Public Property HitInfo As New TreeListHitInfo
        Public Property AllowDrop As Boolean = True
    End Class

    Public Class TreeListDropEventArgs
        Inherits TreeListDragEventArgsBase

        Public Property TargetNode As TreeListNode
    End Class

End Namespace
