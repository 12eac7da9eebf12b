Option Strict On
Option Explicit On


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class ucGrupoRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",10)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lgDetalle As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",17)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents deFechaCreacion As DevExpress.Xpf.Editors.DateEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",19)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbTipo As DevExpress.Xpf.Editors.ComboBoxEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",21)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcAlumnos As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",23)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbCausaBajaRefuerzo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",26)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCodigo As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",27)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCodigo2 As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",28)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcProfesorActual As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",29)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcLibroActual As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",30)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCursoEscolarActual As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",31)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCentroEscolarActual As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",32)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcObservacionesM As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",33)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcAulaActual As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",34)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcClaseAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",35)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcLibroAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",36)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcProfesorAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",37)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCursoEscolarAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",38)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCentroEscolarAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",39)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcAulaAnterior As tsWPF.tsGridColumn
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",40)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvAlumnos As DevExpress.Xpf.Grid.TableView
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",44)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lgUtilidadesAlumno As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",47)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",48)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tiEnviosCorreos As DevExpress.Xpf.Core.DXTabItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",49)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tbAsuntoCorreo As DevExpress.Xpf.Editors.TextEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",50)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tbCuerpo As DevExpress.Xpf.Editors.TextEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",53)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbPlantilla As DevExpress.Xpf.Editors.ComboBoxEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",55)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents RutaDocumentoAdjunto As DevExpress.Xpf.Editors.ButtonEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",57)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btEnviarCorreos As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",64)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btLimpiaDatosCorreo As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",70)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tiEnviosMensaje As DevExpress.Xpf.Core.DXTabItem
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",71)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tbAsunto As DevExpress.Xpf.Editors.TextEdit
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",181)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btEnviarMensaje As System.Windows.Controls.Button
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",221)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcRefuerzos As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",224)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvRefuerzos As DevExpress.Xpf.Grid.TableView
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",235)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbProfesor As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",236)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbCentro As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",237)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbLibros As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",238)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbAula As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",240)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btFicheroAnotaciones As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",282)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCorreos As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",283)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvCorreos As DevExpress.Xpf.Grid.TableView
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",295)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcMensaje As tsWPF.tsGridControl
    
    #End ExternalSource
    
    
    #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",296)
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvMensaje As DevExpress.Xpf.Grid.TableView
    
    #End ExternalSource
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucgruporefuerzo.xaml", System.UriKind.Relative)
        
        #ExternalSource("..\..\Servicio_al_profesorado\ucGrupoRefuerzo.xaml",1)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
        #End ExternalSource
    End Sub
End Class
