Partial Public Class ucCliente
    
    '''<summary>
    '''contenido control.
    '''</summary>
    Friend WithEvents contenido As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''lgDatosIdentificativos control.
    '''</summary>
    Friend WithEvents lgDatosIdentificativos As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''cbCentroAcademico control.
    '''</summary>
    Friend WithEvents cbCentroAcademico As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''cbSerieFactura control.
    '''</summary>
    Friend WithEvents cbSerieFactura As Global.DevExpress.Xpf.Editors.ComboBoxEdit
    
    '''<summary>
    '''lgContacto control.
    '''</summary>
    Friend WithEvents lgContacto As Global.DevExpress.Xpf.LayoutControl.LayoutGroup
    
    '''<summary>
    '''LayoutItem8 control.
    '''</summary>
    Friend WithEvents LayoutItem8 As Global.tsWPF.tsLayoutItem
    
    '''<summary>
    '''LayoutItem1 control.
    '''</summary>
    Friend WithEvents LayoutItem1 As Global.tsWPF.tsLayoutItem
    
    '''<summary>
    '''teCodigoPostal control.
    '''</summary>
    Friend WithEvents teCodigoPostal As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''wcc control.
    '''</summary>
    Friend WithEvents wcc As Global.WebEye.WebCameraControl
    
    '''<summary>
    '''tslPoblacion control.
    '''</summary>
    Friend WithEvents tslPoblacion As Global.tsWPF.tsLayoutItem
    
    '''<summary>
    '''cbPoblacion control.
    '''</summary>
    Friend WithEvents cbPoblacion As Global.DevExpress.Xpf.Grid.LookUp.LookUpEdit
    
    '''<summary>
    '''ProvinciaPersona control.
    '''</summary>
    Friend WithEvents ProvinciaPersona As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''LayoutItem13 control.
    '''</summary>
    Friend WithEvents LayoutItem13 As Global.tsWPF.tsLayoutItem
    
    '''<summary>
    '''LayoutItem15 control.
    '''</summary>
    Friend WithEvents LayoutItem15 As Global.tsWPF.tsLayoutItem
    
    '''<summary>
    '''teEmail1 control.
    '''</summary>
    Friend WithEvents teEmail1 As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''teEmail2 control.
    '''</summary>
    Friend WithEvents teEmail2 As Global.DevExpress.Xpf.Editors.TextEdit
    
    '''<summary>
    '''tcPestañas control.
    '''</summary>
    Friend WithEvents tcPestañas As Global.DevExpress.Xpf.Core.DXTabControl
    
    '''<summary>
    '''tiAlbaranesPendientes control.
    '''</summary>
    Friend WithEvents tiAlbaranesPendientes As Global.DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''btNuevoAlbaran control.
    '''</summary>
    Public WithEvents btNuevoAlbaran As Global.DevExpress.Xpf.Bars.BarButtonItem
    
    '''<summary>
    '''btFacturarAlbaranes control.
    '''</summary>
    Public WithEvents btFacturarAlbaranes As Global.DevExpress.Xpf.Bars.BarButtonItem
    
    '''<summary>
    '''gcAlbaranesPendientes control.
    '''</summary>
    Friend WithEvents gcAlbaranesPendientes As Global.tsWPF.tsGridControl
    
    '''<summary>
    '''tvAlbaranesPendientes control.
    '''</summary>
    Friend WithEvents tvAlbaranesPendientes As Global.DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''tiAlbaranesFacturados control.
    '''</summary>
    Friend WithEvents tiAlbaranesFacturados As Global.DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''gcAlbaranesFacturados control.
    '''</summary>
    Friend WithEvents gcAlbaranesFacturados As Global.tsWPF.tsGridControl
    
    '''<summary>
    '''tvAlbaranesFacturados control.
    '''</summary>
    Friend WithEvents tvAlbaranesFacturados As Global.DevExpress.Xpf.Grid.TableView
    
    '''<summary>
    '''tifacturas control.
    '''</summary>
    Friend WithEvents tifacturas As Global.DevExpress.Xpf.Core.DXTabItem
    
    '''<summary>
    '''btNuevaFactura control.
    '''</summary>
    Public WithEvents btNuevaFactura As Global.DevExpress.Xpf.Bars.BarButtonItem
    
    '''<summary>
    '''gcfacturas control.
    '''</summary>
    Friend WithEvents gcfacturas As Global.tsWPF.tsGridControl
    
    '''<summary>
    '''tvfacturas control.
    '''</summary>
    Friend WithEvents tvfacturas As Global.DevExpress.Xpf.Grid.TableView
End Class
