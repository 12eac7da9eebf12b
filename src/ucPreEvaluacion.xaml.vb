' Edits a pre-evaluation: a header naming a class and an evaluation type, with a count of tests
' for each of six skills, and a grid holding one score row per active student of that class. The
' host `ApCabLin` drives the control through the `IApCabLin` members and raises the events handled
' here: it gets the data context from `ObtieneContexto` first, then the record from
' `ObtieneDataContext`, then fires validation, save and action events. Choosing a class rebuilds
' the score rows from the class's active enrolments. Changing a test count or a score recomputes
' each student's total and percentage. Rows can carry one attached file, and the grid can be
' exported to an Excel file.
Imports bdGarlaVan
Imports System.Data.Objects.SqlClient
Imports System.Data.SqlClient
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones
Imports tsWPF

Public Class ucPreEvaluacion
    Implements IApCabLin

    ''' <summary>
    ''' Entity context created in `ObtieneContexto`; every query, deletion and `Comun` call in this
    ''' control goes through it, so `ObtieneContexto` must run before any other member.
    ''' </summary>
    Dim bd As calnoriaEntities
    ''' <summary>
    ''' Host set by `EstableceApCabLin`; declared `WithEvents` so the `Handles apCL.*` methods
    ''' receive its events, and its `DataContext` is the `preevaluaciones` being edited.
    ''' </summary>
    Dim WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Score row most recently targeted by `VerDocumento`, `Examinar` or `CancelarDocumento`; each
    ''' of them reassigns it from the grid before use.
    ''' </summary>
    Dim doc As precalificaciones

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Preevaluación"
        End Get
    End Property

    ''' <summary>
    ''' Name of the key column the host uses to identify a record; `ObtieneDataContext` receives its
    ''' value.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idPreEvaluacion"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "preevaluaciones"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a new context on the first database of the connection data and keeps it in `bd`
        ' for the lifetime of the control.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions for this screen are read under the "AP.EVALUACIONES" key for the logged-in
        ' user.
        Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim ev As bdGarlaVan.preevaluaciones = apCL.DataContext
        ' Tab caption is the class description followed by the short date; `Fecha.Value` requires
        ' the date to be set, which `EstadoCambiado` does for new records.
        Return ev.clases.Descripcion & " " & ev.Fecha.Value.ToShortDateString
    End Function

    ''' <summary>
    ''' Blocks saving when another pre-evaluation already has the same class and type. While adding,
    ''' any existing row with that pair conflicts. While modifying, the record's own id is excluded
    ''' so it does not match itself.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim pe As preevaluaciones = apCL.DataContext
        Dim listaPE As IQueryable(Of preevaluaciones)
        If (apCL.Estado = tsWPF.EstadosCablin.Añadiendo) Then
            listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                        Where ev.idClase = pe.idClase And ev.idTipo = pe.idTipo)
        Else
            listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                        Where ev.idClase = pe.idClase And ev.idTipo = pe.idTipo And ev.idPreEvaluacion <> pe.idPreEvaluacion)
        End If
        ' On a duplicate, sets `Cancelar` so the host aborts the save, and registers a critical
        ' error under the fixed key "almacenar-idtipo".
        If (listaPE.Count > 0) Then
            Dim errValidacion As New ErrorValidacion("almacenar-idtipo", sender, "Ya existe esa preevaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
            Cancelar = True
            apCL.ErroresValidacion.AgregaError(errValidacion, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Once loaded, hides the messages tab and the e-mail tab when the user lacks the "Otros"
    ''' permission for "ENVIOS.MENSAJES" or "ENVIOS.CORREOS" respectively.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        Dim permisos As tsWPF.Permisos
        permisos = Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario)
        If (Not permisos.Otros) Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        permisos = Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario)
        If (Not permisos.Otros) Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs the actions listed in `EstableceOrigenDatosAuxiliares`. Action 1 exports the grid with
    ''' the score cells blanked; action 2 exports it as shown.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
        Select Case idAccion
            Case 1, 2
                Dim dlgGuardar As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog
                ' Default file name is teacher name, surname, class description and type
                ' description, separated by spaces.
                dlgGuardar.FileName = clase.profesores.Nombre & " " & clase.profesores.Apellidos & " " & clase.clases.Descripcion & " " & clase.enumeraciones.Descripcion
                dlgGuardar.DefaultExt = "xlsx"
                dlgGuardar.FileName &= ".xlsx"
                dlgGuardar.AddExtension = True
                If (dlgGuardar.ShowDialog()) Then
                    Dim ms As New System.IO.MemoryStream
                    ' The grid view is first written to an in-memory XLSX; both actions start from
                    ' these bytes.
                    tvCalificaciones.ExportToXlsx(ms)
                    Dim b() As Byte = ms.ToArray()
                    If (idAccion = 1) Then
                        Dim libro As New DevExpress.Spreadsheet.Workbook
                        libro.LoadDocument(b, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                        ' Row 1 of the export is the header, so the data occupies rows 2 to
                        ' count+1; with 25 score rows the loop clears B2:K26, leaving column A
                        ' intact.
                        Dim totalfilas As Integer = clase.precalificaciones.Count + 1
                        For i As Integer = 2 To totalfilas
                            libro.Worksheets(0).Cells("B" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("C" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("D" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("E" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("F" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("G" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("H" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("I" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("J" & i.ToString.Trim).Value = ""
                            libro.Worksheets(0).Cells("K" & i.ToString.Trim).Value = ""
                        Next
                        ' The blanked workbook is saved back to XLSX bytes and written over the
                        ' chosen path.
                        Dim dataout() As Byte = libro.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xlsx)
                        System.IO.File.WriteAllBytes(dlgGuardar.FileName, dataout)
                    Else
                        System.IO.File.WriteAllBytes(dlgGuardar.FileName, ms.ToArray)
                    End If
                    ' Opens the saved file with the application the shell associates with it.
                    System.Diagnostics.Process.Start(dlgGuardar.FileName)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clicking the student name opens that student's record in a new tab. It uses the clicked
    ''' row and requires the host window to be a dxwInicio.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        ' Field names are compared in lower case, so only the student-name column triggers the
        ' link.
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnosclases.alumnos.nombrecompletomayusculas"
                Dim calificacion As bdGarlaVan.precalificaciones = Celda.RowData.Row
                Dim idAlumno As Integer = calificacion.alumnosclases.idAlumno
                Dim ca As New ucAlumno
                Dim vwP As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(ca, vwP.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idAlumno, True)
        End Select
    End Sub

    ''' <summary>
    ''' Fills defaults when a new record starts and stamps missing dates when editing begins.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.EstadosCablin.Añadiendo
                Dim pe As preevaluaciones = apCL.DataContext
                ' New records take the current time from `Comun.AhoraMysql` and 10 tests per
                ' skill; 60 is 6 × 10, the same sum `CalculaTotales` would produce.
                pe.Fecha = Comun.AhoraMysql(bd)
                pe.NumeroPruebasListening = 10
                pe.NumeroPruebasReading = 10
                pe.NumeroPruebasSpeaking = 10
                pe.NumeroPruebasWriting = 10
                pe.NumeroPruebasGrammar = 10
                pe.NumeroPruebasVocabulary = 10
                pe.NumeroTotalPruebas = 60
            Case tsWPF.EstadosCablin.Modificando
                Dim pe As preevaluaciones = apCL.DataContext
                ' Entering edit mode gives every score row without a date the current time; rows
                ' that already have one keep it.
                For Each p In (From x In pe.precalificaciones Where Not x.Fecha.HasValue).ToList
                    With p
                        If (Not .Fecha.HasValue) Then
                            .Fecha = Comun.AhoraMysql(bd)
                        End If
                    End With
                Next
        End Select

    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla

        ' `OverwriteChanges` makes the query reload the template from the database instead of
        ' returning a cached copy.
        bd.plantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        Dim p As bdGarlaVan.plantillas = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
        ' The template's group code selects the output route: a report for
        ' "GRUPLA.AV-CALIFICACIONES" or a mail-merge document for "GRUPLA.CALIFICACIONES"; other
        ' codes print nothing.
        Dim grupo As String = p.enumeraciones.Codigo
        Dim ev As bdGarlaVan.evaluaciones = apCL.DataContext
        Dim listaCalificaciones As List(Of calificaciones) = ev.calificaciones.ToList
        Select Case grupo
            Case "GRUPLA.AV-CALIFICACIONES"
                Informes.ImprimeInforme(p, listaCalificaciones)
            Case "GRUPLA.CALIFICACIONES"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, CombinacionCorrespondencia.Utilidades.ObtieneCCCalificaciones(listaCalificaciones), False)
        End Select

    End Sub

    Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
        Try
            ' `sender.parent.propiedadests` is resolved late-bound; editors without these
            ' properties are ignored.
            Dim p As PropiedadesTS = sender.parent.propiedadests
            If (Not IsNothing(p)) Then
                Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
                Select Case p.NombreCampo.ToLower
                    ' Only a change to one of the six test counts recalculates the header total
                    ' and every student's results.
                    Case "numeropruebasspeaking", "numeropruebaslistening", "numeropruebasreading", "numeropruebaswriting", "numeropruebasgrammar", "numeropruebasvocabulary"
                        CalculaTotales()
                End Select
            End If
        Catch ex As Exception
            Dim e1 As Exception = ex
        End Try
    End Sub

    ''' <summary>
    ''' Validates header editors before their value is committed. Setting the `ErrorValidacion`
    ''' argument rejects the value. A change of class also rebuilds the score rows.
    ''' </summary>
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim p As PropiedadesTS = sender.parent.propiedadests
        If (Not IsNothing(p)) Then
            Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
            Select Case p.NombreCampo.ToLower
                Case "idtipo"
                    ' The type is checked only when a value is chosen and a class is already set;
                    ' the duplicate rule mirrors `apCL_AntesGuardar`, using the new type and the
                    ' current class.
                    If (Not IsNothing(e.Value) AndAlso clase.idClase IsNot Nothing) Then
                        Dim idTipo As Integer = DirectCast(e.Value, Integer)
                        Dim tipoEx As String = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones Where en.idEnumeracion = idTipo).First.ValorAlfabetico1
                        If (apCL.Estado = EstadosCablin.Añadiendo) Then
                            Dim listaPE As IQueryable(Of preevaluaciones)
                            listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                                        Where ev.idClase = clase.idClase And ev.idTipo = idTipo)
                            If (listaPE.Count > 0) Then
                                ' The error is keyed by the editor's `NumeroObjeto`, so it is
                                ' attached to the editor that raised it.
                                Dim errValidacion As New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "Ya existe esa preevaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                ErrorValidacion = errValidacion
                            End If
                        Else
                            Dim listaPE As IQueryable(Of preevaluaciones)
                            listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                                        Where ev.idClase = clase.idClase And ev.idTipo = idTipo And ev.idPreEvaluacion <> clase.idPreEvaluacion)
                            If (listaPE.Count > 0) Then
                                Dim errValidacion As New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "Ya existe esa preevaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                ErrorValidacion = errValidacion
                            End If
                        End If
                        Dim codigoTipo As String = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones Where en.idEnumeracion = idTipo).First.Codigo
                    End If
                Case "idclase"
                    ' The duplicate check runs only when a type is already set, and is skipped
                    ' when that type's `ValorAlfabetico1` is "EVALUACIONES.EX".
                    If (Not IsNothing(e.Value)) AndAlso (clase.idTipo IsNot Nothing) Then
                        Dim tipo As String = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones Where en.idEnumeracion = clase.idTipo).First.ValorAlfabetico1
                        If (tipo <> "EVALUACIONES.EX") Then
                            Dim idClase As Integer = DirectCast(e.Value, Integer)
                            If (apCL.Estado = EstadosCablin.Añadiendo) Then
                                Dim listaPE As IQueryable(Of preevaluaciones)
                                listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                                            Where ev.idClase = idClase And ev.idTipo = clase.idTipo)
                                If (listaPE.Count > 0) Then
                                    Dim errValidacion As New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "Ya existe esa preevaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                    ErrorValidacion = errValidacion
                                End If
                            Else
                                Dim listaPE As IQueryable(Of preevaluaciones)
                                listaPE = (From ev As preevaluaciones In bd.preevaluaciones
                                            Where ev.idClase = idClase And ev.idTipo = clase.idTipo And ev.idPreEvaluacion <> clase.idPreEvaluacion)
                                If (listaPE.Count > 0) Then
                                    Dim errValidacion As New ErrorValidacion(CType(sender.parent.propiedadests, PropiedadesTS).NumeroObjeto, sender, "Ya existe esa preevaluación para esta clase.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                                    ErrorValidacion = errValidacion
                                End If
                            End If
                        End If
                    End If
                    ' Score rows are rebuilt only if the class value passed validation; a rejected
                    ' class leaves the existing rows untouched.
                    If (IsNothing(ErrorValidacion)) Then
                        If (IsNothing(e.Value)) Then
                            ' `DetectChanges` syncs the context with the collection before each
                            ' row is marked for deletion; `Clear` then empties the navigation
                            ' collection shown in the grid.
                            bd.DetectChanges()
                            For Each pc In clase.precalificaciones.ToList : bd.DeleteObject(pc) : Next
                            clase.precalificaciones.Clear()
                        Else
                            ' Rows are rebuilt only when the class actually changes. Re-selecting
                            ' the same class keeps the existing scores.
                            If (clase.idClase Is Nothing OrElse clase.idClase <> DirectCast(e.Value, Integer)) Then
                                bd.DetectChanges()
                                For Each pc In clase.precalificaciones.ToList : bd.DeleteObject(pc) : Next
                                clase.precalificaciones.Clear()
                                Dim idClaseNueva As Integer = CInt(e.Value)
                                ' Only enrolments without a `FechaBaja` get a row, so students who
                                ' have left the class are not included.
                                Dim listaAC As List(Of alumnosclases) = (From ac As alumnosclases In bd.alumnosclases Where ac.idClase = idClaseNueva And ac.FechaBaja Is Nothing).ToList
                                Dim curso As clases = (From c As clases In bd.clases Where c.idClase = idClaseNueva).First
                                ' The centre, course and teacher boxes are display-only copies
                                ' from the class. `idProfesor` is the one value stored on the
                                ' header.
                                teCentroAcademico.EditValue = curso.centrosacademicos.Descripcion
                                teCurso.EditValue = curso.cursos.Descripcion
                                clase.idProfesor = curso.idProfesor
                                teProfesor.EditValue = curso.profesores.Nombre & " " & curso.profesores.Apellidos
                                Dim n As precalificaciones
                                For Each ac As alumnosclases In listaAC
                                    ' New rows start with no scores and zero total and percentage.
                                    ' Their date is the header's `Fecha` when set, otherwise the
                                    ' current time.
                                    n = New precalificaciones With {
                                                .alumnosclases = ac,
                                                .PuntuacionListening = Nothing,
                                                .PuntuacionSpeaking = Nothing,
                                                .PuntuacionWriting = Nothing,
                                                .PuntuacionReading = Nothing,
                                                .PuntuacionGrammar = Nothing,
                                                .PuntuacionVocabulary = Nothing,
                                                .Total = 0.0,
                                                .Porcentaje = 0.0,
                                                .Fecha = If(clase.Fecha, Comun.AhoraMysql(bd))
                                            }
                                    clase.precalificaciones.Add(n)
                                Next
                                gcCalificaciones.RefreshData()
                            End If
                        End If
                    End If
            End Select
        End If
    End Sub

    Private Sub btEnviarCorreos_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The e-mail goes to the single student of the focused grid row, found through that row's
        ' enrolment id. "PREEVALUACION" and `idPreEvaluacion` are passed with it.
        Dim c As precalificaciones = gcCalificaciones.CurrentItem
        Dim AlumnosDestino As List(Of alumnos) = (From a In bd.alumnosclases Where a.idalumnoclase = c.idAlumnosClases Select a.alumnos).ToList
        Comun.EnviaCorreos2(
                            bd,
                            tbAsuntoCorreo.Text.NothingAVacio,
                            tbCuerpo.Text.NothingAVacio,
                            cbPlantilla.EditValue,
                            RutaDocumentoAdjunto.Text.NothingAVacio,
                            AlumnosDestino,
                            apCL.dsc.idUsuario,
                            Nothing,
                            "PREEVALUACION",
                            c.idPreEvaluacion,
                            True
                            )
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Sends an internal message to the student of the focused row, with the same recipient
        ' lookup and reference values as the e-mail.
        Dim c As precalificaciones = gcCalificaciones.CurrentItem
        Dim AlumnosDestino As List(Of alumnos) = (From a In bd.alumnosclases Where a.idalumnoclase = c.idAlumnosClases Select a.alumnos).ToList
        Comun.EnviaMensaje(
                            bd,
                            tbAsunto.Text.NothingAVacio,
                            AlumnosDestino,
                            "PREEVALUACION",
                            c.idPreEvaluacion,
                            True
                            )
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
        ' Mail templates are limited to the "GRUPLA.ALUMNOS" group; the query is assigned
        ' unexecuted and runs when the combo enumerates it.
        cbPlantilla.ItemsSource = (From p As plantillas In bd.plantillas
                                   Where p.enumeraciones.Codigo = "GRUPLA.ALUMNOS"
                                   Select p)

        ' Types are the "EVALUACIONES" group without the "EVALUACIONES.TNO" code.
        cbTipo.ItemsSource = (From en As bdGarlaVan.enumeraciones In bd.enumeraciones
                              Where (en.gruposenumeraciones.Grupo = "EVALUACIONES" And en.Codigo <> "EVALUACIONES.TNO")).ToList
        Dim listaAcciones As New List(Of tsWPF.Accion)
        ' The ids 1 and 2 are the values matched in `apCL_EjecutarAccion`; action 1 is
        ' preselected.
        listaAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "EXPORTAR A EXCEL (SIN PUNTUACIONES RELLENAS)"})
        listaAcciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "EXPORTAR A EXCEL (CON PUNTUACIONES RELLENAS)"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = listaAcciones
        apCL.ContenedorCL.beAcciones.EditValue = listaAcciones.First.idAccion
    End Sub

    ''' <summary>
    ''' Returns the record to edit: a new, unsaved entity when no key is given, otherwise the stored
    ''' one. `First` requires a record with that key to exist.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim ev As preevaluaciones
        If (IsNothing(ValorCampoIndice)) Then
            ev = New preevaluaciones
        Else
            Dim idPreEvaluacion As Integer = ValorCampoIndice
            ev = (From e As preevaluaciones In bd.preevaluaciones Where e.idPreEvaluacion = idPreEvaluacion).First
            ' For a stored record with a class, adds an empty row for every active enrolment still
            ' missing one, so students enrolled later appear. Rows of students who have since left
            ' are not removed.
            If (ev.idClase.HasValue) Then
                Dim lista As List(Of alumnosclases) = (From ac As alumnosclases In bd.alumnosclases
                                                       Where ac.idClase = ev.idClase And ac.FechaBaja Is Nothing).ToList
                Dim clase As clases = (From c As clases In bd.clases Where c.idClase = ev.idClase).First
                For Each ac In lista
                    If Not ev.precalificaciones.Any(Function(p) p.idAlumnosClases = ac.idalumnoclase) Then
                        Dim n As New precalificaciones With {
                                    .alumnosclases = ac,
                                    .Fecha = Comun.AhoraMysql(bd)
                                }
                        ev.precalificaciones.Add(n)
                    End If
                Next
                gcCalificaciones.RefreshData()
            End If
        End If
        Dim curso As List(Of clases) = Comun.ObtieneListaClases(bd, True, ev.idClase)
        cbClase.ItemsSource = curso
        ' The grid binds directly to the entity's collection, so adding or removing rows elsewhere
        ' changes what it shows.
        gcCalificaciones.ItemsSource = ev.precalificaciones
        Return ev
    End Function

    ''' <summary>
    ''' Sets the test total to the sum of the six counts. It then lowers any score above its new
    ''' count to that count, and recomputes each student. Lowering Listening from 10 to 8 turns a
    ''' score of 9 into 8. An empty score compares as Nothing and stays empty.
    ''' </summary>
    Private Sub CalculaTotales()
        Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
        clase.NumeroTotalPruebas = clase.NumeroPruebasListening + clase.NumeroPruebasReading + clase.NumeroPruebasSpeaking + clase.NumeroPruebasWriting + clase.NumeroPruebasGrammar + clase.NumeroPruebasVocabulary
        For Each a As precalificaciones In clase.precalificaciones
            If (clase.NumeroPruebasListening < a.PuntuacionListening) Then
                a.PuntuacionListening = clase.NumeroPruebasListening
            End If
            If (clase.NumeroPruebasReading < a.PuntuacionReading) Then
                a.PuntuacionReading = clase.NumeroPruebasReading
            End If
            If (clase.NumeroPruebasSpeaking < a.PuntuacionSpeaking) Then
                a.PuntuacionSpeaking = clase.NumeroPruebasSpeaking
            End If
            If (clase.NumeroPruebasWriting < a.PuntuacionWriting) Then
                a.PuntuacionWriting = clase.NumeroPruebasWriting
            End If
            If (clase.NumeroPruebasGrammar < a.PuntuacionGrammar) Then
                a.PuntuacionGrammar = clase.NumeroPruebasGrammar
            End If
            If (clase.NumeroPruebasVocabulary < a.PuntuacionVocabulary) Then
                a.PuntuacionVocabulary = clase.NumeroPruebasVocabulary
            End If
            CalculaAlumno(a, clase)
        Next
    End Sub

    ''' <summary>
    ''' Recomputes only the edited row, and only when one of the six score columns changed.
    ''' </summary>
    Private Sub tvCalificaciones_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
        Dim calificacion As bdGarlaVan.precalificaciones = e.Row
        Select Case e.Column.FieldName.ToLower
            Case "puntuacionlistening", "puntuacionreading", "puntuacionspeaking", "puntuacionwriting", "puntuaciongrammar", "puntuacionvocabulary"
                CalculaAlumno(calificacion, clase)
        End Select
    End Sub

    Private Sub tvCalificaciones_CellValueChanging(sender As Object, e As CellValueChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Rejects a row whose score exceeds the number of tests for its skill. All failing skills are
    ''' joined into one message, shown both on the row and in a dialog. Empty scores never fail.
    ''' </summary>
    Private Sub tvCalificaciones_ValidaFila(sender As Object, e As GridRowValidationEventArgs) Handles tvCalificaciones.ValidateRow
        Dim c As bdGarlaVan.precalificaciones = e.Row
        Dim clase As bdGarlaVan.preevaluaciones = apCL.DataContext
        Dim mensaje As String = ""
        If (c.PuntuacionListening > clase.NumeroPruebasListening) Then
            mensaje &= "Las puntuación Listening no puede superior al nº de pruebas" & vbCrLf
        End If
        If (c.PuntuacionWriting > clase.NumeroPruebasWriting) Then
            Dim err As New System.Collections.Hashtable
            mensaje &= "Las puntuación Writing no puede superior al nº de pruebas" & vbCrLf
        End If
        If (c.PuntuacionReading > clase.NumeroPruebasReading) Then
            mensaje &= "Las puntuación Reading no puede superior al nº de pruebas" & vbCrLf
        End If
        If (c.PuntuacionSpeaking > clase.NumeroPruebasSpeaking) Then
            mensaje &= "Las puntuación Speaking no puede superior al nº de pruebas" & vbCrLf
        End If
        If (c.PuntuacionGrammar > clase.NumeroPruebasGrammar) Then
            mensaje &= "Las puntuación Grammar no puede superior al nº de pruebas" & vbCrLf
        End If
        If (c.PuntuacionVocabulary > clase.NumeroPruebasVocabulary) Then
            mensaje &= "Las puntuación Vocabulary no puede superior al nº de pruebas" & vbCrLf
        End If
        If (mensaje <> "") Then
            e.IsValid = False
            e.SetError(mensaje)
            DevExpress.Xpf.Core.DXMessageBox.Show(mensaje, "Error")
        End If
    End Sub

    ''' <summary>
    ''' The total is the sum of the filled scores. The percentage compares it with the test counts
    ''' of those skills only, so empty skills do not count against the student. With Listening 8 and
    ''' Reading 6, 10 tests each and the rest empty: p = 20, Total = 14, Porcentaje = 70.
    ''' </summary>
    Private Sub CalculaAlumno(c As precalificaciones, clase As preevaluaciones)
        Dim p As Double = 0
        c.Total = 0
        c.Porcentaje = 0
        If c.PuntuacionListening IsNot Nothing Then
            p += clase.NumeroPruebasListening
            c.Total += c.PuntuacionListening
        End If
        If c.PuntuacionWriting IsNot Nothing Then
            p += clase.NumeroPruebasWriting
            c.Total += c.PuntuacionWriting
        End If
        If c.PuntuacionSpeaking IsNot Nothing Then
            p += clase.NumeroPruebasSpeaking
            c.Total += c.PuntuacionSpeaking
        End If
        If c.PuntuacionReading IsNot Nothing Then
            p += clase.NumeroPruebasReading
            c.Total += c.PuntuacionReading
        End If
        If c.PuntuacionGrammar IsNot Nothing Then
            p += clase.NumeroPruebasGrammar
            c.Total += c.PuntuacionGrammar
        End If
        If c.PuntuacionVocabulary IsNot Nothing Then
            p += clase.NumeroPruebasVocabulary
            c.Total += c.PuntuacionVocabulary
        End If
        ' With no score filled, total and percentage both become Nothing instead of the zeros set
        ' above.
        If c.PuntuacionListening IsNot Nothing Or c.PuntuacionWriting IsNot Nothing Or c.PuntuacionSpeaking IsNot Nothing Or c.PuntuacionReading IsNot Nothing Or c.PuntuacionGrammar IsNot Nothing Or c.PuntuacionVocabulary IsNot Nothing Then
            c.Porcentaje = Math.Round(CDbl((c.Total / p) * 100), 2)
        Else
            c.Porcentaje = Nothing
            c.Total = Nothing
        End If
    End Sub

    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            ' On the new-item row the row object is read before committing the edit; on any other
            ' row the edit is committed first and the focused row read afterwards.
            If gcCalificaciones.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle Then
                doc = gcCalificaciones.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                gcCalificaciones.View.CommitEditing(True, False)
            Else
                gcCalificaciones.View.CommitEditing(True, False)
                doc = gcCalificaciones.GetFocusedRow()
            End If
            ' The file opens only when the row has an attachment with both a name and content.
            If (Not IsNothing(doc) AndAlso Not IsNothing(doc.ficheros) AndAlso Not IsNothing(doc.ficheros.NombreFichero) AndAlso Not IsNothing(doc.ficheros.Fichero)) Then
                Comun.IniciaFichero(doc.ficheros.Fichero, doc.ficheros.NombreFichero)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Attaches files to the focused row. One file is stored as is. Several PDFs are merged into
    ''' "Varios unidos.pdf". Any other mix is zipped into "Varios.zip", keyed by file name. Any
    ''' exception, such as two selected files sharing a name, is shown in a dialog.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Dim dContrato As Microsoft.Win32.OpenFileDialog
        Dim Documento As Byte()
        Dim NombreFichero As String
        Try
            If gcCalificaciones.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle Then
                doc = gcCalificaciones.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                gcCalificaciones.View.CommitEditing(True, False)
            Else
                gcCalificaciones.View.CommitEditing(True, False)
                doc = gcCalificaciones.GetFocusedRow()
            End If
            dContrato = New Microsoft.Win32.OpenFileDialog With {.Multiselect = True}
            If (Not IsNothing(doc) AndAlso dContrato.ShowDialog()) Then
                If dContrato.FileNames.Count > 1 Then
                    If (From x In dContrato.FileNames Where x.ToLower.EndsWith(".pdf")).Count = dContrato.FileNames.Count Then
                        'lista de pdfs
                        Dim ms As System.IO.MemoryStream
                        ms = tsUtilsPDF.pdf.UnePdfsITS(dContrato.FileNames)
                        Documento = ms.ToArray
                        NombreFichero = "Varios unidos.pdf"
                    Else
                        'comprime archivos
                        Dim dicArchivos As New Dictionary(Of String, Byte())
                        For Each f As String In dContrato.FileNames
                            dicArchivos.Add(System.IO.Path.GetFileName(f), System.IO.File.ReadAllBytes(f))
                        Next
                        Documento = tsZIP.zip.ComprimirArchivos(dicArchivos)
                        NombreFichero = "Varios.zip"
                    End If
                Else
                    Documento = System.IO.File.ReadAllBytes(dContrato.FileName)
                    NombreFichero = System.IO.Path.GetFileName(dContrato.FileName)
                End If
                ' 52428800 bytes is 50 × 1024 × 1024, the 50 MB limit in the message; the size is
                ' checked after merging or zipping.
                If Documento.Length > 52428800 Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no puede ser mayor de 50 Mb", "Atención")
                Else
                    ' Every attachment is typed with the "TIPFIC.PRECAL" enumeration; `First`
                    ' requires that code to exist.
                    Dim idTipo As Integer = (From x As bdGarlaVan.enumeraciones In bd.enumeraciones
                                             Where x.Codigo = "TIPFIC.PRECAL").First.idEnumeracion
                    ' An existing attachment entity is reused and overwritten; a new one is
                    ' created only when the row has none. The row's date is also set to now.
                    If IsNothing(doc.ficheros) Then
                        Dim f = New ficheros
                        doc.ficheros = f
                    End If
                    doc.ficheros.NombreFichero = NombreFichero
                    doc.ficheros.Fichero = Documento
                    doc.ficheros.Fecha = Now
                    doc.ficheros.Descripcion = "Precalificación idac: " & doc.idAlumnosClases.ToString
                    doc.ficheros.idTipo = idTipo
                    doc.Fecha = Now
                    gcCalificaciones.View.CommitEditing()
                    gcCalificaciones.RefreshRow(gcCalificaciones.View.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub CancelarDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If gcCalificaciones.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle Then
                doc = gcCalificaciones.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle)
                gcCalificaciones.View.CommitEditing(True, False)
            Else
                gcCalificaciones.View.CommitEditing(True, False)
                doc = gcCalificaciones.GetFocusedRow()
            End If
            If (Not IsNothing(doc)) Then
                ' After confirmation, the attachment entity is deleted from the context and
                ' unlinked from the row. It leaves the database only when the record is saved.
                If DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea Eliminar el Documento Asociado?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    bd.ficheros.DeleteObject(doc.ficheros)
                    doc.ficheros = Nothing
                    gcCalificaciones.View.CommitEditing()
                    gcCalificaciones.RefreshRow(gcCalificaciones.View.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
End Class
