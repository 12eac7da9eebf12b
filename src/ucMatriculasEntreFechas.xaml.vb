' Lists enrollments whose date falls within a chosen range and lets the user act on their
' students: open a record, e-mail them, send them a message or print a template for them. The
' control is driven by a host ApLineas object through IApLineas. The host sets itself with
' EstableceApLin, gets the database context from ObtieneContexto and then calls
' EstableceDataContext, which enables loading. ObtieneMatriculas rebuilds the grid whenever the
' dates or the include-withdrawals box change. ObtieneDataSource turns the grid into a student
' list for the e-mail, message and print actions.
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports GarlaVan.Enumeraciones
Imports System.Data.Entity
Imports bdGarlaVan
Imports DevExpress.Utils
Imports DevExpress.Xpf.LayoutControl
Imports System.Data.Objects
Imports tsl5
Imports DevExpress.Mvvm.Native
Partial Public Class ucMatriculasEntreFechas
    Implements IApLineas


    Private sCurso$ = ""

    ''' <summary>
    ''' Created by ObtieneContexto and used by every query and permission check here, so the host
    ''' must call ObtieneContexto before any of them runs.
    ''' </summary>
    Private bd As calnoriaEntities
    Private Tipo$
    ''' <summary>
    ''' WithEvents lets the Handles clauses for Cargado, Enlazar and ImprimirPlantilla bind to
    ''' whatever host EstableceApLin assigns.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Stays False until EstableceDataContext runs, so ObtieneMatriculas ignores editor change
    ''' events raised before the context is ready.
    ''' </summary>
    Private DatacontextEstablecido As Boolean = False

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Matriculas"
        End Get
    End Property

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' Each tab stays visible only when the user's permission for that code has Otros set.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosMensaje, True)
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosCorreos, True)
        ' Plantillas de los grupos que tratan ApLineas_ImprimirPlantilla y el envío de correos.
        Dim plantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"})
        cbPlantilla.ItemsSource = plantillas
        ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = plantillas
        ' Preselects the first template only when at least one exists, so an empty list leaves the
        ' selector blank.
        If plantillas.Count > 0 Then ApLineas.ContenedorL.bePlantilla.EditValue = plantillas.First.idPlantilla
    End Sub

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Defecto marks the row's default action; otherwise the clicked column's field name
        ' decides the action.
        If Defecto Then
            ' The default action opens the student of the clicked row.
            Dim idAlumno As Integer = Celda.RowData.Row.idAlumno
            Dim uc As New ucAlumno

            Dim Inicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, Inicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idAlumno, True)
        Else
            ' Field names are lowercased before matching, so the Case strings must stay in lower
            ' case.
            Select Case CType(Celda, GridColumnData).Column.FieldName.ToLower
                Case "alumnos.email1"
                    ' An empty e-mail cell does nothing.
                    If CType(Celda, EditGridCellData).Value Is Nothing Then Exit Select
                    Dim sWebSite$ = "mailto:" & CType(Celda, EditGridCellData).Value.ToString
                    ' Errors from launching the mailto link, such as having no mail handler, are
                    ' discarded silently.
                    Try
                        System.Diagnostics.Process.Start(sWebSite)
                    Catch

                    End Try
                Case "alumnos.nombrecompletomayusculas"
                    Dim a = CType(Celda, GridCellData).RowData.Row
                    Dim uc As New ucAlumno
                    Dim Inicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(uc, Inicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, a.idAlumno, True)
                Case "alumnos.claseactual.descripciondetallada"
                    Dim m = CType(CType(Celda, GridCellData).RowData.Row, matriculas)
                    Dim c = m.alumnos.ClaseActual
                    ' A student with no current class opens nothing.
                    If c Is Nothing Then Return
                    Dim uc As New ucClase
                    Dim Inicio As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(uc, Inicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, c.idClase, True)
            End Select
        End If
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        'Establece el DataContext de la ventana
        If teFechaAltaInicial.EditValue Is Nothing Then teFechaAltaInicial.EditValue = Now.Date.AddMonths(-1)
        ' Blank dates default to a range from one month before today up to today. Assigning them
        ' raises EditValueChanged, but ObtieneMatriculas returns early because the flag is still
        ' False, so the grid loads only once, at the call below.
        If teFechaAltaFinal.EditValue Is Nothing Then teFechaAltaFinal.EditValue = Now.Date
        DatacontextEstablecido = True
        ObtieneMatriculas()
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get

            Return "matriculas"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        'Establece el ApLineas padre
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        ' The context is opened on the first database in the connection data and replaces any
        ' previous one.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", ApLineas.dsc.idUsuario)
    End Function

    Private Sub cbIncluirBajas_Cambiado(sender As Object, e As RoutedEventArgs)
        ObtieneMatriculas()
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' Matches the key used to look up ticked rows in ObtieneDataSource.
        Return "idmatricula"
    End Function

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim l = ObtieneDataSource()
        ' Errors raised here, including the one ObtieneDataSource raises when nothing is ticked,
        ' are shown to the user instead of propagating.
        EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, l, ApLineas.dsc.idUsuario, Nothing, "MATRICULAS", Nothing, True)

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Function ObtieneDataSource() As List(Of alumnos)
        Dim l1 As List(Of matriculas)

        ' With the selection toggle on, only ticked rows count. Otherwise every visible data row
        ' counts.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            'Obtiene las personas sleccionadas
            l1 = gc.ItemsSource
            ' It throws when no row is ticked.
            If Not l1.Any(Function(m) ApLineas.ElementosSeleccionados.GetIsSelected(m.idmatricula)) Then Throw New Exception("Marque primero los alumnos que quiere imprimir (Columna Seleccionar)")
            ' Ticked state is keyed by idmatricula, so the ids are collected and the enrollments
            ' are reread from bd before their students are taken.
            Dim sl = l1.Where(Function(m) ApLineas.ElementosSeleccionados.GetIsSelected(m.idmatricula)).Select(Function(m) m.idmatricula).ToList
            Dim l = bd.matriculas.Where(Function(m) sl.Contains(m.idmatricula)).ToList
            ' Gives one student per selected enrollment, so a student with two ticked enrollments
            ' appears twice.
            Dim l2 As List(Of alumnos) = l.Select(Function(m) m.alumnos).ToList
            Return l2
        Else
            Dim idAlumnos As New List(Of Integer)
            Dim Matricula As matriculas
            Dim Fila As Integer
            ' Walks visible indexes only, so rows inside collapsed groups are left out. The check
            ' below skips group header rows.
            For i = 0 To gc.VisibleRowCount - 1
                Fila = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(Fila) Then
                    Matricula = CType(gc.GetRow(Fila), matriculas)
                    idAlumnos.Add(Matricula.idAlumno)
                End If
            Next

            If idAlumnos.Count = 0 Then Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            ' Querying by id collapses repeats, so a student with several visible enrollments is
            ' returned once.
            Dim l2 = bd.alumnos.Where(Function(a) idAlumnos.Contains(a.idAlumno)).ToList
            Return l2
        End If


    End Function

    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim DocumentoAdjunto As New Microsoft.Win32.OpenFileDialog
        DocumentoAdjunto.CheckPathExists = True
        DocumentoAdjunto.Filter = "Todos los archivos|*.*"
        Dim Resultado = DocumentoAdjunto.ShowDialog
        ' A cancelled dialog leaves the attachment path unchanged.
        If Resultado.GetValueOrDefault Then RutaDocumentoAdjunto.EditValue = DocumentoAdjunto.FileName
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim l = ObtieneDataSource()
        EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, l, "MATRICULAS", Nothing, True)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        'Imprime las plantillas
        Dim Consulta As ObjectQuery(Of plantillas) = bd.plantillas
        ' OverwriteChanges makes the template row reload from the database rather than reuse a
        ' copy the context already holds. First throws if no template has the id.
        Consulta.MergeOption = MergeOption.OverwriteChanges
        Dim pl = Consulta.First(Function(x) x.idPlantilla = idPlantilla)
        Dim TipoPlantilla = pl.enumeraciones.Codigo

        Dim l = ObtieneDataSource()
        ' Report templates and mail-merge templates take different print paths. A template of any
        ' other group prints nothing, although the student list has already been built.
        Select Case TipoPlantilla
            Case "GRUPLA.AV-ALUMNOS"
                Informes.ImprimeInforme(pl, l)

            Case "GRUPLA.ALUMNOS"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(pl, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(l), False)
        End Select
    End Sub


    Private Sub ObtieneMatriculas()
        'Obtiene todos los datos
        If Not DatacontextEstablecido Then Return
        Try
            Dim fta As Date? = teFechaAltaInicial.EditValue
            Dim ft As Date? = teFechaAltaFinal.EditValue

            Dim l As IQueryable(Of matriculas)
            ' The base query depends on the filtering mode in Comun: all enrollments, those whose
            ' student's academic centre is in idCentros, or those with a class taught by
            ' idProfesor.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    l = From m In bd.matriculas
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                    l = bd.matriculas.Where(Function(m) idCentros.Contains(m.alumnos.idCentroAcademico))

                Case Else
                    l = bd.matriculas.Where(Function(m) m.alumnosclases.Any(Function(x) x.clases.idProfesor.HasValue AndAlso x.clases.idProfesor = idProfesor))
            End Select

            ' Each date bound is applied only when set, so a blank editor leaves that end of the
            ' range open.
            If fta.HasValue Then l = l.Where(Function(x) x.Fecha >= fta)
            If ft.HasValue Then l = l.Where(Function(x) x.Fecha <= ft)
            ' Unless withdrawals are included, only enrollments with no FechaBaja are kept.
            If Not cbIncluirBajas.IsChecked Then
                l = l.Where(Function(x) x.FechaBaja Is Nothing)
            End If

            ' The Include paths load students with their centres, courses and class links in the
            ' same query. The two RellenaPropiedadesSL calls then run on those loaded students and
            ' classes.
            Dim Lista As List(Of matriculas) = l.Include("alumnos.centrosacademicos").Include("cursos").Include("alumnosclases.clases").ToList
            alumnos.RellenaPropiedadesSL(Lista.Select(Function(x) x.alumnos).ToList)
            clases.RellenaPropiedadesSL(Lista.SelectMany(Function(x) x.alumnosclases).Select(Function(y) y.clases).ToList)
            ' Both the DataContext and the grid source receive the same list. ObtieneDataSource
            ' casts the grid source back to List(Of matriculas).
            Me.DataContext = Lista
            gc.ItemsSource = Lista
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    Private Sub teFechaAltaFinal_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaAltaFinal.EditValueChanged
        ' Changing either date reloads the list at once.
        ObtieneMatriculas()
    End Sub


    Private Sub teFechaAltaInicial_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles teFechaAltaInicial.EditValueChanged
        ObtieneMatriculas()
    End Sub


End Class
