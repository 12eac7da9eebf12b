Option Explicit On
Option Strict On

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucFamilia
    Inherits System.Windows.Controls.UserControl
    Implements Global.System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Control contenido.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents contenido As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Control lgDatosIdentificativos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents lgDatosIdentificativos As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''Control lgContacto.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents lgContacto As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''Control teCodigoPostal.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents teCodigoPostal As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control wcc.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents wcc As Global.WebEye.WebCameraControl

    Friend WithEvents tslPoblacion As tsWPF.tsLayoutItem

    '''<summary>
    '''Control LayoutItem13.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents LayoutItem13 As tsWPF.tsLayoutItem

    '''<summary>
    '''Control LayoutItem15.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents LayoutItem15 As tsWPF.tsLayoutItem

    '''<summary>
    '''Control teEmail1.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents teEmail1 As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control teEmail2.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents teEmail2 As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control tcPestañas.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents tcPestañas As Global.DevExpress.Xpf.Core.DXTabControl
    
    '''<summary>
    '''Control tiAlumnos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents tiAlumnos As Global.DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''Control gcAlumnos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents gcAlumnos As Global.tsWPF.tsGridControl
    
    '''<summary>
    '''Control tvAlumnos.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents tvAlumnos As Global.DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''Control tiExpediente.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents tiExpediente As Global.DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''Control gcExpediente.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents gcExpediente As Global.tsWPF.tsGridControl
    
    '''<summary>
    '''Control tvExpediente.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents tvExpediente As Global.DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''Control btFicheroExpediente.
    '''</summary>
    '''<remarks>
    '''Campo generado automáticamente.
    '''Modificar la declaración del campo del archivo de código fuente para mover el campo al archivo diseñador del código.
    '''</remarks>
    Friend WithEvents btFicheroExpediente As Global.DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    
    Private _contentLoaded As Boolean
    
    ''' <summary>
    ''' InitializeComponent
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")> _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucfamilia.xaml", System.UriKind.Relative)
        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"), _
     Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")> _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
    End Sub
End Class
