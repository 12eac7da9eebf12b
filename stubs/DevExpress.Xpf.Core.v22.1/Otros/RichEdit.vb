' Stand-in for DevExpress.XtraRichEdit (RichEditControl, DocumentFormat), DevExpress.XtraRichEdit.API.Native
' (MailMergeOptions, MergeMode), DevExpress.Xpf.RichEdit (RichEditControl, CommandBarStyle) and
' DevExpress.Office.Services (IUriStreamProvider, IUriStreamService). A document is kept as the bytes it
' was loaded from; a mail merge writes the template to the output; the command bar is a stored choice,
' and nothing is shown, printed or exported.
Imports System.IO

Namespace DevExpress.Office.Services

    ''' <summary>Gives the stream of an image named by a URI in a document.</summary>
    Public Interface IUriStreamProvider
        Function GetStream(uri As String) As Stream
    End Interface

    Public Interface IUriStreamService
        Sub RegisterProvider(provider As IUriStreamProvider)
    End Interface

    ''' <summary>Takes the providers; no image of a document is asked for here.</summary>
    Public Class UriStreamService
        Implements IUriStreamService

        Public Sub RegisterProvider(provider As IUriStreamProvider) Implements IUriStreamService.RegisterProvider
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraRichEdit.API.Native

    Public Enum MergeMode
        NewParagraph
        NewSection
    End Enum

    Public Class MailMergeOptions
        Public Property DataSource As Object
        Public Property MergeMode As MergeMode
    End Class

End Namespace

Namespace DevExpress.XtraRichEdit

    Public Enum DocumentFormat
        Undefined
        OpenXml
        Doc
        OpenDocument
    End Enum

    ''' <summary>The document of a rich edit control: the bytes it was loaded with.</summary>
    Friend Class DocumentoRichEdit
        Public Property Contenido As Byte() = {}

        Public Sub Carga(stream As Stream)
            Using ms As New MemoryStream
                stream.CopyTo(ms)
                Contenido = ms.ToArray()
            End Using
        End Sub

        Public Sub Guarda(stream As Stream)
            stream.Write(Contenido, 0, Contenido.Length)
        End Sub
    End Class

    Public Class RichEditMailMergeOptions
        Public Property DataSource As Object
    End Class

    Public Class RichEditControlOptions
        Public ReadOnly Property MailMerge As New RichEditMailMergeOptions
    End Class

    ''' <summary>Rich text editor without a window (WinForms control).</summary>
    Public Class RichEditControl
        Private ReadOnly _servicios As New Dictionary(Of Type, Object) From {
            {GetType(DevExpress.Office.Services.IUriStreamService), New DevExpress.Office.Services.UriStreamService}}

        Friend ReadOnly Property Documento As New DocumentoRichEdit

        Public Function GetService(Of T)() As T
            Dim s As Object = Nothing
            Return If(_servicios.TryGetValue(GetType(T), s), CType(s, T), Nothing)
        End Function

        Public Sub LoadDocument(stream As Stream, documentFormat As DocumentFormat)
            Documento.Carga(stream)
        End Sub

        Public Function CreateMailMergeOptions() As API.Native.MailMergeOptions
            Return New API.Native.MailMergeOptions
        End Function

        ''' <summary>Writes the merged document: the template as loaded (fields are not filled).</summary>
        Public Sub MailMerge(options As API.Native.MailMergeOptions, targetStream As Stream, targetFormat As DocumentFormat)
            Documento.Guarda(targetStream)
        End Sub

        Public Sub Print()
        End Sub

        Public Sub ShowPrintDialog()
        End Sub

        Public Sub ExportToPdf(stream As Stream)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Xpf.RichEdit

    ''' <summary>The command bar built into the control.</summary>
    Public Enum CommandBarStyle
        Empty
        Ribbon
    End Enum

    ''' <summary>Rich text editor control of WPF.</summary>
    Public Class RichEditControl
        Inherits System.Windows.Controls.Control

        Friend ReadOnly Property Documento As New DevExpress.XtraRichEdit.DocumentoRichEdit
        Public ReadOnly Property Options As New DevExpress.XtraRichEdit.RichEditControlOptions
        ''' <summary>Ribbon: the control shows DevExpress's ribbon, its Mail Merge page included.</summary>
        Public Property CommandBarStyle As CommandBarStyle

        Public Sub LoadDocument(stream As Stream, documentFormat As DevExpress.XtraRichEdit.DocumentFormat)
            Documento.Carga(stream)
        End Sub

        Public Sub SaveDocument(stream As Stream, documentFormat As DevExpress.XtraRichEdit.DocumentFormat)
            Documento.Guarda(stream)
        End Sub

        Public Function CreateMailMergeOptions() As DevExpress.XtraRichEdit.API.Native.MailMergeOptions
            Return New DevExpress.XtraRichEdit.API.Native.MailMergeOptions
        End Function

        ''' <summary>Writes the merged document: the template as loaded (fields are not filled).</summary>
        Public Sub MailMerge(options As DevExpress.XtraRichEdit.API.Native.MailMergeOptions, targetStream As Stream, targetFormat As DevExpress.XtraRichEdit.DocumentFormat)
            Documento.Guarda(targetStream)
        End Sub
    End Class

End Namespace
