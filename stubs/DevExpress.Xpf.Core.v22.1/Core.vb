' Stand-in for DevExpress.Xpf.Core (DevExpress.Xpf.Core.v22.1): the windows, message box, splash
' screen, theme manager and image markup extensions the project uses. Windows are plain WPF windows.
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace DevExpress.Xpf.Core

    Public Class DXWindow
        Inherits Window
    End Class

    Public Enum DialogButtons
        Ok
    End Enum

    ''' <summary>A window with a row of buttons under its content.</summary>
    Public Class DXDialog
        Inherits DXWindow

        Public Sub New(title As String, dialogButtons As DialogButtons, Optional setButtonHandlers As Boolean = True)
            Me.Title = title
        End Sub
    End Class

    ''' <summary>Message box; the stand-in hands the message to WPF's MessageBox.</summary>
    Public NotInheritable Class DXMessageBox

        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Return MessageBox.Show(messageBoxText)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String) As MessageBoxResult
            Return MessageBox.Show(messageBoxText, caption)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Return MessageBox.Show(messageBoxText, caption, button)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Return MessageBox.Show(messageBoxText, caption, button, icon)
        End Function

        Public Shared Function Show(owner As FrameworkElement, messageBoxText As String, caption As String) As MessageBoxResult
            Dim w As Window = If(owner Is Nothing, Nothing, Window.GetWindow(owner))
            Return If(w Is Nothing, MessageBox.Show(messageBoxText, caption), MessageBox.Show(w, messageBoxText, caption))
        End Function
    End Class

    Public Enum SplashScreenClosingMode
        [Default]
    End Enum

    Public Class SplashScreenOwner
    End Class

    ''' <summary>The wait screen shown during long jobs: the stand-in records which one is open.</summary>
    Public NotInheritable Class DXSplashScreen

        Private Shared _tipo As Type

        Public Shared ReadOnly Property IsActive As Boolean
            Get
                Return _tipo IsNot Nothing
            End Get
        End Property

        Public Shared Sub Show(Of T)(Optional startupLocation As WindowStartupLocation = WindowStartupLocation.CenterScreen,
                                     Optional owner As SplashScreenOwner = Nothing,
                                     Optional closingMode As SplashScreenClosingMode = SplashScreenClosingMode.Default)
            _tipo = GetType(T)
        End Sub

        Public Shared Sub SetState(state As Object)
        End Sub

        Public Shared Sub Close()
            _tipo = Nothing
        End Sub
    End Class

    ''' <summary>Theme of single elements (attached ThemeName).</summary>
    Public NotInheritable Class ThemeManager

        Public Shared ReadOnly ThemeNameProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ThemeName", GetType(String), GetType(ThemeManager), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.Inherits))

        Public Shared Sub SetThemeName(obj As DependencyObject, value As String)
            obj.SetValue(ThemeNameProperty, value)
        End Sub

    End Class

    ''' <summary>{dx:DXImage Image=Name_16x16.png}: an image of DevExpress's image library, by name.
    ''' The library is not part of the stand-in, so no image is given.</summary>
    <MarkupExtensionReturnType(GetType(ImageSource))>
    Public Class DXImageExtension
        Inherits MarkupExtension

        Public Property Image As String

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>{dx:DXImageOffice2013 Image=...}: the same, from the Office 2013 image set.</summary>
    Public Class DXImageOffice2013Extension
        Inherits DXImageExtension
    End Class

End Namespace
