' Builds class spreadsheets and prints stored report layouts for the desktop screens. Each of the
' two workbook builders loads an embedded xlsx template, fills a header block and one row per
' active enrolment, and places each student's photo in a cell area measured by GetCellDimension.
' Both then return the saved workbook as bytes, and both keep a splash screen up while they work.
' The printing entry points rebuild an XtraReport, set a "Fecha" parameter when the layout has
' one, and bind the data. They pass the report to the Boolean overload of ImprimeInforme and show
' any error in a message box instead of rethrowing it.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports System.Windows
Imports tsl5.Extensiones

Public Class Informes

    ''' <summary>
    ''' Returns xlsx bytes for one class, built from the ClasesDiarias template. It lists only
    ''' enrolments with no FechaBaja that are not ComoRefuerzo, the same filter used for the count
    ''' in D3. Any failure closes the splash and is rethrown as a plain Exception that keeps the
    ''' original message and has the original as its inner exception.
    ''' </summary>
    Public Shared Function GeneraExcelClase(clase As bdGarlaVan.clases) As Byte()
        Try
            ' The splash is closed on both the success path and the Catch path, each time after
            ' checking IsActive, so a failure never leaves it on screen.
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Excel clase: " & clase.Descripcion)
            Dim d As New Workbook
            Dim by As Byte() = My.Resources.ClasesDiarias
            Dim st As New IO.MemoryStream(by)
            d.LoadDocument(st, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            ' Manual calculation avoids recalculating formulas on every write. The Point unit
            ' makes ColumnWidth and RowHeight, as read by GetCellDimension, come back in points.
            d.DocumentSettings.Calculation.Mode = DevExpress.Spreadsheet.CalculationMode.Manual
            d.Unit = DevExpress.Office.DocumentUnit.Point

            ' Both sheets are protected before filling; later the input cells of each student row
            ' get Locked cleared, so in the saved file only those cells stay editable.
            d.Worksheets(0).Protect("es2016.", WorksheetProtectionPermissions.Default)
            d.Worksheets(1).Protect("es2016.", WorksheetProtectionPermissions.Default)

            ' The related professor, classroom and book are read only when their id has a value,
            ' while centrosacademicos is read without a check.
            If clase.idProfesor.HasValue Then
                d.Worksheets(0).Cells("B1").Value = clase.profesores.Nombre & " " & clase.profesores.Apellidos
            End If
            d.Worksheets(0).Cells("D1").Value = Now.ToString("dd/MM/yyyy")
            d.Worksheets(0).Cells("H1").Value = clase.idClase.ToString
            d.Worksheets(0).Cells("B2").Value = clase.centrosacademicos.Descripcion
            d.Worksheets(0).Cells("D2").Value = clase.DescripcionHorariaCortaIngles
            If clase.idAula.HasValue Then d.Worksheets(0).Cells("B3").Value = clase.aulas.Identificador
            d.Worksheets(0).Cells("D3").Value = clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing And x.ComoRefuerzo = False).Count.ToString
            If clase.idLibroTexto.HasValue Then d.Worksheets(0).Cells("B4").Value = clase.libros.Titulo.NothingAVacio

            ' Rows() is zero-based while A1 addresses are one-based, so setting Rows(fila) and
            ' then incrementing fila targets the same row. For the first student, Rows(7) is sheet
            ' row 8 and the cells written are A8, B8 and so on; the second student gets row 9.
            Dim fila As Integer = 7
            For Each asigna As bdGarlaVan.alumnosclases In clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing And x.ComoRefuerzo = False)
                d.Worksheets(0).Rows(fila).Height = 90

                fila += 1
                ' Column A holds the enrolment id with text format "@", which marks each filled
                ' row with the enrolment it belongs to.
                d.Worksheets(0).Cells("A" & fila.ToString).Value = asigna.idalumnoclase
                d.Worksheets(0).Cells("A" & fila.ToString).FillColor = Color.SkyBlue
                d.Worksheets(0).Cells("A" & fila.ToString).NumberFormat = "@"
                Dim Origen As Cell = d.Worksheets(0).Cells("E" & fila.ToString)
                Dim r As CellRange = Nothing
                Dim cELLWIDTH As Double
                Dim cELLHEIGHT As Double
                ' Fills the width, the height and r, where r is the merged area when E is merged
                ' and the single cell otherwise; r is the picture target below.
                GetCellDimension(Origen, cELLWIDTH, cELLHEIGHT, r)
                Dim o As New Windows.Shapes.Rectangle() With {.Width = cELLWIDTH * 4 / 3, .Height = cELLHEIGHT * 4 / 3, .Fill = Windows.Media.Brushes.Red}
                Dim bm As New Windows.Media.Imaging.RenderTargetBitmap(Convert.ToInt32(cELLWIDTH * 4 / 3) * 3, Convert.ToInt32(cELLHEIGHT * 4 / 3) * 3, 96 * 3, 96 * 3, Windows.Media.PixelFormats.Pbgra32)
                Dim r2 As New Windows.Rect(New Windows.Point(0, 0), New Windows.Point(cELLWIDTH * 4 / 3, cELLHEIGHT * 4 / 3))
                o.Arrange(r2)
                bm.Render(o)
                ' A photo is added only when the student has a file record with bytes; otherwise
                ' the photo cell stays empty.
                If asigna.alumnos.ficheros IsNot Nothing AndAlso asigna.alumnos.ficheros.Fichero IsNot Nothing Then
                Dim ms As New IO.MemoryStream(asigna.alumnos.ficheros.Fichero)
                Dim si As SpreadsheetImageSource = DevExpress.Spreadsheet.SpreadsheetImageSource.FromStream(ms)
                ms.Position = 0
                ' Places the decoded image into range r on the first sheet.
                Dim PictureFromStream As Picture = d.Worksheets(0).Pictures.AddPicture(si, r, True)
                End If
                d.Worksheets(0).Cells("B" & fila.ToString).Value = asigna.alumnos.NombreCompletoMayusculas
                d.Worksheets(0).Cells("B" & fila.ToString).FillColor = Color.SkyBlue
                d.Worksheets(0).Cells("C" & fila.ToString).Value = asigna.alumnos.email1
                d.Worksheets(0).Cells("C" & fila.ToString).FillColor = Color.SkyBlue
                ' Column D is the only cell of the row that is unlocked under the sheet
                ' protection.
                d.Worksheets(0).Cells("D" & fila.ToString).Protection.Locked = False
            Next
            ' ToArray copies the whole buffer whatever the stream position after SaveDocument.
            Dim msSalida As New IO.MemoryStream
            d.SaveDocument(msSalida, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            Return msSalida.ToArray
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            Throw New Exception(ex.Message, ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds the term-marks workbook for one class. The template depends on TipoNota: Trimestral,
    ''' TrimestralR or TrimestralRCG. If TipoNota is none of these, by stays Nothing, the
    ''' MemoryStream constructor throws, and the error is rethrown like any other.
    ''' </summary>
    Public Shared Function GeneraExcelNotasTrimestre(Trimestre As Integer, clase As bdGarlaVan.clases) As Byte()
        Try
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Generando Excel clase: " & clase.Descripcion & " Trimestre " & Trimestre.ToString)
            Dim d As New Workbook
            Dim by As Byte()
            Select Case CType(clase.TipoNota, bdGarlaVan.Utilidades.TipoCalificacion)
                Case bdGarlaVan.Utilidades.TipoCalificacion.Trimestral
                    by = My.Resources.CalificacionesTrimestrales
                Case bdGarlaVan.Utilidades.TipoCalificacion.TrimestralR
                    by = My.Resources.CalificacionesTrimestralesR
                Case bdGarlaVan.Utilidades.TipoCalificacion.TrimestralRCG
                    by = My.Resources.CalificacionesTrimestralesRCG
            End Select
            Dim st As New IO.MemoryStream(by)
            d.LoadDocument(st, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            d.DocumentSettings.Calculation.Mode = DevExpress.Spreadsheet.CalculationMode.Manual
            d.Unit = DevExpress.Office.DocumentUnit.Point

            d.Worksheets(0).Protect("es2016.", WorksheetProtectionPermissions.Default)
            d.Worksheets(1).Protect("es2016.", WorksheetProtectionPermissions.Default)

            If clase.idProfesor.HasValue Then
                d.Worksheets(0).Cells("B1").Value = clase.profesores.Nombre & " " & clase.profesores.Apellidos
            End If
            d.Worksheets(0).Cells("D1").Value = Now.ToString("dd/MM/yyyy")
            d.Worksheets(0).Cells("H1").Value = clase.idClase.ToString
            d.Worksheets(0).Cells("B2").Value = clase.centrosacademicos.Descripcion
            d.Worksheets(0).Cells("D2").Value = clase.DescripcionHorariaCortaIngles
            If clase.idAula.HasValue Then d.Worksheets(0).Cells("B3").Value = clase.aulas.Identificador
            ' Unlike the daily sheet, both this count and the row loop include ComoRefuerzo
            ' enrolments; only withdrawn ones (FechaBaja set) are left out.
            d.Worksheets(0).Cells("D3").Value = clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing).Count.ToString
            If clase.idLibroTexto.HasValue Then d.Worksheets(0).Cells("B4").Value = clase.libros.Titulo.NothingAVacio
            ' D4 records which term the sheet is for, next to the same header cells the daily
            ' sheet fills.
            d.Worksheets(0).Cells("D4").Value = Trimestre.ToString


            Dim fila As Integer = 7
            For Each asigna As bdGarlaVan.alumnosclases In clase.alumnosclases.Where(Function(x) x.FechaBaja Is Nothing)
                d.Worksheets(0).Rows(fila).Height = 90

                fila += 1
                d.Worksheets(0).Cells("A" & fila.ToString).Value = asigna.idalumnoclase
                d.Worksheets(0).Cells("A" & fila.ToString).FillColor = Color.SkyBlue
                d.Worksheets(0).Cells("A" & fila.ToString).NumberFormat = "@"
                ' Here the photo goes in column C, not E, matching this template's layout.
                Dim Origen As Cell = d.Worksheets(0).Cells("C" & fila.ToString)
                Dim r As CellRange = Nothing
                Dim cELLWIDTH As Double
                Dim cELLHEIGHT As Double
                GetCellDimension(Origen, cELLWIDTH, cELLHEIGHT, r)
                Dim o As New Windows.Shapes.Rectangle() With {.Width = cELLWIDTH * 4 / 3, .Height = cELLHEIGHT * 4 / 3, .Fill = Windows.Media.Brushes.Red}
                Dim bm As New Windows.Media.Imaging.RenderTargetBitmap(Convert.ToInt32(cELLWIDTH * 4 / 3) * 3, Convert.ToInt32(cELLHEIGHT * 4 / 3) * 3, 96 * 3, 96 * 3, Windows.Media.PixelFormats.Pbgra32)
                Dim r2 As New Windows.Rect(New Windows.Point(0, 0), New Windows.Point(cELLWIDTH * 4 / 3, cELLHEIGHT * 4 / 3))
                o.Arrange(r2)
                bm.Render(o)
                If asigna.alumnos.ficheros IsNot Nothing AndAlso asigna.alumnos.ficheros.Fichero IsNot Nothing Then
                Dim ms As New IO.MemoryStream(asigna.alumnos.ficheros.Fichero)
                Dim si As SpreadsheetImageSource = DevExpress.Spreadsheet.SpreadsheetImageSource.FromStream(ms)
                ms.Position = 0
                Dim PictureFromStream As Picture = d.Worksheets(0).Pictures.AddPicture(si, r, True)
                End If
                d.Worksheets(0).Cells("B" & fila.ToString).Value = asigna.alumnos.NombreCompletoMayusculas
                d.Worksheets(0).Cells("B" & fila.ToString).FillColor = Color.SkyBlue
                ' Columns D through J, seven cells per student, are unlocked as the mark-entry
                ' area; the rest of the row stays protected.
                d.Worksheets(0).Cells("D" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("E" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("F" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("G" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("H" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("I" & fila.ToString).Protection.Locked = False
                d.Worksheets(0).Cells("J" & fila.ToString).Protection.Locked = False
            Next
            Dim msSalida As New IO.MemoryStream
            d.SaveDocument(msSalida, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            Return msSalida.ToArray
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive = True Then DevExpress.Xpf.Core.DXSplashScreen.Close()
            Throw New Exception(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Measures a cell in the workbook's current unit and returns the range a picture should fill.
    ''' An unmerged cell gives its own width and height and an absolute range to itself. A merged
    ''' cell uses its first merged range: the widths of the range's columns are added along its top
    ''' row, and the heights of its rows down its left column. Example: a cell in merged E8:F8 with
    ''' column widths 60 and 40 gives width 100 and the height of row 8.
    ''' </summary>
    Friend Shared Sub GetCellDimension(cell As DevExpress.Spreadsheet.Cell, ByRef width As Double, ByRef height As Double, ByRef range As DevExpress.Spreadsheet.CellRange)
        width = 0
        height = 0
        If Not cell.IsMerged Then
            width = cell.ColumnWidth
            height = cell.RowHeight
            range = cell.GetRangeWithAbsoluteReference()
            Return
        End If

        range = cell.GetMergedRanges().First()
        For colOffsetIndex As Integer = 0 To range.ColumnCount - 1
            width += cell.Worksheet.Cells(range.TopRowIndex, range.LeftColumnIndex + colOffsetIndex).ColumnWidth
        Next colOffsetIndex
        For rowOffsetIndex As Integer = 0 To range.RowCount - 1
            height += cell.Worksheet.Cells(range.TopRowIndex + rowOffsetIndex, range.LeftColumnIndex).RowHeight
        Next rowOffsetIndex
    End Sub

    ''' <summary>
    ''' Prints a stored template with the given data. For template code PRCLRE, Datos must be a
    ''' List(Of alumnos), or the CType throws and the message box shows the error. That list is
    ''' replaced by the students who have at least one refuerzo class dated today or later, sorted
    ''' by current class description and then by full name.
    ''' </summary>
    Friend Shared Sub ImprimeInforme(Pl As bdGarlaVan.plantillas, Datos As Object)
        Try
            ''Parámetoros predefinidos
            If Pl.Codigo = "PRCLRE" Then
                Dim dl As List(Of bdGarlaVan.alumnos) = CType(Datos, List(Of bdGarlaVan.alumnos))
                Dim af As Date = Now.Date
                Datos = dl.Where(Function(x) x.alumnosrefuerzos.Any(Function(y) y.clasesrefuerzo.Fecha >= af)).OrderBy(Function(x) x.ClaseActual.Descripcion).ThenBy(Function(x) x.NombreCompleto).ToList
            End If
            Dim xr As New XtraReport
            ' The layout bytes are decoded as UTF-8 and written back through a StreamWriter, so
            ' FromStream reads the text from the writer's underlying MemoryStream.
            Dim strFile = System.Text.Encoding.UTF8.GetString(Pl.ficheros.Fichero)
            Using tw As New IO.StreamWriter(New IO.MemoryStream)
                tw.Write(strFile)
                tw.Flush() ' ** IMPORTANT ** flush the stream before you use it!
                xr = DevExpress.XtraReports.UI.XtraReport.FromStream(tw.BaseStream, True)
            End Using
            Try
                ' First throws when the layout has no parameter named Fecha. The empty Catch
                ' swallows that, so such layouts still print without it.
                With xr.Parameters.Cast(Of Object).Select(Function(p) CType(p, Parameter)).Where(Function(p) p.Name = "Fecha").First
                    .Value = AhoraMysql(Nothing)
                    .Visible = False
                End With
            Catch ex As Exception

            End Try

            xr.DataSource = Datos
            ' Binds to the Boolean overload below, which opens the print dialog when passed False.
            ImprimeInforme(xr, False)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the template overload, for a report object that is already built; the caller's
    ''' Datos is bound unchanged, with no PRCLRE filtering.
    ''' </summary>
    Friend Shared Sub ImprimeInforme(Pl As DevExpress.XtraReports.UI.XtraReport, Datos As Object)
        Try
            Try
                With Pl.Parameters.Cast(Of Object).Select(Function(p) CType(p, Parameter)).Where(Function(p) p.Name = "Fecha").First
                    .Value = AhoraMysql(Nothing)
                    .Visible = False
                End With
            Catch ex As Exception

            End Try

            Pl.DataSource = Datos
            ImprimeInforme(Pl, False)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the template by id in the given context and prints it with Datasource. An id of 0
    ''' is rejected with a prompt to pick a template, and an id with no matching row makes First
    ''' throw. Both cases end in the message box, and the context is also passed to AhoraMysql for
    ''' the Fecha value.
    ''' </summary>
    Friend Shared Sub MuestraImpresos(ByVal bd As bdGarlaVan.calnoriaEntities, idPlantilla As Integer, Datasource As Object, GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup, dc As DevExpress.Xpf.Docking.DockController)
        Try
            If idPlantilla = 0 Then Throw New Exception("Seleccione primero la plantilla a imprimir")
            Dim xr As New DevExpress.XtraReports.UI.XtraReport
            Dim pla As bdGarlaVan.plantillas = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
            Dim strFile = System.Text.Encoding.UTF8.GetString(pla.ficheros.Fichero)
            Using tw As New IO.StreamWriter(New IO.MemoryStream)
                tw.Write(strFile)
                tw.Flush() ' ** IMPORTANT ** flush the stream before you use it!
                xr = DevExpress.XtraReports.UI.XtraReport.FromStream(tw.BaseStream, True)


            End Using
            Try
                With xr.Parameters.Cast(Of Object).Select(Function(p) CType(p, Parameter)).Where(Function(p) p.Name = "Fecha").First
                    .Value = AhoraMysql(bd)
                    .Visible = False
                End With
            Catch ex As Exception

            End Try
            xr.DataSource = Datasource
            ImprimeInforme(xr, False)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Final step shared by every print path. Every parameter is hidden so the preview does not ask
    ''' for values, and the document is built before printing. True sends it straight to Print, and
    ''' False opens the print dialog so the user picks the printer.
    ''' </summary>
    Friend Shared Sub ImprimeInforme(xr As XtraReport, ImpresoraPredeterminada As Boolean)
        For Each param As Parameter In xr.Parameters
            param.Visible = False
        Next
        xr.CreateDocument(True)
        If ImpresoraPredeterminada Then
            xr.Print("")
        Else
            xr.PrintDialog()
        End If

    End Sub
    ''' <summary>
    ''' Opens a generic listing in the document group of the window hosting Origen; Origen must sit
    ''' inside a dxwInicio window for the conversion and the grupodoc access to succeed.
    ''' </summary>
    Friend Shared Sub ListadoGenerico(Origen As Windows.Controls.UserControl, Titulo As String, Listado As Object)
        Dim Principal As dxwInicio = Windows.Window.GetWindow(Origen)
        tsWPF.ucListado.MuestraListado(Listado, Titulo, Principal.grupodoc, dcfg, dcn, dsc, Nothing, Nothing)
    End Sub
End Class
