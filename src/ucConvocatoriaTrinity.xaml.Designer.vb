#Disable Warning CA1726
Partial Class ucConvocatoriaTrinity
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents contenido As System.Windows.Controls.Grid
    Friend WithEvents lgDatos As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents teFechaOral As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents cbMes As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents teFechaEscrito As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents cbCentro As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents teFechaBaja As DevExpress.Xpf.Editors.DateEdit
    Friend WithEvents cbTipo As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents gc As tsWPF.tsGridControl
    Friend WithEvents gcNombre As tsWPF.tsGridColumn
    Friend WithEvents cbNivel As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoListening As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoSpeaking As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoOral As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoWriting As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoReading As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbResultadoEscrito As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tvAlumnos As DevExpress.Xpf.Grid.TableView
    Friend WithEvents lgTotalesClase As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents teTotalAlumnos As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teTotalTrinity As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teTotalFacturado As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents teTotalPendiente As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents lgDetalleAlumno As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents tcPestañas As DevExpress.Xpf.Core.DXTabControl
    Friend WithEvents tiEnviosCorreos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tbAsuntoCorreo As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents tbCuerpo As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbPlantilla As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents RutaDocumentoAdjunto As DevExpress.Xpf.Editors.ButtonEdit
    Friend WithEvents btEnviarCorreos As System.Windows.Controls.Button
    Friend WithEvents tiEnviosMensaje As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents tbAsunto As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents btEnviarMensaje As System.Windows.Controls.Button
    Friend WithEvents gcEstadisticas As tsWPF.tsGridControl
    Friend WithEvents tvEstadisticas As DevExpress.Xpf.Grid.TableView
    Friend WithEvents tiExpediente As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcExpediente As tsWPF.tsGridControl
    Friend WithEvents tvExpediente As DevExpress.Xpf.Grid.TableView
    Friend WithEvents btFicheroExpediente As DevExpress.Xpf.Editors.Settings.ButtonEditSettings
End Class
#Enable Warning CA1726
