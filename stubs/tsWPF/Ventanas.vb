' Stand-in for tsWPF (tsWPF assembly): dxwEditor (modal rich-text editor with DevExpress's ribbon,
' mail-merge commands included, that hands the document back to a Guardar callback), ucListado (a
' read-only list of any data opened as a tab) and the splash screens shown with DXSplashScreen (they
' show the state text they are given).
Imports System.IO
Imports System.Windows.Controls
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraRichEdit

Namespace tsWPF

    Public Class dxwEditor
        Inherits Window

        ''' <summary>Receives the document (in the save format) when the user saves.</summary>
        Public Delegate Sub Guardar(ms As MemoryStream)
        ''' <summary>Prepares the editor before the document loads (mail-merge fields...).</summary>
        Public Delegate Sub CargarDatos(Editor As DevExpress.Xpf.RichEdit.RichEditControl)

        Private ReadOnly _Guardar As Guardar
        Private ReadOnly _FormatoGuardado As DocumentFormat

        ''' <summary>
        ''' The editor control under DevExpress's ribbon: its Mail Merge page inserts the fields of the
        ''' data source that CargarDatos gives (Options.MailMerge.DataSource) and shows their results.
        ''' </summary>
        Public ReadOnly Property Editor As New DevExpress.Xpf.RichEdit.RichEditControl With {.CommandBarStyle = DevExpress.Xpf.RichEdit.CommandBarStyle.Ribbon}
        ''' <summary>True: the document may not be saved.</summary>
        Public ReadOnly Property SoloLectura As Boolean

        ''' <summary>Opens a Word (OpenXml) document, or a blank one when Documento is Nothing.</summary>
        Public Sub New(Documento As Stream, Guardar As Guardar, CargarDatos As CargarDatos, SoloLectura As Boolean)
            Me.New(Documento, DocumentFormat.OpenXml, DocumentFormat.OpenXml, Guardar, CargarDatos, SoloLectura)
        End Sub

        ''' <summary>Opens the document in FormatoCarga; saving gives it in FormatoGuardado.</summary>
        Public Sub New(Documento As Stream, FormatoCarga As DocumentFormat, FormatoGuardado As DocumentFormat,
                       Guardar As Guardar, CargarDatos As CargarDatos, SoloLectura As Boolean)
            _Guardar = Guardar
            _FormatoGuardado = If(FormatoGuardado = DocumentFormat.Undefined, DocumentFormat.OpenXml, FormatoGuardado)
            _SoloLectura = SoloLectura
            Title = "Editor"
            Width = 900
            Height = 700
            WindowStartupLocation = WindowStartupLocation.CenterScreen
            If CargarDatos IsNot Nothing Then CargarDatos(Editor)
            If Documento IsNot Nothing Then Editor.LoadDocument(Documento, If(FormatoCarga = DocumentFormat.Undefined, DocumentFormat.OpenXml, FormatoCarga))
            Dim panel As New DockPanel
            Dim botones As New StackPanel With {.Orientation = Orientation.Horizontal}
            DockPanel.SetDock(botones, Dock.Top)
            If Not SoloLectura Then
                Dim btGuardar As New Button With {.Content = "Guardar", .Margin = New Thickness(4)}
                AddHandler btGuardar.Click, Sub() GuardaDocumento()
                botones.Children.Add(btGuardar)
            End If
            Dim btCerrar As New Button With {.Content = "Cerrar", .Margin = New Thickness(4)}
            AddHandler btCerrar.Click, Sub() Close()
            botones.Children.Add(btCerrar)
            panel.Children.Add(botones)
            panel.Children.Add(Editor)
            Content = panel
        End Sub

        ''' <summary>Hands the current document to the Guardar callback.</summary>
        Public Sub GuardaDocumento()
            If SoloLectura OrElse _Guardar Is Nothing Then Return
            Dim ms As New MemoryStream
            Editor.SaveDocument(ms, _FormatoGuardado)
            ms.Position = 0
            _Guardar(ms)
        End Sub
    End Class

    ''' <summary>A read-only list of any data, shown as a tab.</summary>
    Public Class ucListado
        Inherits UserControl

        Public ReadOnly Property Rejilla As New tsGridControl With {.AutoGenerateColumns = AutoGenerateColumnsMode.AddNew}

        Public Sub New(Listado As Object)
            Rejilla.View = New TableView With {.AllowEditing = False}
            Rejilla.ItemsSource = Listado
            Content = Rejilla
        End Sub

        ''' <summary>Opens the list in a new tab of GrupoDocumentos captioned Titulo.</summary>
        Public Shared Sub MuestraListado(Listado As Object, Titulo As String, GrupoDocumentos As DocumentGroup,
                                         dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente,
                                         dsc As tsl5.Datos.DatosSesionCliente, p7 As Object, p8 As Object)
            Dim panel As New DocumentPanel With {.Caption = Titulo, .Content = New ucListado(Listado), .Tag = "listado|" & Guid.NewGuid.ToString}
            GrupoDocumentos.Items.Add(panel)
            If Comun.dm IsNot Nothing Then Comun.dm.DockController.Activate(panel)
        End Sub
    End Class

    ''' <summary>Wait screen: shows the text given as state (DXSplashScreen.SetState).</summary>
    Public Class SplashScreenJalberen
        Inherits Window

        Public Sub New()
            Width = 360
            Height = 120
            WindowStyle = WindowStyle.None
            ResizeMode = ResizeMode.NoResize
            WindowStartupLocation = WindowStartupLocation.CenterScreen
            Dim texto As New TextBlock With {.Margin = New Thickness(16), .TextWrapping = TextWrapping.Wrap, .VerticalAlignment = VerticalAlignment.Center}
            texto.SetBinding(TextBlock.TextProperty, New Data.Binding With {.FallbackValue = "Espere, por favor..."})
            Content = texto
        End Sub
    End Class

    ''' <summary>The other wait screen; the same as SplashScreenJalberen.</summary>
    Public Class SplashScreenTecnosis
        Inherits SplashScreenJalberen
    End Class

End Namespace
