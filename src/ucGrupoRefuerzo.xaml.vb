' Edits a reinforcement group (gruporefuerzo) inside the ApCabLin header/lines framework, which
' calls the IApCabLin members to get the context, data, lookups and permissions and raises the
' events handled here. The group's students and its reinforcement classes are shown in two grids.
' Before saving, AntesGuardar turns the group's current student list into attendance rows
' (alumnosrefuerzos) for new classes and for classes dated today or later. Other handlers attach a
' document to the focused class, export the group to Excel, open linked records in new tabs, and
' send e-mails or messages to the selected students. The form-level fields bd and exp are shared
' by most methods.
Imports bdGarlaVan
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.IO
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsl5.Extensiones
Imports System.Data.Entity

Public Partial Class ucGrupoRefuerzo
    Implements IApCabLin

    ''' <summary>
    ''' Entity context created by ObtieneContexto; every query and SaveChanges in this class goes
    ''' through it, so the framework must call ObtieneContexto before anything else.
    ''' </summary>
    Private bd As calnoriaEntities
    ''' <summary>
    ''' Framework controller assigned in EstableceApCabLin; being WithEvents, its events reach the
    ''' Handles apCL.* methods only after that assignment.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Grupo Refuerzo"
        End Get
    End Property

    ''' <summary>
    ''' Key column the framework uses to identify the record passed to ObtieneDataContext.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idGrupo"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        ' Only the switch into editing does something; inserting is listed without action.
        Select Case EstadoNuevo
            Case EstadosCablin.Insertando
            Case EstadosCablin.Editando
                ExpandeFilasAlumnos()
        End Select
    End Sub



    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "gruporefuerzo"
        End Get
    End Property


    ''' <summary>
    ''' Builds a new context on the first database of the connection data and keeps it in bd, so the
    ''' permissions, lookups and saves all share this one context.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions for this form are read under the student key "AP.ALUMNOS" for the current
        ' user.
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", Me.apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The tab shows the group's Nombre, which is empty for a new group.
        Dim rm = CType(Me.apCL.DataContext, gruporefuerzo)
        Return rm.Nombre
    End Function

    ''' <summary>
    ''' Runs only when apCL.Guardar returns False. Students already in the group are passed to the
    ''' picker as excluded ids, so the dialog lists only new ones. Each ticked student becomes a new
    ''' link row that points to the student entity loaded from bd.
    ''' </summary>
    Private Sub AñadirAlumnos()
        If Not apCL.Guardar Then
            Dim ra = CType(Me.apCL.DataContext, gruporefuerzo)
            Dim alumnosRechazados = ra.alumnosgruporefuerzo.Select(Function(x) x.idAlumno).ToList
            Dim da = New dxwAgregarAlumnos(Me.apCL.dcn, alumnosRechazados, 0)
            da.Title = "Agregar alumnos al grupo " & ra.Nombre
            If da.ShowDialog Then
                Dim ListaNuevosAlumnos = da.NuevosAlumnos.Where(Function(n) n.Seleccionado).ToList
                Dim agr As alumnosgruporefuerzo
                ' The value is read from the database server but is not used by the loop.
                Dim ahora = Comun.AhoraMysql(Me.bd)
                For Each n In ListaNuevosAlumnos
                    agr = New bdGarlaVan.alumnosgruporefuerzo
                    agr.idAlumno = n.idAlumno
                    agr.alumnos = Me.bd.alumnos.First(Function(a) a.idAlumno = n.idAlumno)
                    ra.alumnosgruporefuerzo.Add(agr)
                Next
                ExpandeFilasAlumnos()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles a link click in a grid cell. The lower-cased FieldName of the column decides what
    ''' opens: the student, the reinforcement class or the current class are each opened in a new
    ''' tab of the main window, and "editar" edits the class document.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Try
            Select Case celda.Column.FieldName.ToLower
                Case "alumnos.nombrecompletomayusculas"
                    Dim ra = CType(Celda.RowData.Row, alumnosgruporefuerzo)
                    Dim a As New ucAlumno
                    Dim w = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(a, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ra.idAlumno, True)
                Case "idclaserefuerzo"
                    Dim ra = CType(Celda.RowData.Row, clasesrefuerzo)
                    ' A class with id 0 is not saved yet, so it has no record to open.
                    If ra.idClaseRefuerzo > 0 Then
                        Dim a As New ucClaseRefuerzo
                        Dim w = CType(Window.GetWindow(Me), dxwInicio)
                        Comun.AbrirUcCL(a, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ra.idClaseRefuerzo, True)
                    End If
                Case "alumnos.claseactual.descripcion"
                    Dim ra = CType(Celda.RowData.Row, alumnosgruporefuerzo)
                    Dim a As New ucClase
                    Dim w = CType(Window.GetWindow(Me), dxwInicio)
                    Comun.AbrirUcCL(a, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ra.alumnos.ClaseActual.idClase, True)
                Case "editar"
                    ' Picks the row object that exp refers to. On the new-item row the object is
                    ' read first and the edit committed afterwards; on other rows the edit is
                    ' committed before the focused row is read.
                    If gcRefuerzos.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                        exp = gcRefuerzos.GetRow(GridControl.NewItemRowHandle)
                        Me.gcRefuerzos.View.CommitEditing(True, False)
                    Else
                        Me.gcRefuerzos.View.CommitEditing(True, False)
                        exp = gcRefuerzos.GetFocusedRow()
                    End If
                    ' The built-in editor opens when there is no file, the name is empty, or it
                    ' ends in .docx, .odt or .doc. Any other name, for example "notas.pdf", goes
                    ' to the prompt for an external viewer instead.
                    If Not (Not exp.ficheros Is Nothing AndAlso exp.ficheros.NombreFichero.NothingAVacio <> "" AndAlso Not exp.ficheros.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx") AndAlso Not exp.ficheros.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt")) OrElse exp.ficheros.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then
                        Dim e As dxwEditor
                        If exp.ficheros Is Nothing Then
                            ' With no stored file the editor starts blank; Guardar receives its
                            ' content when the user saves.
                            e = New dxwEditor(Nothing, AddressOf Me.Guardar, Nothing, False)
                        Else
                            Dim df As DevExpress.XtraRichEdit.DocumentFormat
                            ' The file extension chooses the rich-edit format used both to load
                            ' and to save the bytes.
                            Select Case Path.GetExtension(exp.ficheros.NombreFichero.ToLower)
                                Case ".docx"
                                    df = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                                Case ".doc"
                                    df = DevExpress.XtraRichEdit.DocumentFormat.Doc
                                Case ".odt"
                                    df = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                            End Select
                            e = New dxwEditor(New MemoryStream(exp.ficheros.Fichero), df, df, AddressOf Me.Guardar, Nothing, False)
                        End If
                        e.ShowDialog()
                    Else
                        If DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then VerDocumentoAnotaciones(Nothing, Nothing)
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Save callback from the editor, acting on the class in exp as set by the "editar" branch. It
    ''' stops if apCL.Guardar returns True. A file without a name gets the annotation type
    ''' TIPFIC.ANOREF and a name the user must type, repeated until it is not empty, with ".docx"
    ''' appended unless present, so "acta" becomes "acta.docx". The bytes and date are then written
    ''' and saved.
    ''' </summary>
    Private Sub Guardar(ms As MemoryStream)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        If exp.ficheros Is Nothing OrElse exp.ficheros.NombreFichero = "" Then
            If exp.ficheros Is Nothing Then
                exp.ficheros = New ficheros
                exp.ficheros.idTipo = (From x In Me.bd.enumeraciones Where x.Codigo = "TIPFIC.ANOREF").First.idEnumeracion
            End If
            Do
                exp.ficheros.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While exp.ficheros.NombreFichero = ""
            If Not exp.ficheros.NombreFichero.EndsWith(".docx") Then exp.ficheros.NombreFichero &= ".docx"
        End If

        exp.ficheros.Fichero = ms.ToArray
        exp.ficheros.Fecha = Now
        bd.SaveChanges()

    End Sub

    ''' <summary>
    ''' Action ids match the list built in EstableceOrigenDatosAuxiliares: 1 adds students, 2
    ''' exports the group to Excel after a save that returns False.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, ByVal idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Me.AñadirAlumnos()
            Case 2
                If Not apCL.Guardar(, , False, False) Then
                    Dim rg = CType(Me.apCL.DataContext, gruporefuerzo)
                    Dim sfd = New Microsoft.Win32.SaveFileDialog
                    sfd.FileName = "Grupo Refuerzo " & rg.Nombre.ToString
                    ' Slashes in the group name would be read as folders, so "1/2" becomes "Grupo
                    ' Refuerzo 1-2.xls".
                    sfd.FileName = sfd.FileName.Replace("/", "-")
                    sfd.Filter = "Fichero Excel | *.xls"
                    sfd.DefaultExt = "xls"
                    sfd.FileName &= ".xls"
                    sfd.AddExtension = True
                    If sfd.ShowDialog Then
                        GeneraExcelRefuerzo(rg, sfd.FileName)
                        ' Opens the saved workbook with the program that Windows associates with
                        ' the file type.
                        System.Diagnostics.Process.Start(sfd.FileName)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Each messaging tab is hidden when the user's permission for that kind of sending has Otros
    ''' unset.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", Me.apCL.dsc.idUsuario).Otros Then Me.tcPestañas.HideTabItem(tiEnviosMensaje, True)
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", Me.apCL.dsc.idUsuario).Otros Then Me.tcPestañas.HideTabItem(tiEnviosCorreos, True)
    End Sub


    ''' <summary>
    ''' Fills the combo boxes. Teachers and books that are already used by one of this group's
    ''' classes stay in the lists even if withdrawn, so existing rows still show their value.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim rm = CType(Me.apCL.DataContext, gruporefuerzo)
        Dim profesoresClases = rm.clasesrefuerzo.Select(Function(x) x.idProfesor).ToList
        Dim librosClases = rm.clasesrefuerzo.Select(Function(x) x.idLibro).ToList

        Me.cbAula.ItemsSource = bd.aulas.OrderBy(Function(x) x.Identificador).ToList
        Me.cbProfesor.ItemsSource = (From x In bd.profesores.ToList Where x.FechaBaja Is Nothing OrElse profesoresClases.Contains(x.idProfesor)).OrderBy(Function(x) x.NombreCompleto).ToList
        Me.cbCentro.ItemsSource = (From x In Me.bd.centrosacademicos).OrderBy(Function(x) x.Descripcion).ToList
        ' VB's And binds tighter than Or, so this keeps (school or text books that are not
        ' withdrawn) or any book already used by the group.
        Me.cbLibros.ItemsSource = (From x In Me.bd.libros.ToList Where (x.enumeraciones.Codigo = "TIPLIB.ESCOLAR" Or x.enumeraciones.Codigo = "TIPLIB.TEXTO") And x.FechaBaja Is Nothing Or librosClases.Contains(x.idLibro)).ToList
        cbTipo.ItemsSource = (From X In Me.bd.enumeraciones Where X.gruposenumeraciones.Grupo = "TIPREF").OrderBy(Function(X) X.Descripcion).ToList
        cbCausaBajaRefuerzo.ItemsSource = (From X In Me.bd.enumeraciones Where X.gruposenumeraciones.Grupo = "CABACR").OrderBy(Function(X) X.Descripcion).ToList
        ' Plantillas que el envío de correos (EnviaCorreos2) adjunta por alumno.
        Me.cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
        ' The ids here are the values apCL_EjecutarAccion switches on; the first action is
        ' preselected.
        Dim acciones = New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR ALUMNOS A ESTE GRUPO DE REFUERZO"})
        acciones.Add(New Accion With {.idAccion = 2, .Descripcion = "GENERAR EXCEL DEL GRUPO DE REFUERZO"})
        Me.apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        Me.apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion
    End Sub

    ''' <summary>
    ''' Nothing as key means a new group stamped with the creation time and an empty name. Otherwise
    ''' the group must exist (First throws if not), and its sent messages and e-mails are loaded by
    ''' application tag "GRUPO_REFUERZO" and the group id.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim rm As gruporefuerzo
        If ValorCampoIndice Is Nothing Then
            rm = New gruporefuerzo
            rm.FechaCreacion = Now
            rm.Nombre = ""
        Else
            Dim idr = CInt(ValorCampoIndice)
            rm = bd.gruporefuerzo.First(Function(X) X.idGrupo = idr)
            Me.gcMensaje.ItemsSource = (From x In bd.mensajes Where x.Aplicacion = "GRUPO_REFUERZO" AndAlso x.idAplicacion = rm.idGrupo).ToList
            Me.gcCorreos.ItemsSource = (From x In bd.correos Where x.Aplicacion = "GRUPO_REFUERZO" AndAlso x.idAplicacion = rm.idGrupo).ToList
        End If
        ' The grids are bound to the entity collections themselves, so rows added there become
        ' part of the group that is saved.
        Me.gcAlumnos.ItemsSource = rm.alumnosgruporefuerzo
        Me.gcRefuerzos.ItemsSource = rm.clasesrefuerzo
        Return rm
    End Function
    ''' <summary>
    ''' Hands the stored bytes and file name of the focused class's document to Comun.IniciaFichero;
    ''' it does nothing when there is no class, file record or content.
    ''' </summary>
    Private Sub VerDocumentoAnotaciones(sender As Object, e As RoutedEventArgs)
        Try
            If gcRefuerzos.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                exp = gcRefuerzos.GetRow(GridControl.NewItemRowHandle)
                Me.gcRefuerzos.View.CommitEditing(True, False)
            Else
                Me.gcRefuerzos.View.CommitEditing(True, False)
                exp = gcRefuerzos.GetFocusedRow()
            End If
            If Not exp Is Nothing AndAlso Not exp.ficheros Is Nothing AndAlso Not exp.ficheros.Fichero Is Nothing Then
                Comun.IniciaFichero(exp.ficheros.Fichero, exp.ficheros.NombreFichero)
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    ''' <summary>
    ''' After confirmation, marks the file record for deletion in bd and detaches it from the class;
    ''' the database change happens on the next save.
    ''' </summary>
    Private Sub CancelarDocumentoAnotaciones(sender As Object, e As RoutedEventArgs)
        Try
            If gcRefuerzos.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                exp = gcRefuerzos.GetRow(GridControl.NewItemRowHandle)
                Me.gcRefuerzos.View.CommitEditing(True, False)
            Else
                Me.gcRefuerzos.View.CommitEditing(True, False)
                exp = gcRefuerzos.GetFocusedRow()
            End If
            If Not exp Is Nothing AndAlso Not exp.ficheros Is Nothing AndAlso Not exp.ficheros.Fichero Is Nothing Then
                If DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea Eliminar el documento asociado?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    Me.bd.ficheros.DeleteObject(exp.ficheros)
                    exp.ficheros = Nothing
                    Me.gcRefuerzos.View.CommitEditing()
                    Me.gcRefuerzos.RefreshRow(gcRefuerzos.View.FocusedRowHandle)
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Class row that the document handlers last picked from gcRefuerzos; Guardar depends on it
    ''' still pointing at the class being edited.
    ''' </summary>
    Private exp As clasesrefuerzo


    ''' <summary>
    ''' Loads a file from disk into the focused class. It reuses the existing file record or creates
    ''' one of type TIPFIC.ANOREF, and stores only the file name, without its folder, together with
    ''' the bytes and the current time.
    ''' </summary>
    Private Sub Examinarexpediente(sender As Object, e As RoutedEventArgs) Handles btFicheroAnotaciones.DefaultButtonClick

        Try
            If gcRefuerzos.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                exp = gcRefuerzos.GetRow(GridControl.NewItemRowHandle)
                Me.gcRefuerzos.View.CommitEditing(True, False)
            Else
                Me.gcRefuerzos.View.CommitEditing(True, False)
                exp = gcRefuerzos.GetFocusedRow()
            End If
            Dim [OF] As New Microsoft.Win32.OpenFileDialog
            If Not exp Is Nothing AndAlso [OF].ShowDialog Then
                Dim f As ficheros
                If exp.ficheros Is Nothing Then
                    f = New ficheros
                    f.idTipo = (From x In Me.bd.enumeraciones Where x.Codigo = "TIPFIC.ANOREF").First.idEnumeracion
                    exp.ficheros = f
                Else
                    f = exp.ficheros
                End If
                f.NombreFichero = Path.GetFileName([OF].FileName)
                Dim bt = File.ReadAllBytes([OF].FileName)
                f.Fichero = bt
                f.Fecha = Now
                Me.gcRefuerzos.View.CommitEditing()
                Me.gcRefuerzos.RefreshRow(gcRefuerzos.View.FocusedRowHandle)
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the embedded GrupoRefuerzo xlsx template and saves it as legacy .xls to the given
    ''' path. Any error is rethrown with the original as its inner exception.
    ''' </summary>
    Friend Shared Sub GeneraExcelRefuerzo(ra As gruporefuerzo, Fichero As String)
        Try
            Dim wb = New DevExpress.Spreadsheet.Workbook
            Dim b = My.Resources.GrupoRefuerzo
            Dim sb = New MemoryStream(b)
            wb.LoadDocument(sb, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            wb.DocumentSettings.Calculation.Mode = DevExpress.Spreadsheet.CalculationMode.Automatic
            wb.Unit = DevExpress.Office.DocumentUnit.Point
            wb.Worksheets(0).Cells("B1").Value = ra.Nombre
            ' E2 counts every link row, including students who have left; the rows below list only
            ' active ones.
            wb.Worksheets(0).Cells("E2").Value = ra.alumnosgruporefuerzo.Count.ToString
            Try
                ' The book year is taken from the first student's current class; if that student
                ' or class is missing, B2 stays blank.
                wb.Worksheets(0).Cells("B2").Value = ra.alumnosgruporefuerzo.First.alumnos.ClaseActual.LibroTextoAño
            Catch ex As Exception

            End Try
            ' Student rows start at row 5. Three active students fill rows 5 to 7, and column E of
            ' those rows is not written.
            Dim ct = 5
            ' Only students whose group link and student record both have no FechaBaja are listed.
            For Each a In ra.alumnosgruporefuerzo.Where(Function(x) x.FechaBaja Is Nothing AndAlso x.alumnos.FechaBaja Is Nothing).ToList
                ' Each cell has its own Try, so a student without a current class still gets the
                ' id, name and e-mail cells.
                Try
                    wb.Worksheets(0).Cells("A" & ct.ToString).Value = a.alumnos.idAlumno.ToString
                Catch ex As Exception

                End Try
                Try
                    wb.Worksheets(0).Cells("B" & ct.ToString).Value = a.alumnos.NombreCompleto
                Catch ex As Exception

                End Try

                Try
                    wb.Worksheets(0).Cells("C" & ct.ToString).Value = a.alumnos.email1
                Catch ex As Exception

                End Try
                Try
                    wb.Worksheets(0).Cells("D" & ct.ToString).Value = a.alumnos.ClaseActual.Profesor
                Catch ex As Exception

                End Try
                Try
                    wb.Worksheets(0).Cells("F" & ct.ToString).Value = a.alumnos.ClaseActual.DescripcionHorariaCortaIngles
                Catch ex As Exception

                End Try
                ct += 1
            Next
            wb.SaveDocument(Fichero, DevExpress.Spreadsheet.DocumentFormat.Xls)

        Catch ex As Exception
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    Private Sub ExpandeFilasAlumnos()

    End Sub

    ''' <summary>
    ''' Prints after a save that returns False. The template is reloaded with OverwriteChanges so
    ''' the copy in the database replaces any cached one, and its type code chooses which data goes
    ''' to Informes.ImprimeInforme.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, ByVal idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        If Not apCL.Guardar(, , True) Then
            bd.plantillas.MergeOption = Objects.MergeOption.OverwriteChanges
            Dim p = bd.plantillas.Where(Function(x) x.idPlantilla = idPlantilla).First
            Select Case p.enumeraciones.Codigo
                Case "GRUPLA.AV-GRUPOALUMNOS"
                    Dim l As New List(Of gruposalumnos)
                    Dim g = CType(Me.apCL.DataContext, gruposalumnos)
                    l.Add(g)
                    Informes.ImprimeInforme(p, l)
                Case "GRUPLA.AV-ALUMNOSDEGRUPOS"
                    Dim l As New List(Of alumnosdegrupos)
                    Dim g = CType(Me.apCL.DataContext, gruposalumnos)
                    l = g.alumnosdegrupos.ToList
                    Informes.ImprimeInforme(p, l)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' The send runs only when at least one student is selected and the save returns False. E-mails
    ''' are tagged with "GRUPO_REFUERZO" and the group id, which is how ObtieneDataContext later
    ''' finds them, and the form is refreshed to show them.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As Windows.RoutedEventArgs)
        If Me.gcAlumnos.ElementosSeleccionados.Count > 0 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim r = CType(Me.apCL.DataContext, gruporefuerzo)

            Dim alumnosSeleccionados = (From x As alumnosgruporefuerzo In Me.gcAlumnos.ElementosSeleccionados Select x.alumnos).ToList

            Comun.EnviaCorreos2(Me.bd, Me.tbAsuntoCorreo.Text.NothingAVacio, Me.tbCuerpo.Text.NothingAVacio, Me.cbPlantilla.EditValue, Me.RutaDocumentoAdjunto.Text.NothingAVacio, alumnosSeleccionados, Me.apCL.dsc.idUsuario, Nothing, "GRUPO_REFUERZO", r.idGrupo, True)

            apCL.RefrescaUC(True, False)
        Else
            DXMessageBox.Show("Al menos debe seleccionar un alumno.")
        End If

    End Sub

    ''' <summary>
    ''' Sends the message subject to the selected students under the same application tag and group
    ''' id, then refreshes the form so the message grid shows it.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As Windows.RoutedEventArgs)
        If gcAlumnos.ElementosSeleccionados.Count > 0 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim alumnosSeleccionados = (From x As alumnosgruporefuerzo In Me.gcAlumnos.ElementosSeleccionados Select x.alumnos).ToList
            Dim ra = CType(Me.apCL.DataContext, gruporefuerzo)

            Comun.EnviaMensaje(Me.bd, Me.tbAsunto.Text.NothingAVacio, alumnosSeleccionados, "GRUPO_REFUERZO", ra.idGrupo, True)
            apCL.RefrescaUC(True, False)
        Else
            DevExpress.Xpf.Core.DXMessageBox.Show("Al menos debe seleccionar un alumno.", "Atención")
        End If


    End Sub

    Private Sub btLimpiaDatosCorreo_Click(sender As Object, e As Windows.RoutedEventArgs)
        tbAsuntoCorreo.Text = ""
        tbCuerpo.Text = ""
        cbPlantilla.Text = ""
        RutaDocumentoAdjunto.Text = ""
    End Sub

    ''' <summary>
    ''' Before saving, attendance rows are synced with the group's students. Any exception is shown
    ''' and sets Cancelar, which stops the save.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Try
            Dim rm = CType(Me.apCL.DataContext, gruporefuerzo)
            ' Id 0 marks classes not yet in the database.
            Dim nuevasClases = rm.clasesrefuerzo.Where(Function(x) x.idClaseRefuerzo = 0).ToList
            Dim hoy = Now.Date
            ' Classes dated today are allowed; any new class dated earlier cancels the whole save.
            If nuevasClases.Any(Function(x) x.Fecha < hoy) Then Throw New Exception("Alguna de las clases que quiere crear es anterior a hoy")
            ' Each new class takes the group's type and one attendance row per active student,
            ' with times copied from the class and HaFaltado False.
            For Each nc In nuevasClases
                nc.idTipoRefuerzo = rm.idTipo

                For Each ar In rm.alumnosgruporefuerzo.Where(Function(x) x.FechaBaja Is Nothing AndAlso x.alumnos.FechaBaja Is Nothing).ToList
                    Dim nar = New alumnosrefuerzos
                    nc.alumnosrefuerzos.Add(nar)
                    nar.idAlumno = ar.idAlumno
                    If ar.alumnos.MatriculaActual IsNot Nothing Then
                        nar.idMatricula = ar.alumnos.MatriculaActual.idmatricula
                    Else
                        Diagnostics.Debug.Write(ar.idAlumno.ToString)
                    End If

                    nar.alumnos = Me.bd.alumnos.First(Function(X) X.idAlumno = ar.idAlumno)
                    If ar.alumnos.ClaseActual IsNot Nothing Then
                        nar.clases = Me.bd.clases.First(Function(X) X.idClase = ar.alumnos.ClaseActual.idClase)
                    End If
                    nar.HaFaltado = False
                    nar.HoraInicio = nc.HoraInicio
                    nar.HoraFin = nc.HoraFin
                    nar.FechaBaja = ar.FechaBaja
                    nar.idCausaBaja = ar.idCausaBaja
                    If ar.alumnos.MatriculaActual IsNot Nothing Then
                        nar.idMatricula = ar.alumnos.MatriculaActual.idmatricula
                    End If
                Next
            Next

            ' Saved classes dated today or later are synced with the current group list; classes
            ' in the past are left as they are.
            Dim clasesAntiguas = rm.clasesrefuerzo.Where(Function(x) x.idClaseRefuerzo > 0 AndAlso x.Fecha >= hoy).ToList
            ' Cause code used when a student's leaving is inferred rather than recorded on the
            ' group link; the lookup throws if the code is missing.
            Dim idcbr = (From x In Me.bd.enumeraciones Where x.Codigo = "CABACR.DESCONOCIDO").First.idEnumeracion
            For Each cla In clasesAntiguas
                ' Every existing row starts marked; any row still marked after the loop below
                ' belongs to a student no longer in the group.
                For Each ara In cla.alumnosrefuerzos
                    ara.AEliminar = True
                Next
                For Each ar In rm.alumnosgruporefuerzo.ToList
                    ' A student without a row gets a new unmarked one, but only if both the link
                    ' and the student are active.
                    If Not cla.alumnosrefuerzos.Any(Function(x) x.idAlumno = ar.idAlumno) Then
                        If ar.FechaBaja Is Nothing AndAlso ar.alumnos.FechaBaja Is Nothing Then
                            Dim nar = New alumnosrefuerzos
                            cla.alumnosrefuerzos.Add(nar)
                            nar.idAlumno = ar.idAlumno
                            If ar.alumnos.MatriculaActual IsNot Nothing Then
                                nar.idMatricula = ar.alumnos.MatriculaActual.idmatricula
                            Else
                                Diagnostics.Debug.Write(ar.idAlumno.ToString)
                            End If
                            nar.alumnos = Me.bd.alumnos.First(Function(X) X.idAlumno = ar.idAlumno)
                            If ar.alumnos.ClaseActual IsNot Nothing Then
                                nar.clases = Me.bd.clases.First(Function(X) X.idClase = ar.alumnos.ClaseActual.idClase)
                            End If
                            nar.HaFaltado = False
                            nar.HoraInicio = cla.HoraInicio
                            nar.HoraFin = cla.HoraFin
                            If ar.alumnos.MatriculaActual IsNot Nothing Then
                                nar.idMatricula = ar.alumnos.MatriculaActual.idmatricula
                            End If
                            nar.AEliminar = False
                        End If
                    Else
                        ' A student with a row has it unmarked and gets the leaving date and cause
                        ' from the group link. If the link is active but the student record has
                        ' left, the student's date is used with the unknown cause.
                        Dim arc = cla.alumnosrefuerzos.First(Function(x) x.idAlumno = ar.idAlumno)
                        arc.idCausaBaja = ar.idCausaBaja
                        arc.FechaBaja = ar.FechaBaja
                        If arc.FechaBaja Is Nothing AndAlso ar.alumnos.FechaBaja IsNot Nothing Then
                            arc.FechaBaja = ar.alumnos.FechaBaja
                            arc.idCausaBaja = idcbr
                        End If
                        arc.AEliminar = False
                    End If
                Next

                ' Rows still marked are kept and only closed. For example, a class with rows for A
                ' and B whose group now has A and C keeps A, adds C and gives B today's FechaBaja
                ' with the unknown cause.
                Dim listaEliminar = cla.alumnosrefuerzos.Where(Function(x) x.AEliminar).ToList
                For i = listaEliminar.Count - 1 To 0 Step -1
                    listaEliminar(i).FechaBaja = Now
                    listaEliminar(i).idCausaBaja = idcbr
                Next
            Next
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Cancelar = True
        End Try
    End Sub

    ''' <summary>
    ''' A new class row copies times, centre, room, teacher and book from the latest-dated existing
    ''' class; the first class of a group starts blank.
    ''' </summary>
    Private Sub tvRefuerzos_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvRefuerzos.InitNewRow
        Dim rm = CType(Me.apCL.DataContext, gruporefuerzo)
        If rm.clasesrefuerzo.Count > 0 Then
            Dim ultClase = rm.clasesrefuerzo.OrderByDescending(Function(x) x.Fecha).First
            gcRefuerzos.SetCellValue(e.RowHandle, "HoraInicio", ultClase.HoraInicio)
            gcRefuerzos.SetCellValue(e.RowHandle, "HoraFin", ultClase.HoraFin)
            gcRefuerzos.SetCellValue(e.RowHandle, "idCentroAcademico", ultClase.idCentroAcademico)
            gcRefuerzos.SetCellValue(e.RowHandle, "idAula", ultClase.idAula)
            gcRefuerzos.SetCellValue(e.RowHandle, "idProfesor", ultClase.idProfesor)
            gcRefuerzos.SetCellValue(e.RowHandle, "idLibro", ultClase.idLibro)

        End If

    End Sub

    ''' <summary>
    ''' After saving, each class dated today or later is checked with
    ''' ucClaseRefuerzo.CompruebaHorarios. The non-empty results are joined one per line into a
    ''' single warning, and nothing is shown when every check returns an empty string.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, ByVal Cancelar As Boolean) Handles apCL.DespuesGuardar
        Dim rm = CType(Me.apCL.DataContext, gruporefuerzo)
        Dim r As String = ""
        Dim r2 As String = ""
        Dim hoy = Date.Today
        For Each c In rm.clasesrefuerzo.Where(Function(x) x.Fecha >= hoy)
            r = ucClaseRefuerzo.CompruebaHorarios(c, bd)
            If r <> "" Then
                r2 &= r & vbCrLf
            End If
        Next
        If r2 <> "" Then DxMessageBox.Show(r2, "Atención")
    End Sub
End Class
