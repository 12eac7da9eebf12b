Partial Public Class ucAlumnoListaEspera
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''Control Alumno.
    '''</summary>
    Friend WithEvents Alumno As ucAlumnoListaEspera
    
    '''<summary>
    '''Control contenido.
    '''</summary>
    Friend WithEvents contenido As System.Windows.Controls.Grid
    
    '''<summary>
    '''Control lgDatosIdentificativos.
    '''</summary>
    Friend WithEvents lgDatosIdentificativos As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''Control cbCausaBaja.
    '''</summary>
    Friend WithEvents cbCausaBaja As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control cbCentroAcademico.
    '''</summary>
    Friend WithEvents cbCentroAcademico As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control cbCentroEstudios.
    '''</summary>
    Friend WithEvents cbCentroEstudios As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control cbNivel.
    '''</summary>
    Friend WithEvents cbNivel As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control cbModalidad.
    '''</summary>
    Friend WithEvents cbModalidad As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control cbHorario.
    '''</summary>
    Friend WithEvents cbHorario As DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''Control lgContacto.
    '''</summary>
    Friend WithEvents lgContacto As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''Control LayoutItem8.
    '''</summary>
    Friend WithEvents LayoutItem8 As tsWPF.tsLayoutItem
    
    '''<summary>
    '''Control LayoutItem1.
    '''</summary>
    Friend WithEvents LayoutItem1 As tsWPF.tsLayoutItem
    
    '''<summary>
    '''Control teCodigoPostal.
    '''</summary>
    Friend WithEvents teCodigoPostal As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control wcc.
    '''</summary>
    Friend WithEvents wcc As WebEye.WebCameraControl
    
    '''<summary>
    '''Control tslPoblacion.
    '''</summary>
    Friend WithEvents tslPoblacion As tsWPF.tsLayoutItem
    
    '''<summary>
    '''Control cbPoblacion.
    '''</summary>
    Friend WithEvents cbPoblacion As DevExpress.Xpf.Grid.LookUp.LookUpEdit
    
    '''<summary>
    '''Control ProvinciaPersona.
    '''</summary>
    Friend WithEvents ProvinciaPersona As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control LayoutItem13.
    '''</summary>
    Friend WithEvents LayoutItem13 As tsWPF.tsLayoutItem
    
    '''<summary>
    '''Control LayoutItem15.
    '''</summary>
    Friend WithEvents LayoutItem15 As tsWPF.tsLayoutItem
    
    '''<summary>
    '''Control teEmail1.
    '''</summary>
    Friend WithEvents teEmail1 As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control teEmail2.
    '''</summary>
    Friend WithEvents teEmail2 As DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''Control lgObservaciones.
    '''</summary>
    Friend WithEvents lgObservaciones As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''Control DXTabControl1.
    '''</summary>
    Friend WithEvents DXTabControl1 As DevExpress.Xpf.Core.DXTabControl
    
    '''<summary>
    '''Control tiDocumentos.
    '''</summary>
    Friend WithEvents tiDocumentos As DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''Control gcDocumentosListaEspera.
    '''</summary>
    Friend WithEvents gcDocumentosListaEspera As tsWPF.tsGridControl
    
    '''<summary>
    '''Control tvDocumentos.
    '''</summary>
    Friend WithEvents tvDocumentos As DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''Control btFichero.
    '''</summary>
    Friend WithEvents btFichero As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucalumnolistaespera.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
