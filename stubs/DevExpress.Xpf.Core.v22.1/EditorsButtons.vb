' Stand-in for the buttons and style settings of DevExpress.Xpf.Editors (DevExpress.Xpf.Core.v22.1):
' ButtonInfo and its kinds (the buttons of a ButtonEdit) and the StyleSettings of a ComboBoxEdit.
Imports System.Collections.ObjectModel

Namespace DevExpress.Xpf.Editors

    Public Enum GlyphKind
        None
        Cancel
        Find
        Library
    End Enum

    ''' <summary>A button of a ButtonEdit: Click is raised when it is pressed.</summary>
    Public Class ButtonInfoBase
        Inherits FrameworkContentElement

        Public Shared ReadOnly ClickEvent As RoutedEvent =
            EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, GetType(RoutedEventHandler), GetType(ButtonInfoBase))

        Public Property IsDefaultButton As Boolean
        Public Property GlyphKind As GlyphKind
        Public Property IsTabStop As Boolean = True

        Public Custom Event Click As RoutedEventHandler
            AddHandler(value As RoutedEventHandler)
                [AddHandler](ClickEvent, value)
            End AddHandler
            RemoveHandler(value As RoutedEventHandler)
                [RemoveHandler](ClickEvent, value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As RoutedEventArgs)
                [RaiseEvent](e)
            End RaiseEvent
        End Event
    End Class

    Public Class ButtonInfo
        Inherits ButtonInfoBase
    End Class

    Public Class ClearButtonInfo
        Inherits ButtonInfoBase

        Public Property AllowClickWhenExecuting As Boolean
    End Class

    Public Class ButtonInfoCollection
        Inherits ObservableCollection(Of ButtonInfoBase)
    End Class

    ''' <summary>How a list editor shows its items (plain list, search box, radio buttons...).</summary>
    Public Class BaseEditStyleSettings
        Inherits DependencyObject
    End Class

    Public Class ComboBoxStyleSettings
        Inherits BaseEditStyleSettings
    End Class

    Public Class SearchComboBoxStyleSettings
        Inherits ComboBoxStyleSettings
    End Class

    Public Class ComboBoxSearchStyleSettings
        Inherits ComboBoxStyleSettings
    End Class

    Public Class RadioComboBoxStyleSettings
        Inherits ComboBoxStyleSettings
    End Class

End Namespace
