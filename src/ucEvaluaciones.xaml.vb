' Lists grade evaluations in a grid for a tsWPF.ApLineas host and lets the user open related
' records, import grades from Excel workbooks, email grade reports as PDFs and print templates.
' The host passes itself in through EstableceApLin and gets a context from ObtieneContexto, which
' stores it in bd. EstableceDataContext then queries evaluations with bd and fills the grid, the
' template combo and the action combo. The host events Enlazar, EjecutarAccion and
' ImprimirPlantilla send clicks to detail controls, the import, the mailing and printing. The last
' two collect grades through ObtieneDataSource, so ObtieneContexto must run before any of these.
Imports System.Data.Entity
Imports System.Windows
Imports tsWPF
Imports Microsoft.Win32

''' <summary>
''' Implements IApLineas so the host can ask for the title, base table, index field, grid and
''' permissions, and can drive the data loading and the creation of new records.
''' </summary>
Public Class ucEvaluaciones
    Implements tsWPF.IApLineas
    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses for Enlazar, EjecutarAccion and
    ''' ImprimirPlantilla attach when EstableceApLin assigns the host. Assigning another host moves
    ''' them to that instance.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Context created in ObtieneContexto and shared by the listing, the permissions, the template
    ''' lookups and the emailing. The Excel import uses its own context instead.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Evaluaciones"
        End Get
    End Property

    ''' <summary>
    ''' Opens the detail control for the entity behind the clicked cell, chosen by the column's
    ''' FieldName. For example, a click in the "profesor" column opens ucProfesor with the id of the
    ''' teacher of the evaluation's class. Columns that match no case do nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The clicked row is used.
        Dim evaluacion As bdGarlaVan.evaluaciones = CType(Celda.RowData.Row, bdGarlaVan.evaluaciones)
        Dim id As Integer
        ' Lowercasing makes the match case-insensitive, so a FieldName of "Clases.Descripcion"
        ' still reaches the first case.
        Select Case Celda.Column.FieldName.ToLower
            Case "clases.descripcion"
                id = evaluacion.idClase.Value
                ' Every branch passes the same host data (dcfg, dcn, dsc, OtrosParametros) and the
                ' grupodoc of the containing dxwInicio window. Only the control and the id change.
                AbrirUcCL(New ucClase, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            ' Both the evaluation type description column and the id column open the evaluation
            ' itself.
            Case "enumeraciones.descripcion", "idevaluacion"
                id = evaluacion.idEvaluacion
                AbrirUcCL(New ucEvaluacion, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "profesor"
                id = evaluacion.clases.idProfesor.Value
                AbrirUcCL(New ucProfesor, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
            Case "clases.enumeraciones1.descripcion"
                id = evaluacion.clases.idCurso.Value
                AbrirUcCL(New ucCurso, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, id, True)
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the evaluation list. A course counts as current when FechaInicio &lt;= ahora &lt;=
    ''' FechaFin, with ahora taken from AhoraMysql(bd). Results are always ordered with the newest
    ''' Fecha first.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            Dim ahora = AhoraMysql(bd)

            Dim lClases As List(Of bdGarlaVan.evaluaciones)
            ' SIN_FILTRO shows every evaluation. FILTRAR_POR_SUS_CLASES keeps classes taught by
            ' idProfesor. Any other mode also adds classes whose centre is in idCentros. When
            ' cbIncluirTodas is checked, the current-course date condition is dropped in each
            ' mode.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
                        ' The identity Select just turns the whole table into a query so it can be
                        ' ordered.
                        lClases = bd.evaluaciones.Select(Function(e) e).OrderByDescending(Function(e) e.Fecha).ToList
                    Else
                        ' Example: a course running from the first to the last day of a term shows
                        ' its evaluations while ahora falls inside that range. Once FechaFin has
                        ' passed, it disappears unless the checkbox is checked.
                        lClases = bd.evaluaciones.Where(Function(e) e.clases.cursos.FechaInicio <= ahora And e.clases.cursos.FechaFin >= ahora).OrderByDescending(Function(e) e.Fecha).ToList
                    End If
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
                        lClases = bd.evaluaciones.Where(Function(e) e.clases.idProfesor = idProfesor).OrderByDescending(Function(e) e.Fecha).ToList
                    Else
                        lClases = bd.evaluaciones.Where(Function(e) e.clases.idProfesor = idProfesor And e.clases.cursos.FechaInicio <= ahora And e.clases.cursos.FechaFin >= ahora).OrderByDescending(Function(e) e.Fecha).ToList
                    End If
                Case Else
                    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
                        ' The Or lets teachers see their own classes even when the class belongs
                        ' to a centre outside idCentros.
                        lClases = bd.evaluaciones.Where(Function(e) idCentros.Contains(e.clases.idCentroAcademico) Or e.clases.idProfesor = idProfesor).OrderByDescending(Function(e) e.Fecha).ToList
                    Else
                        ' The parentheses are needed because And binds tighter than Or in VB.
                        ' Without them, the date condition would only restrict the teacher branch
                        ' and every evaluation from the listed centres would appear.
                        lClases = bd.evaluaciones.Where(Function(e) (idCentros.Contains(e.clases.idCentroAcademico) Or e.clases.idProfesor = idProfesor) And e.clases.cursos.FechaInicio <= ahora And e.clases.cursos.FechaFin >= ahora).OrderByDescending(Function(e) e.Fecha).ToList
                    End If
            End Select
            ' DataContext es el DataContext de LayoutGroup y éste se utiliza como origen de datos en los distintos Binding de los componentes del formulario
            DataContext = lClases

            ' gc es el nombre dado en el xaml al GridControl
            ' Estableciendo ItemSource se hace que ya no dependa del DataContext del LayoutGroup. Y se puede hacer un origne diferente para gc y el formulario
            gc.ItemsSource = lClases

            ' Loads the templates of the two groups that ApLineas_ImprimirPlantilla knows how to
            ' print. The first one is preselected. When there are none, the current selection is
            ' left as it is.
            Dim lPlant = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-CALIFICACIONES", "GRUPLA.CALIFICACIONES"}, True)
            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = lPlant
            If lPlant.Count > 0 Then
                ApLineas.ContenedorL.bePlantilla.EditValue = lPlant.First.idPlantilla
            End If

            ' These ids must match the Case 1 and Case 2 branches of ApLineas_EjecutarAccion.
            ' Action 1 is preselected.
            Dim lAcciones = New List(Of Accion)
            lAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR EVALUACIONES DESDE FICHEROS EXCEL"})
            lAcciones.Add(New Accion With {.idAccion = 2, .Descripcion = "ENVIAR EVALUACIONES A ALUMNOS POR EMAIL"})
            ApLineas.ContenedorL.cbAcciones.ItemsSource = lAcciones
            ApLineas.ContenedorL.beAcciones.EditValue = lAcciones.First.idAccion
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Table name reported to the host for this list.
    ''' </summary>
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "evaluaciones"
        End Get
    End Property

    ''' <summary>
    ''' Opens an empty ucEvaluacion by passing Nothing where the Enlazar branches pass an id.
    ''' </summary>
    Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        AbrirUcCL(New ucEvaluacion, CType(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    ''' <summary>
    ''' Hands the grid to the host.
    ''' </summary>
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    ''' <summary>
    ''' Assigning the WithEvents field is what connects this control's event handlers to the host.
    ''' </summary>
    Public Sub EstableceApLin(ApLin As ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub


    ''' <summary>
    ''' Creates a context on the first database of the connection and keeps it in bd. Each call
    ''' replaces bd, so later queries and saves go through the newest context.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Reads the permissions stored under "AP.EVALUACIONES" for the session user. Both bd and
    ''' ApLineas must already be set.
    ''' </summary>
    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", ApLineas.dsc.idUsuario)
    End Function

    Private Sub gc_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Key field used by the host. It is the same idEvaluacion that ObtieneDataSource looks up in
    ''' ElementosSeleccionados.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idEvaluacion"
    End Function

    ''' <summary>
    ''' Reruns the query when the checkbox changes. Because the property is passed ByRef, VB copies
    ''' the new list back into this control's DataContext after the call.
    ''' </summary>
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    ''' <summary>
    ''' Runs the action chosen in the host's action combo, using the ids registered in
    ''' EstableceDataContext.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    ' Action 1 imports one or more workbooks. Each file is saved with its own
                    ' SaveChanges, so an error in one file does not undo the files already
                    ' imported.
                    Dim choose = New OpenFileDialog()
                    choose.Filter = "Calificaciones en excel |*.xlsx;*.xls"
                    choose.Multiselect = True
                    If choose.ShowDialog() = True Then
                        Try
                            Dim bdTemp As bdGarlaVan.calnoriaEntities
                            Try
                                DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                                ' A separate context keeps the pending inserts and deletes of the
                                ' import apart from bd.
                                bdTemp = bdGarlaVan.Utilidades.NuevaConexion(ApLineas.dcn.BasesDatos(0), False, False)
                                Dim sAdvertencias As String = ""
                                For Each fichero In choose.FileNames
                                    Try
                                        Dim idClaseFichero, nEvaluacion, idTipoEvaluacion As Integer
                                        ' The splash may have been closed by the overwrite prompt
                                        ' or by the error handler of the previous file, so it is
                                        ' reopened for each file.
                                        If Not DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                            DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                                        End If

                                        DevExpress.Xpf.Core.DXSplashScreen.SetState("Leyendo fichero de calificaciones " & fichero)

                                        ' Expected layout: the class id in H1, the evaluation
                                        ' number in D4, and student rows from row 8 with the
                                        ' alumnoclase id in column A.
                                        Dim oWorkbook = New DevExpress.Spreadsheet.Workbook()
                                        If fichero.ToLower.EndsWith(".xlsx") Then
                                            oWorkbook.LoadDocument(fichero, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                                        Else
                                            oWorkbook.LoadDocument(fichero, DevExpress.Spreadsheet.DocumentFormat.Xls)
                                        End If


                                        ' Cell text is converted implicitly to Integer.
                                        ' Non-numeric text throws, and the file is reported
                                        ' through the per-file handler.
                                        idClaseFichero = oWorkbook.Worksheets(0).Cells("H1").Value.ToString
                                        Dim clase = bdTemp.clases.First(Function(x) x.idClase = idClaseFichero)
                                        nEvaluacion = oWorkbook.Worksheets(0).Cells("D4").Value.ToString
                                        ' The evaluation type is the enumeration of group
                                        ' "EVALUACIONES" whose ValorNumerico1 equals D4. For
                                        ' example, D4 = 2 selects the type with ValorNumerico1 2.
                                        idTipoEvaluacion = bdTemp.enumeraciones.First(Function(x) x.gruposenumeraciones.Grupo = "EVALUACIONES" And x.ValorNumerico1 = nEvaluacion).idEnumeracion
                                        ' The import goes ahead only while this flag stays True.
                                        ' It turns False only when the user declines to overwrite.
                                        Dim bExistia = True
                                        ' An existing evaluation is identified by the pair of
                                        ' class and type.
                                        If bdTemp.evaluaciones.Any(Function(x) x.idClase = idClaseFichero And x.idTipo = idTipoEvaluacion) Then
                                            ' The splash is closed before asking. The check at the
                                            ' top of the loop shows it again for the next file.
                                            DevExpress.Xpf.Core.DXSplashScreen.Close()
                                            If DevExpress.Xpf.Core.DXMessageBox.Show("Ya existe una evaluación almacenada según los datos del fichero " & fichero & ". ¿Desea sobreescribir dicha evaluación", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                                                ' The existing evaluation is marked for deletion and
                                                ' is saved by the same SaveChanges that stores the
                                                ' new evaluation.
                                                bdTemp.DeleteObject(bdTemp.evaluaciones.First(Function(x) x.idClase = idClaseFichero And x.idTipo = idTipoEvaluacion))
                                            Else
                                                ' Declining skips this file entirely, and nothing is
                                                ' saved for it.
                                                bExistia = False
                                            End If
                                        End If
                                        If bExistia Then
                                            ' The teacher is copied from the class, and the date
                                            ' is the import time.
                                            Dim evaluacion = New bdGarlaVan.evaluaciones
                                            bdTemp.evaluaciones.AddObject(evaluacion)
                                            With evaluacion
                                                .idClase = idClaseFichero
                                                .idTipo = idTipoEvaluacion
                                                .Fecha = Now
                                                .idProfesor = clase.idProfesor
                                            End With

                                            ' The loop starts at row 8 and stops at the first row
                                            ' whose column A is empty.
                                            Dim r As Integer = 8
                                            Do While oWorkbook.Worksheets(0).Cells("A" & r.ToString).Value.ToString <> ""
                                                Dim idAlumnoClase As Integer = oWorkbook.Worksheets(0).Cells("A" & r.ToString).Value.ToString
                                                Dim calificacion = New bdGarlaVan.calificaciones
                                                calificacion.idAlumnosClases = idAlumnoClase
                                                calificacion.Fecha = Now

                                                ' Grades are stored in upper case. The columns after
                                                ' E depend on the class's TipoNota. Any other
                                                ' TipoNota stores only speaking and listening.
                                                calificacion.NotaSpeaking = oWorkbook.Worksheets(0).Cells("D" & r.ToString).Value.ToString.ToUpper
                                                calificacion.NotaListening = oWorkbook.Worksheets(0).Cells("E" & r.ToString).Value.ToString.ToUpper
                                                Select Case clase.TipoNota
                                                    ' ABC and ABCDE read Reading, Writing, Grammar and
                                                    ' Attitude from F to I, and the remarks from J.
                                                    Case bdGarlaVan.Utilidades.TipoCalificacion.ABC, bdGarlaVan.Utilidades.TipoCalificacion.ABCDE
                                                        calificacion.NotaReading = oWorkbook.Worksheets(0).Cells("F" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.NotaWriting = oWorkbook.Worksheets(0).Cells("G" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.NotaGrammar = oWorkbook.Worksheets(0).Cells("H" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.NotaAttitude = oWorkbook.Worksheets(0).Cells("I" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.Observaciones = oWorkbook.Worksheets(0).Cells("J" & r.ToString).Value.ToString.Acortar(2048)

                                                        ' A row with any empty field is still saved. It only
                                                        ' adds the student's NombreCompleto to the warning
                                                        ' list shown after all files.
                                                        If calificacion.NotaSpeaking = "" Or calificacion.NotaListening = "" Or calificacion.NotaReading = "" Or calificacion.NotaWriting = "" Or calificacion.NotaGrammar = "" Or calificacion.NotaAttitude = "" Or calificacion.Observaciones = "" Then
                                                            Dim alumnoclase = bdTemp.alumnosclases.First(Function(x) x.idalumnoclase = calificacion.idAlumnosClases).alumnos
                                                            sAdvertencias &= alumnoclase.NombreCompleto & vbCrLf
                                                        End If
                                                    ' TEXTO has no Grammar column, so Attitude moves to
                                                    ' H and the remarks to I.
                                                    Case bdGarlaVan.Utilidades.TipoCalificacion.TEXTO
                                                        calificacion.NotaReading = oWorkbook.Worksheets(0).Cells("F" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.NotaWriting = oWorkbook.Worksheets(0).Cells("G" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.NotaAttitude = oWorkbook.Worksheets(0).Cells("H" & r.ToString).Value.ToString.ToUpper
                                                        calificacion.Observaciones = oWorkbook.Worksheets(0).Cells("I" & r.ToString).Value.ToString.Acortar(2048)
                                                        If calificacion.NotaSpeaking = "" Or calificacion.NotaListening = "" Or calificacion.NotaReading = "" Or calificacion.NotaWriting = "" Or calificacion.NotaAttitude = "" Or calificacion.Observaciones = "" Then
                                                            Dim alumnoclase = bdTemp.alumnosclases.First(Function(x) x.idalumnoclase = calificacion.idAlumnosClases).alumnos
                                                            sAdvertencias &= alumnoclase.NombreCompleto & vbCrLf
                                                        End If

                                                End Select

                                                ' Adding through the navigation collection makes
                                                ' SaveChanges insert the grade together with its
                                                ' evaluation.
                                                evaluacion.calificaciones.Add(calificacion)

                                                r += 1
                                            Loop
                                            ' One SaveChanges stores the deletion of the old
                                            ' evaluation, when there is one, and the new
                                            ' evaluation with its grades.
                                            bdTemp.SaveChanges()
                                        End If
                                    Catch ex As Exception
                                        If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                            DevExpress.Xpf.Core.DXSplashScreen.Close()
                                        End If
                                        ' A fresh context drops the pending objects of the failed
                                        ' file, so they are not saved together with the next file.
                                        bdTemp = bdGarlaVan.Utilidades.NuevaConexion(ApLineas.dcn.BasesDatos(0), False, False)
                                        DevExpress.Xpf.Core.DXMessageBox.Show("Error en el fichero " & fichero & " " & ex.Message, "Error")
                                    End Try
                                Next
                                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                                End If
                                ' Incomplete rows are listed one student per line in a dialog
                                ' owned by this control's window.
                                If sAdvertencias <> "" Then
                                    sAdvertencias = "Los siguientes alumnos tienen calificaciones incompletas: " & vbCrLf & sAdvertencias
                                    Dim VentanaInformacion = New DevExpress.Xpf.Core.DXDialog("Información", DevExpress.Xpf.Core.DialogButtons.Ok, True)
                                    Dim tb As New DevExpress.Xpf.Editors.TextEdit
                                    tb.Text = sAdvertencias
                                    VentanaInformacion.Content = tb
                                    VentanaInformacion.Owner = System.Windows.Window.GetWindow(Me)
                                    VentanaInformacion.SizeToContent = SizeToContent.WidthAndHeight
                                    VentanaInformacion.WindowStartupLocation = WindowStartupLocation.CenterOwner
                                    VentanaInformacion.ShowDialog()
                                End If
                                ' Refreshes the host list so the imported evaluations appear.
                                ApLineas.RefrescaUC(False, True)
                            Catch ex As Exception
                                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                                End If
                                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK)
                            End Try
                        Finally
                            ' Always closes the splash, and ignores any error raised while closing
                            ' it.
                            Try
                                If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                                End If
                            Catch
                            End Try


                        End Try
                    End If
                ' Action 2 merges one PDF per grade and registers an email for each non-empty
                ' address of the student.
                Case 2
                    ' Generar PDF's con la evaluación 
                    bd.plantillas.MergeOption = Objects.MergeOption.OverwriteChanges
                    Dim pltE = bd.plantillas.First(Function(x) x.Codigo = "CALIF")
                    Dim pltER = bd.plantillas.First(Function(x) x.Codigo = "CALIFR")
                    Dim pltERCG = bd.plantillas.First(Function(x) x.Codigo = "CALIFRCG")
                    ' Uses the same selection rules as printing. An empty selection throws and is
                    ' reported by the outer handler.
                    Dim lCalificaciones = ObtieneDataSource()
                    Dim EmailSistema As bdGarlaVan.cuentascorreo = bd.cuentascorreo.First(Function(x) x.Codigo = "INFO")
                    For Each calificacion In lCalificaciones
                        ' Grades without remarks get no PDF and no email.
                        If (calificacion.Observaciones).NothingAVacio <> "" Then
                            ' The merge helper takes a list, so each grade is wrapped alone to get
                            ' a report for one student.
                            Dim lCal = New List(Of bdGarlaVan.calificaciones)
                            lCal.Add(calificacion)
                            Dim ficheroPlantilla As Byte()
                            ' The template is chosen by TipoNota: ABC uses CALIF, TEXTO uses
                            ' CALIFR and ABCDE uses CALIFRCG. Any other value throws and stops the
                            ' loop for the remaining grades.
                            Select Case CType(calificacion.alumnosclases.clases.TipoNota, bdGarlaVan.Utilidades.TipoCalificacion)
                                Case bdGarlaVan.Utilidades.TipoCalificacion.ABC
                                    ficheroPlantilla = pltE.ficheros.Fichero
                                Case bdGarlaVan.Utilidades.TipoCalificacion.TEXTO
                                    ficheroPlantilla = pltER.ficheros.Fichero
                                Case bdGarlaVan.Utilidades.TipoCalificacion.ABCDE
                                    ficheroPlantilla = pltERCG.ficheros.Fichero
                                Case Else
                                    Throw New Exception("Plantilla no soportada")
                            End Select
                            ' The same PDF bytes are attached for both addresses.
                            Dim bytesPDF As Byte() = GarlaVan.CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(ficheroPlantilla, GarlaVan.CombinacionCorrespondencia.Utilidades.ObtieneCCCalificaciones(lCal))

                            If (calificacion.alumnosclases.alumnos.email1).NothingAVacio <> "" Then
                                ' The subject and body use the lowercased evaluation type and the
                                ' student's name. The sender is the INFO account, and the record
                                ' is linked to the student and to the evaluation under
                                ' "EVALUACIONES".
                                GeneraRegistroCorreo(bd, "Academia Ejemplo.  " & calificacion.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & calificacion.alumnosclases.alumnos.NombreCompleto,
                                           "Academia Ejemplo tiene el gusto de adjuntarle el boletín de Notas correspondientes a la " & calificacion.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & calificacion.alumnosclases.alumnos.NombreCompleto & vbCrLf & vbCrLf & "Sin otro particular, aprovechamos la ocasión para saludarle atentamente" & vbCrLf & "Academia Ejemplo",
                                           EmailSistema, calificacion.alumnosclases.alumnos.email1, bytesPDF, "Notas.pdf", Nothing, calificacion.alumnosclases.alumnos, 0, "EVALUACIONES", calificacion.idEvaluacion)
                            End If

                            ' The second address gets its own record with the same content.
                            If (calificacion.alumnosclases.alumnos.email2).NothingAVacio <> "" Then
                                GeneraRegistroCorreo(bd, "Academia Ejemplo.  " & calificacion.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & calificacion.alumnosclases.alumnos.NombreCompleto,
                                           "Academia Ejemplo tiene el gusto de adjuntarle el boletín de Notas correspondientes a la " & calificacion.evaluaciones.enumeraciones.Descripcion.ToLower & " del alumno " & calificacion.alumnosclases.alumnos.NombreCompleto & vbCrLf & vbCrLf & "Sin otro particular, aprovechamos la ocasión para saludarle atentamente" & vbCrLf & "Academia Ejemplo",
                                           EmailSistema, calificacion.alumnosclases.alumnos.email2, bytesPDF, "Notas.pdf", Nothing, calificacion.alumnosclases.alumnos, 0, "EVALUACIONES", calificacion.idEvaluacion)
                            End If
                        End If
                    Next
            End Select

        Catch ex As Exception
            ' The error is passed to the host's handler and then shown to the user.
            ErrorNoControladoApL(ApLineas, ex)
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Prints the chosen template according to its group code, the same two codes loaded in
    ''' EstableceDataContext. "GRUPLA.AV-CALIFICACIONES" goes to Informes.ImprimeInforme and
    ''' "GRUPLA.CALIFICACIONES" goes to the mail-merge printer. Other codes print nothing.
    ''' </summary>
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        bd.plantillas.MergeOption = Objects.MergeOption.OverwriteChanges
        Dim plt = bd.plantillas.First(Function(x) x.idPlantilla = idPlantilla)
        Dim lCalificaciones As List(Of bdGarlaVan.calificaciones) = ObtieneDataSource()
        Select Case plt.enumeraciones.Codigo
            Case "GRUPLA.AV-CALIFICACIONES"
                Informes.ImprimeInforme(plt, lCalificaciones)
            Case "GRUPLA.CALIFICACIONES"
                GarlaVan.CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plt, GarlaVan.CombinacionCorrespondencia.Utilidades.ObtieneCCCalificaciones(lCalificaciones), False)
        End Select
    End Sub

    ''' <summary>
    ''' Collects the grades to print or send. With btSeleccionar checked, it takes the evaluations
    ''' marked in ElementosSeleccionados. Otherwise it takes the rows visible in the grid.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of bdGarlaVan.calificaciones)
        Dim lCalificaciones = New List(Of bdGarlaVan.calificaciones)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault Then
            ' Expects the grid's DataContext to hold the evaluation list. Any other value makes
            ' the cast fail.
            Dim lDataSource As List(Of bdGarlaVan.evaluaciones) = CType(gc.DataContext, List(Of bdGarlaVan.evaluaciones))
            Dim lFiltrada = lDataSource.Where(Function(e) ApLineas.ElementosSeleccionados.GetIsSelected(e.idEvaluacion))
            If lFiltrada.Count = 0 Then Throw New Exception("Marque primero las evaluaciones que quiere imprimir (Columna Seleccionar)")
            For Each evaluacion In lFiltrada
                ' Leaves out students whose class enrolment or registration has a FechaBaja.
                lCalificaciones.AddRange(evaluacion.calificaciones.Where(Function(x) Not x.alumnosclases.FechaBaja.HasValue And Not x.alumnosclases.matriculas.FechaBaja.HasValue))
            Next
        Else
            ' Walks the visible rows only. Rows inside collapsed groups are not visible and are
            ' skipped, and group rows carry no evaluation.
            For fila As Integer = 0 To gc.VisibleRowCount - 1
                Dim rowHandle As Integer = gc.GetRowHandleByVisibleIndex(fila)
                If Not gc.IsGroupRowHandle(rowHandle) Then
                    Dim evaluacion As bdGarlaVan.evaluaciones = CType(gc.GetRow(rowHandle), bdGarlaVan.evaluaciones)
                    ' In this mode grades of students who have left are included, unlike in the
                    ' selection mode.
                    lCalificaciones.AddRange(evaluacion.calificaciones)
                End If
            Next
            ' The check also fails when evaluations are visible but none of them has grades.
            If lCalificaciones.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If
        End If
        Return lCalificaciones
    End Function
End Class
