' Stand-in for DevExpress.XtraReports (XtraReports.UI.XtraReport with its bands and labels,
' XtraReports.Parameters, and the report designer of XtraReports.UserDesigner). A report keeps its
' layout, bands, parameters and data source; nothing is laid out, printed, exported or shown.
Imports System.Collections.ObjectModel
Imports System.IO

Namespace DevExpress.XtraReports.Parameters

    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
        Public Property Visible As Boolean = True
    End Class

    Public Class ParameterCollection
        Inherits Collection(Of Parameter)
    End Class

End Namespace

Namespace DevExpress.XtraReports.UI

    ''' <summary>A report: its saved layout (REPX), parameters and data source.</summary>
    Public Class XtraReport

        Private _disposicion As Byte() = {}

        Public ReadOnly Property Parameters As New Parameters.ParameterCollection
        Public ReadOnly Property Bands As New BandCollection
        Public Property DataSource As Object
        Public Property DisplayName As String
        Public Property Name As String
        Public Property Tag As Object

        ''' <summary>Loads a report from its saved layout.</summary>
        Public Shared Function FromStream(stream As Stream, loadState As Boolean) As XtraReport
            If stream.CanSeek Then stream.Position = 0
            Dim r As New XtraReport
            r.LoadLayout(stream)
            Return r
        End Function

        Private Sub LoadLayout(stream As Stream)
            Using ms As New MemoryStream
                stream.CopyTo(ms)
                _disposicion = ms.ToArray()
            End Using
        End Sub

        Public Sub SaveLayout(stream As Stream)
            stream.Write(_disposicion, 0, _disposicion.Length)
        End Sub

        Public Sub CreateDocument(Optional buildPagesInBackground As Boolean = False)
        End Sub

        Public Sub Print(Optional printerName As String = "")
        End Sub

        Public Function PrintDialog() As Boolean?
            Return False
        End Function

        Public Sub ExportToPdf(stream As Stream)
        End Sub
    End Class

    ''' <summary>A part of the report (page header, detail...): its height and controls.</summary>
    Public MustInherit Class Band
        Public Property HeightF As Single
        Public ReadOnly Property Controls As New XRControlCollection
    End Class

    Public Class PageHeaderBand
        Inherits Band
    End Class

    ''' <summary>The band repeated for each row of the data source.</summary>
    Public Class DetailBand
        Inherits Band
    End Class

    Public Class BandCollection
        Inherits Collection(Of Band)
    End Class

    ''' <summary>A report control: its text, place and size, format and bound expressions.</summary>
    Public Class XRControl
        Public Property Text As String
        Public Property LeftF As Single
        Public Property TopF As Single
        Public Property WidthF As Single
        Public Property HeightF As Single
        Public Property TextFormatString As String
        Public ReadOnly Property ExpressionBindings As New ExpressionBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRControlCollection
        Inherits Collection(Of XRControl)
    End Class

    ''' <summary>Sets a control property from an expression over the current row (e.g. "[Alumno]");
    ''' the stand-in renders nothing, so it keeps none of them.</summary>
    Public Class ExpressionBinding
        Public Sub New(eventName As String, propertyName As String, expression As String)
        End Sub
    End Class

    Public Class ExpressionBindingCollection
        Inherits Collection(Of ExpressionBinding)
    End Class

End Namespace

Namespace DevExpress.XtraReports.UserDesigner

    Public Enum ReportCommand
        SaveFile
        SaveFileAs
        SaveAll
    End Enum

    ''' <summary>Handles designer commands (for example saving the report).</summary>
    Public Interface ICommandHandler
        Sub HandleCommand(command As ReportCommand, args As Object())
        Function CanHandleCommand(command As ReportCommand, ByRef useNextHandler As Boolean) As Boolean
    End Interface

    Public Class DesignerLoadedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub DesignerLoadedEventHandler(sender As Object, e As DesignerLoadedEventArgs)

    ''' <summary>The design surface of one report.</summary>
    Public Class XRDesignPanel
        Public Property Report As DevExpress.XtraReports.UI.XtraReport
    End Class

    ''' <summary>Opens reports in design panels.</summary>
    Public Class XRDesignMdiController
        Public Event DesignPanelLoaded As DesignerLoadedEventHandler

        ''' <summary>Puts the report in a new design panel, which raises DesignPanelLoaded.</summary>
        Public Sub OpenReport(report As DevExpress.XtraReports.UI.XtraReport)
            RaiseEvent DesignPanelLoaded(New XRDesignPanel With {.Report = report}, New DesignerLoadedEventArgs)
        End Sub

        Public Sub AddCommandHandler(handler As ICommandHandler)
        End Sub
    End Class

    ''' <summary>The report designer window (WinForms form); nothing is shown.</summary>
    Public Class XRDesignForm
        Public ReadOnly Property DesignMdiController As New XRDesignMdiController

        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            Return System.Windows.Forms.DialogResult.None
        End Function
    End Class

End Namespace
