' Stand-in for DevExpress.Xpf.Editors.Settings (DevExpress.Xpf.Core.v22.1): the editor settings a grid
' column uses for its cells. They keep their values; the editors are not built from them here.
Imports System.Windows.Markup
Imports DevExpress.Xpf.Editors

Namespace DevExpress.Xpf.Editors.Settings

    Public Class BaseEditSettings
        Inherits FrameworkContentElement

        Public Property DisplayFormat As String
    End Class

    Public Class CheckEditSettings
        Inherits BaseEditSettings
    End Class

    Public Class TextEditSettings
        Inherits BaseEditSettings
    End Class

    <ContentProperty("Buttons")>
    Public Class ButtonEditSettings
        Inherits TextEditSettings

        Public ReadOnly Property Buttons As New ButtonInfoCollection
        Public Property IsTextEditable As Boolean = True
        Public Property ImmediatePopup As Boolean
        Public Property AllowDefaultButton As Boolean = True
        Public Property NullValueButtonPlacement As EditorPlacement?
        Public Property ButtonPanelShowContainsFocusMode As String

        ''' <summary>
        ''' Nothing in this stub raises DefaultButtonClick, while in DevExpress it is raised when
        ''' the editor's default button is clicked.
        ''' </summary>
        Public Event DefaultButtonClick As RoutedEventHandler
    End Class

    Public Class PopupBaseEditSettings
        Inherits ButtonEditSettings
    End Class

    Public Class DateEditSettings
        Inherits PopupBaseEditSettings
    End Class

    Public Class SpinEditSettings
        Inherits ButtonEditSettings

        Public Property MinValue As Decimal?
    End Class

    Public Class LookUpEditSettingsBase
        Inherits PopupBaseEditSettings

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(Object), GetType(LookUpEditSettingsBase), New PropertyMetadata(Nothing))

        Public Property ItemsSource As Object
            Get
                Return GetValue(ItemsSourceProperty)
            End Get
            Set(value As Object)
                SetValue(ItemsSourceProperty, value)
            End Set
        End Property

        Public Property DisplayMember As String
        Public Property ValueMember As String
        Public Property StyleSettings As BaseEditStyleSettings
    End Class

    Public Class ComboBoxEditSettings
        Inherits LookUpEditSettingsBase
    End Class

End Namespace
