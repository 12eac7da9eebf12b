' Stand-in for DevExpress.Xpf.Bars (DevExpress.Xpf.Core.v22.1): the bar manager, its bars, items and
' links, and ItemClick. Items and links are plain elements held in collections; nothing is drawn.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace DevExpress.Xpf.Bars

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class ItemClickEventArgs
        Inherits RoutedEventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Enum GlyphSize
        [Default]
        Small
    End Enum

    Public Enum BarContainerType
        None
        Top
    End Enum

    ''' <summary>An action of a bar or menu: ItemClick is raised, then Command runs.</summary>
    Public Class BarItem
        Inherits FrameworkContentElement

        Public Shared ReadOnly CommandProperty As DependencyProperty =
            DependencyProperty.Register("Command", GetType(ICommand), GetType(BarItem), New PropertyMetadata(Nothing))
        Public Shared ReadOnly CommandParameterProperty As DependencyProperty =
            DependencyProperty.Register("CommandParameter", GetType(Object), GetType(BarItem), New PropertyMetadata(Nothing))

        Public Property Command As ICommand
            Get
                Return CType(GetValue(CommandProperty), ICommand)
            End Get
            Set(value As ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property

        Public Property CommandParameter As Object
            Get
                Return GetValue(CommandParameterProperty)
            End Get
            Set(value As Object)
                SetValue(CommandParameterProperty, value)
            End Set
        End Property

        Public Property Content As Object
        Public Property Hint As Object
        Public Property Glyph As ImageSource
        Public Property SmallGlyph As ImageSource
        Public Property IsVisible As Boolean = True
        Public Property Visibility As Visibility

        Public Event ItemClick As ItemClickEventHandler
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>A toggle item: IsChecked holds its state.</summary>
    Public Class BarCheckItem
        Inherits BarItem

        Public Property IsChecked As Boolean? = False
        Public Property GroupIndex As Integer
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        Public Property HorizontalContentAlignment As HorizontalAlignment
        Public Property FontWeight As FontWeight
    End Class

    Public Class BarItemSeparator
        Inherits BarItem
    End Class

    ''' <summary>An editor on a bar: EditSettings describe it, EditValue holds its value.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Public Property EditSettings As DevExpress.Xpf.Editors.Settings.BaseEditSettings
        Public Property EditValue As Object
        Public Property EditWidth As Double
    End Class

    ''' <summary>A menu item opening the items it holds.</summary>
    <ContentProperty("Items")>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property Items As New ObservableCollection(Of Object)
    End Class

    ''' <summary>The place of an item on a bar: it finds its item by BarItemName.</summary>
    Public Class BarItemLinkBase
        Inherits FrameworkContentElement
    End Class

    Public Class BarItemLink
        Inherits BarItemLinkBase

        Public Property BarItemName As String
    End Class

    Public Class BarButtonItemLink
        Inherits BarItemLink
    End Class

    Public Class BarCheckItemLink
        Inherits BarItemLink
    End Class

    Public Class BarSubItemLink
        Inherits BarItemLink
    End Class

    Public Class BarItemLinkCollection
        Inherits ObservableCollection(Of BarItemLinkBase)
    End Class

    Public Class BarDockInfo
        Inherits DependencyObject

        Public Property ContainerType As BarContainerType
    End Class

    ''' <summary>A toolbar: its links (ItemLinks) and the items put straight in it (Items).</summary>
    <ContentProperty("Items")>
    Public Class Bar
        Inherits FrameworkContentElement

        Public Property Caption As String
        Public Property ShowDragWidget As Boolean = True
        Public Property AllowCustomizationMenu As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True
        Public Property AllowCollapse As Boolean
        Public Property DockInfo As New BarDockInfo
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
    End Class

    ''' <summary>Holds the bars and the items of the content it wraps.</summary>
    Public Class BarManager
        Inherits ContentControl

        Public ReadOnly Property Bars As New ObservableCollection(Of Bar)
        Public ReadOnly Property Items As New ObservableCollection(Of BarItem)
        Public Property ToolbarGlyphSize As GlyphSize
    End Class

    <ContentProperty("Items")>
    Public Class ToolBarControl
        Inherits Control

        Public ReadOnly Property Items As New ObservableCollection(Of Object)
    End Class

    Public Class BarContainerControl
        Inherits Control
    End Class

    ''' <summary>A context menu: its links.</summary>
    Public Class PopupMenu
        Inherits FrameworkContentElement

        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
    End Class

End Namespace
