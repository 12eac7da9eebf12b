Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin, System.Windows.Markup.IComponentConnector
    
    Friend WithEvents ClaseRefuerzo As GarlaVan.ucClaseRefuerzo
    
    Friend WithEvents contenido As System.Windows.Controls.Grid
    
    Friend WithEvents lgDatosClase As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    Friend WithEvents teFecha As DevExpress.Xpf.Editors.DateEdit
    
    Friend WithEvents HoraInicio As DevExpress.Xpf.Editors.DateEdit
    
    Friend WithEvents HoraFin As DevExpress.Xpf.Editors.DateEdit
    
    Friend WithEvents cbCentroAcademico As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents cbTipo As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents cbLibro As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents cbGrupoRefuerzo As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents cbProfesores As DevExpress.Xpf.Grid.LookUp.LookUpEdit
    
    Friend WithEvents cbAula As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents DXTabControl1 As DevExpress.Xpf.Core.DXTabControl
    
    Friend WithEvents gcAlumnos As tsWPF.tsGridControl
    
    Friend WithEvents tvAlumnos As tsWPF.tsTableView
    
    Friend WithEvents gcDocumentosPorAlumno As DevExpress.Xpf.Grid.GridControl
    
    Friend WithEvents tvObjetivosPorAlumno As DevExpress.Xpf.Grid.TableView
    
    Friend WithEvents gcNota As tsWPF.tsGridColumn
    
    Friend WithEvents cbNota As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    Friend WithEvents cbCausaBajaRefuerzo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    
    Friend WithEvents gcCodigo As tsWPF.tsGridColumn
    
    Friend WithEvents gcCodigo2 As tsWPF.tsGridColumn
    
    Friend WithEvents gcClaseActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcProfesorActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcLibroActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcCursoEscolarActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcCentroEscolarActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcObservacionesM As tsWPF.tsGridColumn
    
    Friend WithEvents gcAulaActual As tsWPF.tsGridColumn
    
    Friend WithEvents gcClaseAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents gcLibroAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents gcProfesorAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents gcCursoEscolarAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents gcCentroEscolarAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents gcAulaAnterior As tsWPF.tsGridColumn
    
    Friend WithEvents lgDetalleAlumno As DevExpress.Xpf.LayoutControl.LayoutGroup
    
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    
    Friend WithEvents BarManager1 As DevExpress.Xpf.Bars.BarManager
    
    Friend WithEvents barViewNavigator As DevExpress.Xpf.Bars.Bar
    
    Friend WithEvents barArrangeView As DevExpress.Xpf.Bars.Bar
    
    Friend WithEvents biNavigateViewBackward As DevExpress.Xpf.Bars.BarButtonItem
    
    Friend WithEvents biNavigateViewForward As DevExpress.Xpf.Bars.BarButtonItem
    
    Friend WithEvents biGotoToday As DevExpress.Xpf.Bars.BarButtonItem
    
    Friend WithEvents biViewZoomIn As DevExpress.Xpf.Bars.BarButtonItem
    
    Friend WithEvents biViewZoomOut As DevExpress.Xpf.Bars.BarButtonItem
    
    Friend WithEvents biSwitchToDayView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents biSwitchToWorkWeekView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents biSwitchToWeekView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents biSwitchToFullWeekView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents biSwitchToMonthView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents biSwitchToTimelineView As DevExpress.Xpf.Bars.BarCheckItem
    
    Friend WithEvents schctrl As DevExpress.Xpf.Scheduler.SchedulerControl
    
    Friend WithEvents gcEnvioCorreosMensajes As tsWPF.tsGridControl
    
    Friend WithEvents tvEnvioCorreoMensajes As tsWPF.tsTableView
    
    Friend WithEvents tiEnviosCorreos As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents tbAsuntoCorreo As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents tbCuerpo As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents cbPlantilla As DevExpress.Xpf.Editors.ComboBoxEdit
    
    Friend WithEvents RutaDocumentoAdjunto As DevExpress.Xpf.Editors.ButtonEdit
    
    Friend WithEvents btEnviarCorreos As System.Windows.Controls.Button
    
    Friend WithEvents btEnviarCorreosProfesor As System.Windows.Controls.Button
    
    Friend WithEvents tiEnviosMensaje As DevExpress.Xpf.Core.DXTabItem
    
    Friend WithEvents tbAsunto As DevExpress.Xpf.Editors.TextEdit
    
    Friend WithEvents btEnviarMensaje As System.Windows.Controls.Button
    
    Friend WithEvents btEnviarMensajeProfesor As System.Windows.Controls.Button
    
    Friend WithEvents gcCorreos As tsWPF.tsGridControl
    
    Friend WithEvents tvCorreos As DevExpress.Xpf.Grid.TableView
    
    Friend WithEvents gcMensaje As tsWPF.tsGridControl
    
    Friend WithEvents tvMensaje As DevExpress.Xpf.Grid.TableView
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucclaserefuerzo.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
    End Sub
    
End Class
