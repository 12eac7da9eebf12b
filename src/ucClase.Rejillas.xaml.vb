' Manages the grids of a class editor: it attaches files to programming and dossier rows and opens
' them, seeds dates in new teacher and programming rows, loads the student and Trinity call lists,
' validates template and leave-date cells, and prints templates by their enumerated code. The
' current class is the clases entity in apCL's DataContext, and the bd context is shared by all
' handlers. The field exp carries the selected dossier row between the attach and view handlers.
' After a save, teacher periods are reconciled and students are offered withdrawal from other
' classes of the same course.
Imports System.Windows
Imports System.Data.Objects
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports bdGarlaVan
Imports tsWPF

Partial Public Class ucClase
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "INICIO"
    ''' <summary>
    ''' Reads the chosen file whole into the current programacion row: bytes go to Fichero and the
    ''' bare file name to NombreFichero. Editing is then committed and the focused row refreshed so
    ''' the grid shows the new name. Any failure, including there being no current row, ends in the
    ''' error box.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim re As programacion = gcProgramacion.CurrentItem
            Dim openFileDialog1 As New Microsoft.Win32.OpenFileDialog()
            Dim ok As Nullable(Of Boolean) = openFileDialog1.ShowDialog()
            ' ShowDialog returns Nothing or False on cancel, and both skip the load.
            If ok = True Then
                Dim data() As Byte = System.IO.File.ReadAllBytes(openFileDialog1.FileName)
                re.NombreFichero = System.IO.Path.GetFileName(openFileDialog1.FileName)
                re.Fichero = data
                tvProgramacion.CommitEditing()
                gcProgramacion.RefreshRow(tvProgramacion.FocusedRowHandle)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try


    End Sub
    Private Sub Examinarexpediente(sender As Object, e As RoutedEventArgs) Handles btFicheroExpediente.DefaultButtonClick
        Try
            ' For the new-item row the object is taken by its special handle before committing.
            ' Otherwise the edit is committed first, and then the focused row is read.
            If gcExpediente.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                exp = gcExpediente.GetRow(DataControlBase.NewItemRowHandle)
                gcExpediente.View.CommitEditing(True, False)
            Else
                gcExpediente.View.CommitEditing(True, False)
                exp = gcExpediente.GetFocusedRow
            End If
            Dim openFileDialog1 As New Microsoft.Win32.OpenFileDialog()
            Dim ok As Nullable(Of Boolean)
            ' Without a resolved row no dialog is shown at all.
            If exp IsNot Nothing Then
                ok = openFileDialog1.ShowDialog()
                If ok = True Then
                    Dim data() As Byte = System.IO.File.ReadAllBytes(openFileDialog1.FileName)
                    exp.NombreFichero = System.IO.Path.GetFileName(openFileDialog1.FileName)
                    exp.Fichero = data
                    gcExpediente.View.CommitEditing()
                    gcExpediente.RefreshRow(gcExpediente.View.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
#End Region
#Region "Profesores"

    Private Sub tvProfesores_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvProfesores.InitNewRow
        ' The start date uses the local clock, unlike the programming grid, which takes its date
        ' from AhoraMysql(bd).
        gcProfesores.SetCellValue(e.RowHandle, "FechaInicio", Now)
    End Sub
#End Region
#Region "alumnosdeclase"

    Private Sub gcAlumnos_DespuesEliminar(gc As tsWPF.tsGridControl) Handles gcAlumnos.DespuesEliminar
        ' Totals are recomputed after a student row is removed, so they match the remaining rows.
        CalculaTotales()
    End Sub
#End Region
#Region "Programacion"

    Private Sub tvProgramacion_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvProgramacion.InitNewRow
        gcProgramacion.SetCellValue(e.RowHandle, "Fecha", AhoraMysql(bd))
    End Sub
    ''' <summary>
    ''' Hands the stored bytes and name of the current programming row to IniciaFichero; any
    ''' exception is shown as a message.
    ''' </summary>
    Private Sub VerDocumentoProgramacion(sender As Object, e As RoutedEventArgs)
        Try
            Dim re As programacion = gcProgramacion.CurrentItem
            IniciaFichero(re.Fichero, re.NombreFichero)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Private Sub VerDocumentoexpediente(sender As Object, e As RoutedEventArgs)
        Try
            If gcExpediente.View.FocusedRowHandle = DataControlBase.NewItemRowHandle Then
                exp = gcExpediente.GetRow(DataControlBase.NewItemRowHandle)
                gcExpediente.View.CommitEditing(True, False)
            Else
                gcExpediente.View.CommitEditing(True, False)
                exp = gcExpediente.GetFocusedRow
            End If
            ' The document opens only when the row has both a name and bytes; otherwise the click
            ' does nothing.
            If exp IsNot Nothing AndAlso exp.NombreFichero IsNot Nothing AndAlso exp.Fichero IsNot Nothing Then
                IniciaFichero(exp.Fichero, exp.NombreFichero)
            End If
            Return

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
#End Region
#Region "CONVOCATORIAS TRINITY"

    ''' <summary>
    ''' Lists the Trinity calls of the class's active students. It draws on every enrolment of those
    ''' students that has a Trinity call, not only the enrolments of this class, and sorts them by
    ''' student name and then by written exam date.
    ''' </summary>
    Public Sub ObtieneConvocatoriasTrinity(cl As clases)

        ' Distinct runs before SelectMany, so a student with several active rows in the class adds
        ' their enrolments only once.
        Dim ListConv = (From Alu In cl.alumnosclases
                        Where Alu.FechaBaja Is Nothing
                        Select Alu.alumnos).Distinct.ToList.SelectMany(Function(x) x.matriculas.Where(Function(y) y.idConvocatoriaTrinity IsNot Nothing)).OrderBy(Function(x) x.alumnos.NombreCompleto).ThenBy(Function(x) x.convocatoriastrinity.FechaExamenEscrito).ToList

        gcConvocatorias.ItemsSource = ListConv
    End Sub
#End Region
#Region "General"
    ''' <summary>
    ''' An unchecked or indeterminate box (Nothing) shows only rows without a leave date. The list
    ''' is kept in ListAlumnos as well as being bound to the grid.
    ''' </summary>
    Public Sub ObtieneAlumnos(cl As clases)
        If cbMostrarAlumnosBaja.IsChecked.GetValueOrDefault Then
            ListAlumnos = cl.alumnosclases.ToList
        Else
            ListAlumnos = cl.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue).ToList
        End If
        gcAlumnos.ItemsSource = ListAlumnos
    End Sub
    ''' <summary>
    ''' Only the chosen path is stored in the editor; the file itself is not read here.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim openFileDialog1 As New Microsoft.Win32.OpenFileDialog()
        openFileDialog1.CheckPathExists = True
        openFileDialog1.Filter = "Todos los archivos|*.*"
        Dim resultado As Nullable(Of Boolean) = openFileDialog1.ShowDialog()
        If resultado = True Then
            RutaDocumentoAdjunto.EditValue = openFileDialog1.FileName
        End If
    End Sub
    ''' <summary>
    ''' Asks only when the cell already had a template and the new value differs. Answering No marks
    ''' the value invalid, so the old template stays.
    ''' </summary>
    Private Sub gcPlantilla_Validate(sender As Object, e As DevExpress.Xpf.Grid.GridCellValidationEventArgs)
        If e.CellValue IsNot Nothing Then
            If e.Value <> e.CellValue Then
                If DXMessageBox.Show("Si cambia la plantilla se perderán los posibles cambios que haya realizado. ¿Desea realmente Cambiarla?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.No Then
                    e.IsValid = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks at the student's own leave date, not the class row's: clearing the date is refused
    ''' while the student is withdrawn, and Handled stops further handling of the event.
    ''' </summary>
    Private Sub FechaBaja_Validate(sender As Object, e As DevExpress.Xpf.Grid.GridCellValidationEventArgs)
        Dim alu As alumnos = CType(e.Row, alumnosclases).alumnos
        If alu.FechaBaja.HasValue Then
            If e.Value Is Nothing Then
                e.IsValid = False
                e.SetError("No se puede quitar la fecha de baja, si el alumno ya está dado de baja")
                DirectCast(e, RoutedEventArgs).Handled = True
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl




    End Sub
    ''' <summary>
    ''' OverwriteChanges makes the template query replace any cached copy with database values, and
    ''' First throws if the id does not exist. AV-CLASES prints a report for the current class
    ''' alone, CLASES and ALUMNOS print a mail merge of the class or of its active students, and any
    ''' other code prints nothing.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Dim consulta = bd.plantillas
        consulta.MergeOption = MergeOption.OverwriteChanges
        Dim p = consulta.Where(Function(x) x.idPlantilla = idPlantilla).First

        Select Case p.enumeraciones.Codigo
            Case "GRUPLA.AV-CLASES"
                Dim ListClases As New List(Of clases)
                Dim cl As clases = apCL.DataContext
                ListClases.Add(cl)
                Informes.ImprimeInforme(p, ListClases)
                Return
            Case "GRUPLA.CLASES" 'plantilla word
                Dim ListClases As New List(Of clases)
                Dim cl As clases = apCL.DataContext
                ListClases.Add(cl)
                Dim ListCCClases = CombinacionCorrespondencia.Utilidades.ObtieneCCClases(ListClases)
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, ListCCClases, False)
            Case "GRUPLA.ALUMNOS" 'plantilla word
                Dim cl As clases = apCL.DataContext
                Dim ListAlunnos = cl.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue).Select(Function(x) x.alumnos).ToList
                Dim ListCCAlumnos = CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(ListAlunnos)
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, ListCCAlumnos, False)
        End Select
    End Sub
#End Region

#Region "Aquí se Guarda los cambios"
    Private Sub apCL_DespuesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar

        Dim cl As clases = apCL.DataContext
        ' Teacher periods are reconciled only when this flag is set, and they are saved at once,
        ' before the student check below.
        If AgregarNuevoProfesorClase Then
            Dim fh = Comun.AhoraMysql(bd).Date
            ' Later of today and the course start (today for a class without course). Example:
            ' today 10 Sep and course start 1 Oct give 1 Oct; today 15 Oct gives 15 Oct.
            Dim FechaInicioCurso As Date = If(cl.cursos Is Nothing OrElse fh > cl.cursos.FechaInicio, fh, cl.cursos.FechaInicio)
            ' A class without teacher opens no period; taking the teacher away closes the open ones.
            If Not cl.profesoresclases.Any Then
                If cl.idProfesor.HasValue Then bd.profesoresclases.AddObject(New profesoresclases With {.idProfesor = cl.idProfesor, .idClase = cl.idClase, .FechaInicio = FechaInicioCurso})
            Else
                ' The course has not started yet, so no period has been taught: the first period
                ' only gets the new teacher (or goes, without teacher), with no closing or opening
                ' of periods.
                If FechaInicioCurso > fh Then

                    If cl.idProfesor.HasValue Then cl.profesoresclases.First.idProfesor = cl.idProfesor Else bd.profesoresclases.DeleteObject(cl.profesoresclases.First)
                Else
                    ' If a period already ends today, that period takes the new teacher, and
                    ' nothing is closed or opened.
                    If cl.idProfesor.HasValue AndAlso cl.profesoresclases.Any(Function(x) Nullable.Equals(x.FechaFin, fh)) Then
                        cl.profesoresclases.First(Function(x) Nullable.Equals(x.FechaFin, fh)).idProfesor = cl.idProfesor
                    Else
                        ' Example: teacher A open since 1 Sep and a change to B on 15 Oct closes
                        ' A's period at 15 Oct and opens B's from 15 Oct.
                        For Each pro In cl.profesoresclases.Where(Function(x) Not x.FechaFin.HasValue)
                            pro.FechaFin = fh
                        Next
                        If cl.idProfesor.HasValue Then bd.profesoresclases.AddObject(New profesoresclases With {.idProfesor = cl.idProfesor, .idClase = cl.idClase, .FechaInicio = fh})
                    End If

                End If
            End If
            bd.SaveChanges()
        End If
        ' For each active student who is not a reinforcement, finds their other active,
        ' non-reinforcement rows in classes of the same course. Each match is confirmed
        ' separately, and a Yes sets today's local date as the leave date and saves at once.
        For Each ac In cl.alumnosclases.Where(Function(x) Not x.FechaBaja.HasValue And Not x.ComoRefuerzo).ToList
            Dim ma = bd.alumnosclases.Where(Function(x) x.idAlumno = ac.idAlumno And x.FechaBaja.HasValue = False And x.idClase <> cl.idClase And x.matriculas.idCurso = cl.idCurso And x.ComoRefuerzo = False).ToList
            For Each acl As alumnosclases In ma
                If DXMessageBox.Show("El Alumno " & acl.alumnos.NombreCompleto & " está dado de alta en la clase " & acl.clases.DescripcionDetallada & ". ¿Desea darlo de baja en esa clase?", "Atencion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    acl.FechaBaja = Now.Date
                    bd.SaveChanges()
                End If
            Next
        Next
    End Sub

#End Region

End Class
