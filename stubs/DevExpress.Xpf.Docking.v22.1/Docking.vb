' Stand-in for DevExpress.Xpf.Docking (DevExpress.Xpf.Docking.v22.1): DockLayoutManager, its layout
' groups, the document group where screens open as DocumentPanels, and the DockController that
' activates and closes them. Panels are kept in their groups' Items; nothing is docked on screen.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking", "DevExpress.Xpf.Docking")>

Namespace DevExpress.Xpf.Docking

    Public Enum FloatingMode
        Window
    End Enum

    ''' <summary>Base of every dock item: caption and the group that holds it.</summary>
    Public Class BaseLayoutItem
        Inherits ContentControl

        Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(Object), GetType(BaseLayoutItem))

        Public Property Caption As Object
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(value As Object)
                SetValue(CaptionProperty, value)
            End Set
        End Property

        ''' <summary>The group whose Items hold this item.</summary>
        Public Shadows Property Parent As LayoutGroup
    End Class

    Public Class BaseLayoutItemCollection
        Inherits ObservableCollection(Of BaseLayoutItem)

        Private ReadOnly _grupo As LayoutGroup

        Public Sub New(grupo As LayoutGroup)
            _grupo = grupo
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, elemento As BaseLayoutItem)
            elemento.Parent = _grupo
            MyBase.InsertItem(index, elemento)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    ''' <summary>A group of dock items.</summary>
    <ContentProperty("Items")>
    Public Class LayoutGroup
        Inherits BaseLayoutItem

        Public Sub New()
            Items = New BaseLayoutItemCollection(Me)
        End Sub

        Public ReadOnly Property Items As BaseLayoutItemCollection
    End Class

    ''' <summary>A group shown as tabs; the selected tab is SelectedTabIndex.</summary>
    Public Class TabbedGroup
        Inherits LayoutGroup

        Private _seleccionada As Integer = -1

        Public Sub New()
            AddHandler Items.CollectionChanged, AddressOf ItemsCambiados
        End Sub

        Public Property SelectedTabIndex As Integer
            Get
                Return _seleccionada
            End Get
            Set(value As Integer)
                _seleccionada = If(value >= 0 AndAlso value < Items.Count, value, -1)
            End Set
        End Property

        Private Sub ItemsCambiados(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.Action = NotifyCollectionChangedAction.Add Then
                SelectedTabIndex = e.NewStartingIndex
            ElseIf _seleccionada >= Items.Count Then
                SelectedTabIndex = Items.Count - 1
            End If
        End Sub
    End Class

    Public Class DocumentGroup
        Inherits TabbedGroup
    End Class

    ''' <summary>A panel that holds one control.</summary>
    Public Class LayoutPanel
        Inherits BaseLayoutItem
    End Class

    ''' <summary>A document tab of a DocumentGroup.</summary>
    Public Class DocumentPanel
        Inherits LayoutPanel
    End Class

    ''' <summary>Activates and closes the items of a DockLayoutManager.</summary>
    Public Class DockController
        ''' <summary>Selects the item's tab in its group.</summary>
        Public Sub Activate(item As BaseLayoutItem)
            Dim grupo = TryCast(item?.Parent, TabbedGroup)
            If grupo IsNot Nothing Then grupo.SelectedTabIndex = grupo.Items.IndexOf(item)
        End Sub

        ''' <summary>Removes the item from its group; False when it was in none.</summary>
        Public Function Close(item As BaseLayoutItem) As Boolean
            If item Is Nothing OrElse item.Parent Is Nothing Then Return False
            item.Parent.Items.Remove(item)
            Return True
        End Function
    End Class

    ''' <summary>Root of a docking layout.</summary>
    <ContentProperty("LayoutRoot")>
    Public Class DockLayoutManager
        Inherits Control

        Public ReadOnly Property DockController As New DockController
        Public Property FloatingMode As FloatingMode
        Public Property LayoutRoot As LayoutGroup
    End Class

End Namespace
