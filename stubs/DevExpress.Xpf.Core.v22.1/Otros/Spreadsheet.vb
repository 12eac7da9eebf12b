' Stand-in for DevExpress.Spreadsheet (DevExpress.Spreadsheet.v22.1.Core) and DevExpress.Office.DocumentUnit:
' a workbook that keeps the file it loaded and the cell values, formats and pictures set on it.
' Nothing is calculated or rendered; saving writes back the file that was loaded.
Imports System.IO

Namespace DevExpress.Office
    Public Enum DocumentUnit
        Document
        Point
    End Enum
End Namespace

Namespace DevExpress.Spreadsheet

    Public Enum DocumentFormat
        Xlsx
        Xls
    End Enum

    Public Enum CalculationMode
        Automatic
        Manual
    End Enum

    <Flags>
    Public Enum WorksheetProtectionPermissions
        [Default] = 0
        SelectLockedCells = 1
        SelectUnlockedCells = 2
    End Enum

    ''' <summary>A libro: its worksheets and the bytes of the file it was loaded from.</summary>
    Public Class Workbook
        Private _fichero As Byte() = {}

        Public ReadOnly Property Worksheets As New WorksheetCollection
        Public ReadOnly Property DocumentSettings As New DocumentSettings
        Public Property Unit As DevExpress.Office.DocumentUnit

        ''' <summary>Starts an empty workbook.</summary>
        Public Sub CreateNewDocument()
            _fichero = {}
            Worksheets.Clear()
        End Sub

        Public Sub LoadDocument(stream As Stream, format As DocumentFormat)
            Using ms As New MemoryStream
                stream.CopyTo(ms)
                _fichero = ms.ToArray()
            End Using
            ' The loaded file is only kept as bytes and never read, so after loading there are no
            ' sheets and every cell reached through Worksheets starts empty, unlike DevExpress,
            ' which fills the sheets from the file.
            Worksheets.Clear()
        End Sub

        Public Sub LoadDocument(contenido As Byte(), format As DocumentFormat)
            _fichero = CType(contenido.Clone(), Byte())
            Worksheets.Clear()
        End Sub

        Public Sub LoadDocument(fileName As String, format As DocumentFormat)
            _fichero = File.ReadAllBytes(fileName)
            Worksheets.Clear()
        End Sub

        Public Sub SaveDocument(stream As Stream, format As DocumentFormat)
            ' Writes back the bytes kept by the last load, or nothing after CreateNewDocument,
            ' ignoring the format and any values, formats or pictures set since; DevExpress saves
            ' the workbook's current content in the given format.
            stream.Write(_fichero, 0, _fichero.Length)
        End Sub

        Public Sub SaveDocument(fileName As String, format As DocumentFormat)
            File.WriteAllBytes(fileName, _fichero)
        End Sub

        Public Function SaveDocument(format As DocumentFormat) As Byte()
            Return CType(_fichero.Clone(), Byte())
        End Function
    End Class

    Public Class DocumentSettings
        Public ReadOnly Property Calculation As New CalculationOptions
    End Class

    Public Class CalculationOptions
        Public Property Mode As CalculationMode
    End Class

    ''' <summary>The sheets; a sheet is made the first time its index is used.</summary>
    Public Class WorksheetCollection
        Private ReadOnly _hojas As New List(Of Worksheet)

        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Do While _hojas.Count <= index
                    _hojas.Add(New Worksheet)
                Loop
                Return _hojas(index)
            End Get
        End Property

        Friend Sub Clear()
            _hojas.Clear()
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly _filas As New Dictionary(Of Integer, Row)

        Public Sub New()
            Cells = New CellCollection(Me)
        End Sub

        Public ReadOnly Property Cells As CellCollection
        Public ReadOnly Property Pictures As New PictureCollection

        ''' <summary>Rows by zero-based index.</summary>
        Public ReadOnly Property Rows(index As Integer) As Row
            Get
                If Not _filas.ContainsKey(index) Then _filas(index) = New Row
                Return _filas(index)
            End Get
        End Property

        ''' <summary>
        ''' Empty body: the password and permissions are dropped and the sheet stays editable,
        ''' whereas DevExpress protects the worksheet.
        ''' </summary>
        Public Sub Protect(password As String, permissions As WorksheetProtectionPermissions)
        End Sub
    End Class

    Public Class Row
        Public Property Height As Double = 15
    End Class

    ''' <summary>Cells by A1 reference or by zero-based row and column.</summary>
    Public Class CellCollection
        Private ReadOnly _hoja As Worksheet
        Private ReadOnly _celdas As New Dictionary(Of String, Cell)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(hoja As Worksheet)
            _hoja = hoja
        End Sub

        Default Public ReadOnly Property Item(reference As String) As Cell
            Get
                Dim fila As Integer, columna As Integer
                Cell.Referencia(reference.Trim(), fila, columna)
                Return Item(fila, columna)
            End Get
        End Property

        Default Public ReadOnly Property Item(rowIndex As Integer, columnIndex As Integer) As Cell
            Get
                Dim clave = rowIndex & ":" & columnIndex
                If Not _celdas.ContainsKey(clave) Then _celdas(clave) = New Cell(_hoja, rowIndex, columnIndex)
                Return _celdas(clave)
            End Get
        End Property
    End Class

    Public Interface Formatting
        Property NumberFormat As String
    End Interface

    Public Class Protection
        Public Property Locked As Boolean = True
    End Class

    ''' <summary>A rectangle of cells.</summary>
    Public Class CellRange
        Public Sub New(worksheet As Worksheet, topRowIndex As Integer, leftColumnIndex As Integer, rowCount As Integer, columnCount As Integer)
            Me.Worksheet = worksheet
            Me.TopRowIndex = topRowIndex
            Me.LeftColumnIndex = leftColumnIndex
            Me.RowCount = rowCount
            Me.ColumnCount = columnCount
        End Sub

        Public ReadOnly Property Worksheet As Worksheet
        Public ReadOnly Property TopRowIndex As Integer
        Public ReadOnly Property LeftColumnIndex As Integer
        Public ReadOnly Property RowCount As Integer
        Public ReadOnly Property ColumnCount As Integer
    End Class

    Public Class Cell
        Inherits CellRange
        Implements Formatting

        Public Sub New(worksheet As Worksheet, rowIndex As Integer, columnIndex As Integer)
            MyBase.New(worksheet, rowIndex, columnIndex, 1, 1)
        End Sub

        Public Property Value As CellValue = CellValue.Empty
        Public Property FillColor As System.Drawing.Color
        Public Property NumberFormat As String = "" Implements Formatting.NumberFormat
        Public ReadOnly Property Protection As New Protection
        Public Property ColumnWidth As Double = 48
        Public Property RowHeight As Double = 15

        ''' <summary>No cell of the stand-in is merged.</summary>
        Public ReadOnly Property IsMerged As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function GetMergedRanges() As IList(Of CellRange)
            Return New List(Of CellRange)
        End Function

        Public Function GetRangeWithAbsoluteReference() As CellRange
            Return New CellRange(Worksheet, TopRowIndex, LeftColumnIndex, 1, 1)
        End Function

        ''' <summary>Turns an A1 reference into zero-based row and column.</summary>
        Friend Shared Sub Referencia(texto As String, ByRef fila As Integer, ByRef columna As Integer)
            Dim i = 0
            columna = 0
            Do While i < texto.Length AndAlso Char.IsLetter(texto(i))
                columna = columna * 26 + (AscW(Char.ToUpperInvariant(texto(i))) - AscW("A"c) + 1)
                i += 1
            Loop
            If i = 0 OrElse i = texto.Length Then Throw New ArgumentException("Referencia de celda no válida: " & texto)
            columna -= 1
            fila = Integer.Parse(texto.Substring(i)) - 1
        End Sub
    End Class

    ''' <summary>The value of a cell; text or number.</summary>
    Public Class CellValue
        Public Shared ReadOnly Empty As New CellValue(Nothing)

        Private ReadOnly _valor As Object

        Private Sub New(valor As Object)
            _valor = valor
        End Sub

        Private Shared Function FromObject(valor As Object) As CellValue
            Return If(valor Is Nothing, Empty, New CellValue(valor))
        End Function

        Public Overrides Function ToString() As String
            Return If(_valor Is Nothing, "", Convert.ToString(_valor))
        End Function

        Public Shared Widening Operator CType(valor As String) As CellValue
            Return FromObject(valor)
        End Operator

        Public Shared Widening Operator CType(valor As Integer) As CellValue
            Return FromObject(CDbl(valor))
        End Operator

    End Class

    Public Class SpreadsheetImageSource
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The stream is not read, so its image data is ignored; DevExpress builds the image source
        ''' from the stream's contents.
        ''' </summary>
        Public Shared Function FromStream(stream As Stream) As SpreadsheetImageSource
            Return New SpreadsheetImageSource
        End Function
    End Class

    Public Class Picture
    End Class

    Public Class PictureCollection
        Inherits List(Of Picture)

        ''' <summary>
        ''' Only appends a blank Picture; the image source, target range and aspect-ratio flag are
        ''' ignored, whereas DevExpress inserts the image over that range.
        ''' </summary>
        Public Function AddPicture(source As SpreadsheetImageSource, targetRange As CellRange, lockAspectRatio As Boolean) As Picture
            Dim p As New Picture
            Add(p)
            Return p
        End Function
    End Class

End Namespace
