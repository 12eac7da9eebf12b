Imports DevExpress.Xpf.Core
Imports System.Windows.Controls
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Grid

Partial Public Class ucEvaluacion

    Inherits UserControl
    Implements tsWPF.IApCabLin, System.Windows.Markup.IComponentConnector

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucevaluacion.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

End Class
