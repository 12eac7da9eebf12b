Imports DevExpress.Mvvm.UI
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.DXBinding
Imports DevExpress.Xpf.DXPrinting.Native
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Popups
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports System
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Ink
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports tsWPF


Partial Public Class ucClasesRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements System.Windows.Markup.IComponentConnector

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents lgFiltros As DevExpress.Xpf.LayoutControl.LayoutGroup

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents cbIncluirTodas As DevExpress.Xpf.Editors.CheckEdit

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents liFechaInicial As tsWPF.tsLayoutItem

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents teFechaInicial As DevExpress.Xpf.Editors.DateEdit

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents liFechaFinal As tsWPF.tsLayoutItem

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents teFechaFinal As DevExpress.Xpf.Editors.DateEdit

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gc As tsWPF.tsGridControl

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcFichero As tsWPF.tsGridColumn

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents btFicheroAnotaciones As DevExpress.Xpf.Editors.Settings.ButtonEditSettings

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcAlumnos As DevExpress.Xpf.Grid.GridControl

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents tvObjetivosPorAlumno As DevExpress.Xpf.Grid.TableView

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields")>  _
    Friend WithEvents gcCodigo As tsWPF.tsGridColumn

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
        Dim resourceLocater As System.Uri = New System.Uri("/GarlaVan;component/ucclasesrefuerzo.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)

    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1021:AvoidOutParameters"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity"),  _
     System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily")>  _
    Sub System_Windows_Markup_IComponentConnector_Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        Select Case connectionId
        Case 1
            Me.lgFiltros = CType(target,DevExpress.Xpf.LayoutControl.LayoutGroup)
        Case 2
            Me.cbIncluirTodas = CType(target,DevExpress.Xpf.Editors.CheckEdit)
        Case 3
            Me.liFechaInicial = CType(target,tsWPF.tsLayoutItem)
        Case 4
            Me.teFechaInicial = CType(target,DevExpress.Xpf.Editors.DateEdit)
        Case 5
            Me.liFechaFinal = CType(target,tsWPF.tsLayoutItem)
        Case 6
            Me.teFechaFinal = CType(target,DevExpress.Xpf.Editors.DateEdit)
        Case 7
            Me.gc = CType(target,tsWPF.tsGridControl)
        Case 8
            Me.gcFichero = CType(target,tsWPF.tsGridColumn)
        Case 9
            Me.btFicheroAnotaciones = CType(target,DevExpress.Xpf.Editors.Settings.ButtonEditSettings)
        Case 10
            Me.gcAlumnos = CType(target,DevExpress.Xpf.Grid.GridControl)
        Case 11
            Me.tvObjetivosPorAlumno = CType(target,DevExpress.Xpf.Grid.TableView)
        Case 12
            Me.gcCodigo = CType(target,tsWPF.tsGridColumn)
        End Select
        Me._contentLoaded = true
    End Sub
End Class
