' Stand-in for DevExpress.Xpf.LayoutControl (DevExpress.Xpf.LayoutControl.v22.1): LayoutControl,
' LayoutGroup and LayoutItem. Groups are panels that hold their items in order; nothing is arranged.
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/layoutcontrol", "DevExpress.Xpf.LayoutControl")>

Namespace DevExpress.Xpf.LayoutControl

    Public Enum LayoutGroupView
        Group
        GroupBox
        Tabs
    End Enum

    Public Enum LayoutItemLabelPosition
        Left
        Top
    End Enum

    Public Enum ScrollBars
        None
        Vertical
    End Enum

    ''' <summary>A group of layout items, laid out in a row or a column, as a box or as tabs.</summary>
    Public Class LayoutGroup
        Inherits Panel

        Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(Object), GetType(LayoutGroup))
        Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation", GetType(Orientation), GetType(LayoutGroup),
            New PropertyMetadata(Orientation.Horizontal))
        ''' <summary>
        ''' View and Header are only stored here, as is TabHeader on children: no framed box, header
        ''' or tab strip is drawn, unlike DevExpress, where GroupBox and Tabs views show them.
        ''' </summary>
        Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(LayoutGroupView), GetType(LayoutGroup))

        Public Property Header As Object
            Get
                Return GetValue(HeaderProperty)
            End Get
            Set(value As Object)
                SetValue(HeaderProperty, value)
            End Set
        End Property

        Public Property Orientation As Orientation
            Get
                Return GetValue(OrientationProperty)
            End Get
            Set(value As Orientation)
                SetValue(OrientationProperty, value)
            End Set
        End Property

        Public Property View As LayoutGroupView
            Get
                Return GetValue(ViewProperty)
            End Get
            Set(value As LayoutGroupView)
                SetValue(ViewProperty, value)
            End Set
        End Property

        Public Property Padding As Thickness
        Public Property ItemSpace As Double = 4
        Public Property Columns As Integer
        Public Property CaptionLocation As Dock = Dock.Top
        Public Property GroupBoxStyle As Style
    End Class

    ''' <summary>The root of a layout: a group with scrolling and sizing options.</summary>
    Public Class LayoutControl
        Inherits LayoutGroup

        Public Shared ReadOnly TabHeaderProperty As DependencyProperty = DependencyProperty.RegisterAttached("TabHeader", GetType(Object), GetType(LayoutControl))
        Public Shared ReadOnly AllowHorizontalSizingProperty As DependencyProperty = DependencyProperty.RegisterAttached("AllowHorizontalSizing", GetType(Boolean), GetType(LayoutControl))

        Public Shared Sub SetTabHeader(element As DependencyObject, value As Object)
            element.SetValue(TabHeaderProperty, value)
        End Sub

        Public Property AllowHorizontalSizing As Boolean
            Get
                Return GetValue(AllowHorizontalSizingProperty)
            End Get
            Set(value As Boolean)
                SetValue(AllowHorizontalSizingProperty, value)
            End Set
        End Property

        Public Property ScrollBars As ScrollBars
        Public Property HorizontalContentAlignment As HorizontalAlignment
    End Class

    ''' <summary>A labelled item of a layout group holding one control.</summary>
    Public Class LayoutItem
        Inherits ContentControl

        ''' <summary>
        ''' Label, LabelPosition and LabelStyle are only stored: as a plain ContentControl the item
        ''' renders just its content, unlike DevExpress, which draws the label beside or above the
        ''' control.
        ''' </summary>
        Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(Object), GetType(LayoutItem))
        Public Shared ReadOnly LabelPositionProperty As DependencyProperty = DependencyProperty.Register("LabelPosition", GetType(LayoutItemLabelPosition), GetType(LayoutItem))
        Public Shared ReadOnly LabelStyleProperty As DependencyProperty = DependencyProperty.Register("LabelStyle", GetType(Style), GetType(LayoutItem))

        Public Property Label As Object
            Get
                Return GetValue(LabelProperty)
            End Get
            Set(value As Object)
                SetValue(LabelProperty, value)
            End Set
        End Property

        Public Property LabelPosition As LayoutItemLabelPosition
            Get
                Return GetValue(LabelPositionProperty)
            End Get
            Set(value As LayoutItemLabelPosition)
                SetValue(LabelPositionProperty, value)
            End Set
        End Property

        Public Property LabelStyle As Style
            Get
                Return GetValue(LabelStyleProperty)
            End Get
            Set(value As Style)
                SetValue(LabelStyleProperty, value)
            End Set
        End Property
    End Class

End Namespace
