' Stand-in for the editors of DevExpress.Xpf.Editors (DevExpress.Xpf.Core.v22.1): BaseEdit and the
' editors built on it, with EditValue, their events and event data. The editors are plain controls:
' they keep their values (EditValue, Text and IsChecked stay in step) and raise their events;
' nothing is drawn.
Imports System.Windows.Controls
Imports System.Windows.Markup

Namespace DevExpress.Xpf.Editors

    Public Delegate Sub EditValueChangedEventHandler(sender As Object, e As EditValueChangedEventArgs)
    Public Delegate Sub ValidateEventHandler(sender As Object, e As ValidationEventArgs)
    Public Delegate Sub ClosePopupEventHandler(sender As Object, e As ClosePopupEventArgs)

    Public Class EditValueChangedEventArgs
        Inherits RoutedEventArgs

        Public Sub New(oldValue As Object, newValue As Object)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub

        Public ReadOnly Property OldValue As Object
        Public ReadOnly Property NewValue As Object
    End Class

    Public Class ValidationEventArgs
        Inherits RoutedEventArgs

        Public Sub New(value As Object)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Object
        Public Property IsValid As Boolean = True
        Public Property ErrorContent As Object
    End Class

    Public Enum PopupCloseMode
        Normal
    End Enum

    Public Class ClosePopupEventArgs
        Inherits RoutedEventArgs

        Public Sub New(closeMode As PopupCloseMode, editValue As Object)
            Me.CloseMode = closeMode
            Me.EditValue = editValue
        End Sub

        Public ReadOnly Property CloseMode As PopupCloseMode
        Public Property EditValue As Object
    End Class

    Public Enum MaskType
        None
        Numeric
    End Enum

    Public Enum EditorPlacement
        EditBox
    End Enum

    ''' <summary>Base of every editor: EditValue, read-only state, validation.</summary>
    Public Class BaseEdit
        Inherits Control

        Public Shared ReadOnly EditValueProperty As DependencyProperty =
            DependencyProperty.Register("EditValue", GetType(Object), GetType(BaseEdit),
                New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf EditValueCambiado))

        Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty =
            DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(BaseEdit), New PropertyMetadata(False))

        Public Shared ReadOnly ShowEditorButtonsProperty As DependencyProperty =
            DependencyProperty.Register("ShowEditorButtons", GetType(Boolean), GetType(BaseEdit), New PropertyMetadata(True))

        Public Shared ReadOnly EditValueChangedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("EditValueChanged", RoutingStrategy.Direct, GetType(EditValueChangedEventHandler), GetType(BaseEdit))

        Public Property EditValue As Object
            Get
                Return GetValue(EditValueProperty)
            End Get
            Set(value As Object)
                SetValue(EditValueProperty, value)
            End Set
        End Property

        Public Property IsReadOnly As Boolean
            Get
                Return CBool(GetValue(IsReadOnlyProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsReadOnlyProperty, value)
            End Set
        End Property

        Public Property ShowEditorButtons As Boolean
            Get
                Return CBool(GetValue(ShowEditorButtonsProperty))
            End Get
            Set(value As Boolean)
                SetValue(ShowEditorButtonsProperty, value)
            End Set
        End Property

        Public Property AllowNullInput As Boolean = True
        Public Property DisplayMember As String
        Public Property NullValueButtonPlacement As EditorPlacement?
        Public Property ValidateOnTextInput As Boolean = True
        Public Property ValidateOnEnterKeyPressed As Boolean

        Public Custom Event EditValueChanged As EditValueChangedEventHandler
            AddHandler(value As EditValueChangedEventHandler)
                [AddHandler](EditValueChangedEvent, value)
            End AddHandler
            RemoveHandler(value As EditValueChangedEventHandler)
                [RemoveHandler](EditValueChangedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As EditValueChangedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Never raised by this stub, and the ValidateOn settings have no effect; DevExpress
        ''' editors raise it when the value is validated and show ErrorContent when IsValid is
        ''' False.
        ''' </summary>
        Public Event Validate As ValidateEventHandler

        Private Shared Sub EditValueCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim editor = DirectCast(d, BaseEdit)
            editor.OnEditValueChanged(e.OldValue, e.NewValue)
            editor.RaiseEvent(New EditValueChangedEventArgs(e.OldValue, e.NewValue) With {.RoutedEvent = EditValueChangedEvent, .Source = editor})
        End Sub

        ''' <summary>Lets a derived editor bring its own value (Text, DateTime...) in step.</summary>
        Protected Overridable Sub OnEditValueChanged(oldValue As Object, newValue As Object)
        End Sub
    End Class

    ''' <summary>Base of the text editors: Text kept in step with EditValue.</summary>
    Public Class TextEditBase
        Inherits BaseEdit

        Public Shared ReadOnly TextProperty As DependencyProperty =
            DependencyProperty.Register("Text", GetType(String), GetType(TextEditBase),
                New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf TextCambiado))

        Private sincronizando As Boolean

        Public Property Text As String
            Get
                Return CStr(GetValue(TextProperty))
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

        Public Property NullText As String
        ''' <summary>
        ''' MaxLength and CharacterCasing are stored only and never applied to Text, unlike
        ''' DevExpress editors, which enforce them on input.
        ''' </summary>
        Public Property MaxLength As Integer
        Public Property CharacterCasing As CharacterCasing
        Public Property TextWrapping As TextWrapping
        Public Property AcceptsReturn As Boolean
        Public Property VerticalScrollBarVisibility As ScrollBarVisibility

        ''' <summary>Whether Text written by the user becomes EditValue (not so where EditValue is a chosen item or a date).</summary>
        Protected Overridable ReadOnly Property TextEsValor As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            If sincronizando Then Return
            sincronizando = True
            Try
                Text = TextoDe(newValue)
            Finally
                sincronizando = False
            End Try
        End Sub

        ''' <summary>
        ''' Plain Convert.ToString of the value, with no mask or display format, unlike DevExpress,
        ''' which formats the shown text.
        ''' </summary>
        Protected Overridable Function TextoDe(valor As Object) As String
            If valor Is Nothing Then Return ""
            Return Convert.ToString(valor)
        End Function

        Private Shared Sub TextCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim editor = DirectCast(d, TextEditBase)
            If editor.sincronizando OrElse Not editor.TextEsValor Then Return
            editor.sincronizando = True
            Try
                editor.EditValue = e.NewValue
            Finally
                editor.sincronizando = False
            End Try
        End Sub
    End Class

    Public Class TextEdit
        Inherits TextEditBase

        ''' <summary>
        ''' Mask settings are stored only: typed text reaches EditValue as an unmasked string,
        ''' unlike DevExpress, which applies the mask.
        ''' </summary>
        Public Property Mask As String
        Public Property MaskType As MaskType
        Public Property MaskUseAsDisplayFormat As Boolean
        Public Property DisplayFormat As String
    End Class

    Public Class PasswordBoxEdit
        Inherits TextEditBase
    End Class

    ''' <summary>A text editor with buttons (Buttons); the default button raises DefaultButtonClick.</summary>
    <ContentProperty("Buttons")>
    Public Class ButtonEdit
        Inherits TextEdit

        ''' <summary>
        ''' Nothing in this stub raises the event, since no buttons are drawn; DevExpress raises it
        ''' when the default button is clicked.
        ''' </summary>
        Public Shared ReadOnly DefaultButtonClickEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("DefaultButtonClick", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(ButtonEdit))

        Public ReadOnly Property Buttons As New ButtonInfoCollection
        Public Property AllowDefaultButton As Boolean = True
        Public Property IsTextEditable As Boolean = True

        Public Custom Event DefaultButtonClick As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](DefaultButtonClickEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](DefaultButtonClickEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event
    End Class

    ''' <summary>An editor with a drop-down; PopupClosed is raised when it closes.</summary>
    Public Class PopupBaseEdit
        Inherits ButtonEdit

        ''' <summary>
        ''' Never raised here, as no popup exists; DevExpress raises it each time the drop-down
        ''' closes.
        ''' </summary>
        Public Shared ReadOnly PopupClosedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("PopupClosed", RoutingStrategy.Direct, GetType(ClosePopupEventHandler), GetType(PopupBaseEdit))

        Public Property ImmediatePopup As Boolean
        Public Property ShowSizeGrip As Boolean = True

        Public Custom Event PopupClosed As ClosePopupEventHandler
            AddHandler(value As ClosePopupEventHandler)
                [AddHandler](PopupClosedEvent, value)
            End AddHandler
            RemoveHandler(value As ClosePopupEventHandler)
                [RemoveHandler](PopupClosedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ClosePopupEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event
    End Class

    ''' <summary>Base of the list editors: EditValue is the ValueMember of the chosen item of ItemsSource.</summary>
    Public Class LookUpEditBase
        Inherits PopupBaseEdit

        ''' <summary>
        ''' Changing ItemsSource does not refresh Text here, so a value set before the items keeps
        ''' its raw text; DevExpress updates the shown text when the items change.
        ''' </summary>
        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(Object), GetType(LookUpEditBase), New PropertyMetadata(Nothing))

        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property ValueMember As String
        Public Property AutoComplete As Boolean
        Public Property IncrementalFiltering As Boolean?
        Public Property StyleSettings As BaseEditStyleSettings

        ''' <summary>
        ''' Typed text never changes EditValue in this stub, unlike DevExpress, where text matching
        ''' an item's display text selects that item.
        ''' </summary>
        Protected Overrides ReadOnly Property TextEsValor As Boolean
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property Elementos As IEnumerable(Of Object)
            Get
                Dim lista = TryCast(ItemsSource, IEnumerable)
                Return If(lista Is Nothing, Enumerable.Empty(Of Object), lista.Cast(Of Object))
            End Get
        End Property

        Private Shared Function Miembro(item As Object, nombre As String) As Object
            If item Is Nothing OrElse String.IsNullOrEmpty(nombre) Then Return item
            Dim p = item.GetType().GetProperty(nombre)
            Return If(p Is Nothing, Nothing, p.GetValue(item, Nothing))
        End Function

        ''' <summary>The item whose ValueMember equals EditValue.</summary>
        Private Function ElementoElegido() As Object
            Dim valor = EditValue
            If valor Is Nothing Then Return Nothing
            Return Elementos.FirstOrDefault(Function(x) Equals(Miembro(x, ValueMember), valor))
        End Function

        Protected Overrides Function TextoDe(valor As Object) As String
            Dim item = ElementoElegido()
            If item IsNot Nothing Then Return Convert.ToString(Miembro(item, DisplayMember))
            Return MyBase.TextoDe(valor)
        End Function
    End Class

    Public Class ComboBoxEdit
        Inherits LookUpEditBase

        Public Property DisplaySource As Object

    End Class

    ''' <summary>A date editor: EditValue holds the date.</summary>
    Public Class DateEdit
        Inherits PopupBaseEdit

        Public Property DateTimeAdvancingFormat As String

        ''' <summary>
        ''' Typed text never reaches EditValue and the date is shown with Convert.ToString, unlike
        ''' DevExpress, which parses typed dates into EditValue.
        ''' </summary>
        Protected Overrides ReadOnly Property TextEsValor As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

    Public Class SpinEdit
        Inherits ButtonEdit

        ''' <summary>
        ''' IsFloatValue is stored only and no spin buttons exist here, so typed text reaches
        ''' EditValue as a string, unlike DevExpress, whose SpinEdit parses input as a number.
        ''' </summary>
        Public Property IsFloatValue As Boolean = True
    End Class

    ''' <summary>A check box: IsChecked mirrors EditValue; Checked and Unchecked are raised on change.</summary>
    Public Class CheckEdit
        Inherits BaseEdit

        Public Shared ReadOnly IsCheckedProperty As DependencyProperty =
            DependencyProperty.Register("IsChecked", GetType(Boolean?), GetType(CheckEdit),
                New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf IsCheckedCambiado))

        Public Shared ReadOnly CheckedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("Checked", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CheckEdit))
        Public Shared ReadOnly UncheckedEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("Unchecked", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(CheckEdit))

        Private sincronizando As Boolean

        Public Property IsChecked As Boolean?
            Get
                Return CType(GetValue(IsCheckedProperty), Boolean?)
            End Get
            Set(value As Boolean?)
                SetValue(IsCheckedProperty, value)
            End Set
        End Property

        Public Property Content As Object

        Public Custom Event Checked As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](CheckedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](CheckedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Public Custom Event Unchecked As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](UncheckedEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](UncheckedEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event

        Protected Overrides Sub OnEditValueChanged(oldValue As Object, newValue As Object)
            If sincronizando Then Return
            sincronizando = True
            Try
                IsChecked = If(newValue Is Nothing, CType(Nothing, Boolean?), Convert.ToBoolean(newValue))
            Finally
                sincronizando = False
            End Try
        End Sub

        Private Shared Sub IsCheckedCambiado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim editor = DirectCast(d, CheckEdit)
            If Not editor.sincronizando Then
                editor.sincronizando = True
                Try
                    editor.EditValue = e.NewValue
                Finally
                    editor.sincronizando = False
                End Try
            End If
            Dim valor = CType(e.NewValue, Boolean?)
            ' Null raises nothing; DevExpress's CheckEdit raises Indeterminate there, an event
            ' this stub lacks.
            If valor.HasValue Then editor.RaiseEvent(New RoutedEventArgs(If(valor.Value, CheckedEvent, UncheckedEvent), editor))
        End Sub
    End Class

    ''' <summary>An image editor: EditValue holds the image (bytes or ImageSource).</summary>
    Public Class ImageEdit
        Inherits BaseEdit

        ''' <summary>
        ''' ShowMenu and MenuTemplate are stored only; no menu is shown, unlike DevExpress.
        ''' </summary>
        Public Property ShowMenu As Boolean = True
        Public Property MenuTemplate As ControlTemplate
    End Class

    ''' <summary>A button of an ImageEdit's menu.</summary>
    Public Class ImageEditToolButton
        Inherits Button
    End Class

End Namespace
