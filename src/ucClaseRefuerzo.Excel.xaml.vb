' Fills a spreadsheet report for one reinforcement class, starting from the Sesion template stored
' in the project resources. First the class data go into the header cells of rows 1 to 5. Then a
' section is written for each student who is still active, and the workbook is saved to the given
' path. The running row counter cont is the only state the loops share, and each write moves it
' forward. IncluirObjetivos picks the layout. When it is false, a grey header row comes first and
' each student takes one row. When it is true, each student gets a block made of a details row, an
' objectives header row and one row per objective.
Imports bdGarlaVan
Imports tsUtilsPDF
Imports tsl5.Extensiones
Imports tsl5.Extensiones.StringExtensions
Imports System.IO
Imports System.Drawing
Imports System.Windows
Imports DevExpress


Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApCabLin


#Region "Excel"
    ''' <summary>
    ''' Nullable values that are read through .Value without a check (Fecha, HoraInicio, HoraFin)
    ''' must be set. Otherwise the call fails and the error goes to the Catch block below.
    ''' </summary>
    Friend Shared Sub GeneraExcelRefuerzo(ra As bdGarlaVan.clasesrefuerzo, ByVal IncluirObjetivos As Boolean, ByVal Fichero As String)
        Try
            Dim workbook As New Spreadsheet.Workbook
            Dim bytes = My.Resources.Sesion
            Dim ms As New MemoryStream(bytes)
            workbook.LoadDocument(ms, Spreadsheet.DocumentFormat.Xlsx)
            ' Automatic calculation keeps any formulas in the template up to date as the cells are
            ' filled.
            workbook.DocumentSettings.Calculation.Mode = Spreadsheet.CalculationMode.Automatic
            ' Sets points as the unit for layout sizes, so measurements made on this workbook are
            ' in points.
            workbook.Unit = DevExpress.Office.DocumentUnit.Point

            workbook.Worksheets(0).Cells("F1").Value = ra.idClaseRefuerzo.ToString

            workbook.Worksheets(0).Cells("B2").Value = ra.centrosacademicos.Descripcion
            If ra.idAula.HasValue Then
                workbook.Worksheets(0).Cells("B3").Value = ra.aulas.Identificador
            End If
            workbook.Worksheets(0).Cells("D3").Value = ra.alumnosrefuerzos.Count.ToString
            ' "d" is the short date pattern of the current culture, so the shown date format
            ' depends on the machine.
            workbook.Worksheets(0).Cells("D1").Value = ra.Fecha.Value.ToString("d")
            workbook.Worksheets(0).Cells("B1").Value = ra.profesores.Nombre & " " & ra.profesores.Apellidos
            If ra.idAula.HasValue Then
                workbook.Worksheets(0).Cells("B3").Value = ra.aulas.Identificador
            End If
            ' Hours and Minutes are each padded to two digits to form HH:mm, so 9 h 5 min becomes
            ' "09:05". Any days part of the TimeSpan is not shown.
            workbook.Worksheets(0).Cells("D2").Value = ra.HoraInicio.Value.Hours.ToString.PadLeft(2, "0") & ":" & ra.HoraInicio.Value.Minutes.ToString.PadLeft(2, "0")
            workbook.Worksheets(0).Cells("F2").Value = ra.HoraFin.Value.Hours.ToString.PadLeft(2, "0") & ":" & ra.HoraFin.Value.Minutes.ToString.PadLeft(2, "0")

            ' The book title is written only when a book is linked. Otherwise B4 keeps whatever
            ' the template holds.
            If ra.idLibro.HasValue Then
                workbook.Worksheets(0).Cells("B4").Value = ra.libros.Titulo.NothingAVacio
            End If

            workbook.Worksheets(0).Cells("B5").Value = ObtieneAsunto(ra)
            ' Rows 1 to 5 hold the header, so cont starts at 6. In the plain layout, the column
            ' header goes on row 7.
            Dim cont As Integer = 6
            If Not IncluirObjetivos Then
                cont += 1
                workbook.Worksheets(0).Cells("A" & cont.ToString).Value = "STUDENT ID"
                workbook.Worksheets(0).Cells("A" & cont.ToString).FillColor = Color.DarkGray
                workbook.Worksheets(0).Cells("B" & cont.ToString).Value = "STUDENT NAME"
                workbook.Worksheets(0).Cells("B" & cont.ToString).FillColor = Color.DarkGray
                workbook.Worksheets(0).Cells("C" & cont.ToString).Value = "PHOTO"
                workbook.Worksheets(0).Cells("C" & cont.ToString).FillColor = Color.DarkGray
                workbook.Worksheets(0).Cells("D" & cont.ToString).Value = "START"
                workbook.Worksheets(0).Cells("D" & cont.ToString).FillColor = Color.DarkGray
                workbook.Worksheets(0).Cells("E" & cont.ToString).Value = "END"
                workbook.Worksheets(0).Cells("E" & cont.ToString).FillColor = Color.DarkGray
                workbook.Worksheets(0).Cells("F" & cont.ToString).Value = "ABSENCE"
                workbook.Worksheets(0).Cells("F" & cont.ToString).FillColor = Color.DarkGray
            End If

            ' Skips a student if the enrolment in this class or the student record has a
            ' FechaBaja. ToList takes a snapshot before the rows are written.
            For Each ar In ra.alumnosrefuerzos.Where(Function(x) Not x.FechaBaja.HasValue AndAlso Not x.alumnos.FechaBaja.HasValue).ToList
                ' Nombre builds a multi-line text block for column B. The class level, age, school
                ' course and current class lines are added only when that data is present.
                Dim Nombre As String = ar.alumnos.Nombre & " " & ar.alumnos.Apellidos
                If ar.clases IsNot Nothing AndAlso ar.clases.idNivelTrinity.HasValue Then
                    Nombre &= vbNewLine & " Trinity: " & ar.clases.nivelestrinity.Descripcion
                End If
                Nombre &= vbNewLine & "Age: " & ar.alumnos.Edad.ToString



                If Not ar.alumnos.CursoActual.NothingAVacio = "" Then
                    Nombre &= vbNewLine & "School Class: " & ar.alumnos.CursoActual
                End If
                If ar.alumnos.ClaseActual IsNot Nothing Then
                    Nombre &= vbNewLine & "Class schedule: " & ar.alumnos.ClaseActual.DescripcionHorariaCortaIngles
                    Nombre &= vbNewLine & "Teacher: " & ar.alumnos.ClaseActual.Profesor
                End If

                ' The Rows indexer starts at zero, so Rows(cont) is sheet row cont+1. That is the
                ' row this student's main line is about to use. For example, in the plain layout
                ' cont is 7, row 8 is set to 90 points high, and then cont becomes 8.
                workbook.Worksheets(0).Rows(cont).Height = 90
                cont += 1

                ' Objectives layout: row cont gets the student details, row cont+1 gets the
                ' objectives header, and each objective takes one row after that.
                If IncluirObjetivos Then
                    workbook.Worksheets(0).Cells("A" & cont.ToString).Value = "STUDENT: (ID: " & ar.alumnos.idAlumno & ")"
                    workbook.Worksheets(0).Cells("A" & cont.ToString).FillColor = Color.SkyBlue
                    workbook.Worksheets(0).Cells("B" & cont.ToString).Value = Nombre
                    workbook.Worksheets(0).Cells("B" & cont.ToString).FillColor = Color.SkyBlue

                    Dim c7 As Spreadsheet.Cell = workbook.Worksheets(0).Cells("C" & cont.ToString)

                    Dim cx As Double
                    Dim cy As Double
                    Dim r As Spreadsheet.CellRange = Nothing
                    ' GetCellDimension fills cx, cy and the range r for the photo cell in column
                    ' C. The same r is used as the target for the picture.
                    Informes.GetCellDimension(c7, cx, cy, r)

                    Dim rect As New Shapes.Rectangle
                    ' Multiplying by 4/3 turns points into 96-DPI pixels. The bitmap below uses
                    ' three times that size at 288 DPI, so a 60 pt width becomes 80 px and then a
                    ' 240-pixel bitmap.
                    rect.Width = cx * 4 / 3
                    rect.Height = cy * 4 / 3
                    rect.Fill = Windows.Media.Brushes.Red
                    Dim bmp As New Windows.Media.Imaging.RenderTargetBitmap(Convert.ToInt32(cx * 4 / 3) * 3, Convert.ToInt32(cy * 4 / 3) * 3, 96 * 3, 96 * 3, Windows.Media.PixelFormats.Pbgra32)
                    rect.Arrange(New Rect(New System.Windows.Point(0, 0), New System.Windows.Point(cx * 4 / 3, cy * 4 / 3)))
                    bmp.Render(rect)
                    ' Reads the photo only when both the file record and its bytes are present.
                    If ar.alumnos.ficheros IsNot Nothing AndAlso ar.alumnos.ficheros.Fichero IsNot Nothing Then
                    Dim ms2 As New MemoryStream(ar.alumnos.ficheros.Fichero)
                    Dim teacherImageSource = Spreadsheet.SpreadsheetImageSource.FromStream(ms2)
                    ms2.Position = 0
                    Dim col As Spreadsheet.Worksheet = workbook.Worksheets(0)
                    ' The photo is fitted to the range r returned by GetCellDimension for column
                    ' C. Students without a stored photo file get no picture.
                    Dim img As Spreadsheet.Picture = col.Pictures.AddPicture(teacherImageSource, r, True)
                    End If

                    workbook.Worksheets(0).Cells("D" & cont.ToString).Value = "START:"
                    workbook.Worksheets(0).Cells("D" & cont.ToString).FillColor = Color.SkyBlue
                    ' Start and end times appear only when they are set. The label cells and fill
                    ' colours are written either way.
                    If ar.HoraInicio.HasValue Then
                        workbook.Worksheets(0).Cells("E" & cont.ToString).Value = ar.HoraInicio.Value.Hours.ToString.PadLeft(2, "0") & ":" & ar.HoraInicio.Value.Minutes.ToString.PadLeft(2, "0")
                    End If
                    workbook.Worksheets(0).Cells("E" & cont.ToString).FillColor = Color.SkyBlue
                    workbook.Worksheets(0).Cells("F" & cont.ToString).Value = "END:"
                    workbook.Worksheets(0).Cells("F" & cont.ToString).FillColor = Color.SkyBlue
                    If ar.HoraFin.HasValue Then
                        workbook.Worksheets(0).Cells("G" & cont.ToString).Value = ar.HoraFin.Value.Hours.ToString.PadLeft(2, "0") & ":" & ar.HoraFin.Value.Minutes.ToString.PadLeft(2, "0")
                    End If
                    workbook.Worksheets(0).Cells("G" & cont.ToString).FillColor = Color.SkyBlue
                    cont += 1
                    workbook.Worksheets(0).Cells("A" & cont.ToString).Value = "OBJETIVE ID"
                    workbook.Worksheets(0).Cells("A" & cont.ToString).FillColor = Color.Silver
                    ' The book year appears only when the student's class has a textbook.
                    ' Otherwise the header says UNKNOWN.
                    If ar.clases IsNot Nothing AndAlso ar.clases.idLibroTexto.HasValue Then
                        workbook.Worksheets(0).Cells("B" & cont.ToString).Value = "OBJETIVES  (BOOK: " & ar.clases.LibroTextoAño & ")"
                    Else
                        workbook.Worksheets(0).Cells("B" & cont.ToString).Value = "OBJETIVES  (BOOK: UNKNOWN)"
                    End If

                    workbook.Worksheets(0).Cells("B" & cont.ToString).FillColor = Color.Silver
                    workbook.Worksheets(0).Cells("D" & cont.ToString).Value = "SCORE"
                    workbook.Worksheets(0).Cells("D" & cont.ToString).FillColor = Color.Silver
                    workbook.Worksheets(0).Cells("F" & cont.ToString).Value = "ABSENCE:"
                    workbook.Worksheets(0).Cells("F" & cont.ToString).FillColor = Color.Silver

                    ' In this layout absence is always written, as YES or NO, in column G of the
                    ' objectives header row.
                    If ar.HaFaltado Then
                        workbook.Worksheets(0).Cells("G" & cont.ToString).Value = "YES"
                    Else
                        workbook.Worksheets(0).Cells("G" & cont.ToString).Value = "NO"
                    End If

                    ' Each objective moves cont down one row. A student with no objectives leaves
                    ' cont on the header row, and the next student's block starts right below it.
                    For Each a3 In ar.objetivosporalumnoclaserefuerzo
                        cont += 1
                        workbook.Worksheets(0).Cells("A" & cont.ToString).Value = a3.idObjetivoPorAlumnoClaseRefuerzo.ToString
                        workbook.Worksheets(0).Cells("B" & cont.ToString).Value = a3.Descripcion
                        If a3.idNota.HasValue Then
                            ' The score text comes from the linked enumeraciones entry only when
                            ' idNota is set. The cell is still coloured and unlocked, so it can be
                            ' filled in by hand.
                            workbook.Worksheets(0).Cells("D" & cont.ToString).Value = a3.enumeraciones.Descripcion
                        End If
                        workbook.Worksheets(0).Cells("D" & cont.ToString).FillColor = Color.DarkSalmon
                        ' Unlocking the score cell keeps it editable if the sheet is protected,
                        ' while the other cells keep the template's lock setting.
                        workbook.Worksheets(0).Cells("D" & cont.ToString).Protection.Locked = False
                    Next

                Else
                    ' Plain layout: everything about a student goes on the single row cont, under
                    ' the header written before the loop.
                    workbook.Worksheets(0).Cells("A" & cont.ToString).Value = ar.alumnos.idAlumno
                    workbook.Worksheets(0).Cells("A" & cont.ToString).FillColor = Color.SkyBlue
                    ' The text format "@" makes the student ID display as text rather than as a
                    ' number.
                    workbook.Worksheets(0).Cells("A" & cont.ToString).NumberFormat = "@"

                    workbook.Worksheets(0).Cells("B" & cont.ToString).Value = Nombre
                    workbook.Worksheets(0).Cells("B" & cont.ToString).FillColor = Color.SkyBlue

                    Dim c7 As Spreadsheet.Cell = workbook.Worksheets(0).Cells("C" & cont.ToString)
                    Dim cx As Double
                    Dim cy As Double
                    Dim r As Spreadsheet.CellRange = Nothing
                    Informes.GetCellDimension(c7, cx, cy, r)

                    Dim rect As New Shapes.Rectangle
                    rect.Width = cx * 4 / 3
                    rect.Height = cy * 4 / 3
                    rect.Fill = Windows.Media.Brushes.Red
                    Dim bmp As New Windows.Media.Imaging.RenderTargetBitmap(Convert.ToInt32(cx * 4 / 3) * 3, Convert.ToInt32(cy * 4 / 3) * 3, 96 * 3, 96 * 3, Windows.Media.PixelFormats.Pbgra32)
                    rect.Arrange(New Rect(New System.Windows.Point(0, 0), New System.Windows.Point(cx * 4 / 3, cy * 4 / 3)))
                    bmp.Render(rect)
                    If ar.alumnos.ficheros IsNot Nothing AndAlso ar.alumnos.ficheros.Fichero IsNot Nothing Then
                    Dim ms2 As New MemoryStream(ar.alumnos.ficheros.Fichero)
                    Dim teacherImageSource = Spreadsheet.SpreadsheetImageSource.FromStream(ms2)
                    ms2.Position = 0
                    Dim col As Spreadsheet.Worksheet = workbook.Worksheets(0)
                    Dim img As Spreadsheet.Picture = col.Pictures.AddPicture(teacherImageSource, r, True)
                    End If

                    If ar.HoraInicio.HasValue Then
                        workbook.Worksheets(0).Cells("D" & cont.ToString).Value = ar.HoraInicio.Value.Hours.ToString.PadLeft(2, "0") & ":" & ar.HoraInicio.Value.Minutes.ToString.PadLeft(2, "0")
                    End If
                    workbook.Worksheets(0).Cells("D" & cont.ToString).FillColor = Color.SkyBlue
                    If ar.HoraFin.HasValue Then
                        workbook.Worksheets(0).Cells("E" & cont.ToString).Value = ar.HoraFin.Value.Hours.ToString.PadLeft(2, "0") & ":" & ar.HoraFin.Value.Minutes.ToString.PadLeft(2, "0")
                    End If
                    workbook.Worksheets(0).Cells("E" & cont.ToString).FillColor = Color.SkyBlue
                    ' Only absences are marked here. A student who attended leaves column F empty
                    ' and uncoloured.
                    If ar.HaFaltado Then
                        workbook.Worksheets(0).Cells("F" & cont.ToString).Value = "YES"
                        workbook.Worksheets(0).Cells("F" & cont.ToString).FillColor = Color.SkyBlue
                    End If
                End If


            Next


            ' Saves in the Xls format whatever the extension of Fichero, even though the template
            ' was loaded as Xlsx.
            workbook.SaveDocument(Fichero, Spreadsheet.DocumentFormat.Xls)

        Catch ex As Exception
            ' Wraps any failure in a plain Exception with the same message and keeps the original
            ' as InnerException. Callers therefore catch the general type and can still inspect
            ' the cause.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


#End Region
End Class
