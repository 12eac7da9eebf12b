' Lists students in one of three modes and plugs into the host list container through IApLineas.
' ObtieneContexto creates the bd context that every query, permission check and save uses.
' EstableceApLin reads the mode and hooks the Cargado and ImprimirPlantilla events, so both must
' run before Titulo, ObtienePermisos or the events are used. EstableceDataContext fills the course
' combo, whose value change reloads the grid through ObtieneAlumnos. Printing, mail and message
' sending all take their students from ObtieneDataSource, and Guardar saves the notes edited in
' the grid.
Imports System.Data.Entity.Core.EntityClient
Imports System.Net.Configuration
Imports AutoUpdaterDotNET
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.XtraReports.UI
Imports tsWPF

Partial Public Class ucMatriculas
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApLineas

    Private sCurso As String
    ''' <summary>
    ''' Nothing until ObtieneContexto runs; shared by every query, permission check and save in this
    ''' control.
    ''' </summary>
    Private bd As m3academiaEntities

    ''' <summary>
    ''' Wraps one string, so cbCurso gets the same item shape whether it lists course descriptions
    ''' or academic years.
    ''' </summary>
    Public Class CursoAcademico
        Public Property Descripcion As String

    End Class


    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Commits the cell still being edited first, so a note typed but not yet left reaches its
        ' entity before SaveChanges instead of being lost.
        tv.CommitEditing()
        bd.SaveChanges()
    End Sub


#Region "Controles"


#End Region


    Private Sub cbCurso_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCurso.EditValueChanged
        ' Runs for every value change, including the one EstableceDataContext makes when it picks
        ' the first course.
        ObtieneAlumnos()
    End Sub


#Region " INTERFAZ IApLineas "

    Private Property ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Mode of the list, from the menu entry's OPAR tag: "" (students who do not continue),
    ''' "pendientes" (pending enrolment) or "cursoespecifico" (students of one course).
    ''' </summary>
    Private Tipo As String = ""

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            ' Any other OPAR value, including an empty one, gives the "no continúan" title.
            Select Case Tipo
                Case "pendientes" : Return "Alumnos pendientes de matricular"
                Case "cursoespecifico" : Return "Matrículas de un curso"
                Case Else : Return "Alumnos que no continúan"
            End Select
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "alumnos"
        End Get
    End Property

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
        ' Lowercased so the comparisons in Titulo and EstableceDataContext match whatever casing
        ' the tag uses.
        Tipo = tsWPF.Rutinas.Ttagi(ApLineas.OtrosParametros, "OPAR").ToLower
        AddHandler ApLineas.Cargado, AddressOf ApLineas_Cargado
        AddHandler ApLineas.ImprimirPlantilla, AddressOf ApLineas_ImprimirPlantilla
    End Sub

    ''' <summary>
    ''' The enrolment notes are the editable column (Guardar saves them); nothing is created here.
    ''' Each sending tab needs the Otros permission of its kind, as in ucMatriculasEntreFechas.
    ''' </summary>
    Private Sub ApLineas_Cargado()
        gcObservacionesM.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcObservacionesM.ReadOnly = False
        ApLineas.ContenedorL.btNuevo.IsVisible = False
        ' Permissions are read for the current user on each load, and without Otros the tab is
        ' hidden so its send button cannot be reached.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosMensaje, True)
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", ApLineas.dsc.idUsuario).Otros Then tcPestañas.HideTabItem(tiEnviosCorreos, True)
    End Sub

    ''' <summary>
    ''' Prints the template chosen among those ObtieneAlumnos offers, for the students of the rows.
    ''' </summary>
    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer)
        Dim Consulta As System.Data.Objects.ObjectQuery(Of plantillas) = bd.plantillas
        ' OverwriteChanges reloads the template from the database even if the context already
        ' holds it, so changes saved elsewhere are seen.
        Consulta.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        ' First throws if no template has this id.
        Dim pl = Consulta.First(Function(x) x.idPlantilla = idPlantilla)
        ' The "no students" exception from ObtieneDataSource is not caught here and leaves the
        ' handler.
        Dim l = ObtieneDataSource()
        ' A template with any other code prints nothing.
        Select Case pl.enumeraciones.Codigo
            Case "GRUPLA.AV-ALUMNOS"
                Informes.ImprimeInforme(pl, l)
            Case "GRUPLA.ALUMNOS"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(pl, CombinacionCorrespondencia.Utilidades.ObtieneCCAlumnnos(l), False)
        End Select
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Only the first database of the connection data is used, and the context is kept in bd
        ' before being returned.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", ApLineas.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Fills cbCurso: course descriptions for "cursoespecifico", academic years ("2023-2024") for
    ''' the other modes. Setting a new course raises cbCurso_EditValueChanged, which loads the list.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Dim lcur As List(Of CursoAcademico)
        If Tipo = "cursoespecifico" Then
            ' Newest courses first, ordered by start date.
            lcur = (From c In bd.cursos Order By c.FechaInicio Descending Select New CursoAcademico With {.Descripcion = c.Descripcion}).ToList
        Else
            ' Blank years are dropped and duplicates collapsed, then sorted descending as strings,
            ' so "2024-2025" comes before "2023-2024".
            lcur = (From c In bd.cursos Where c.CursoAcademico <> "" Select c.CursoAcademico).Distinct.ToList.OrderByDescending(Function(x) x).Select(Function(x) New CursoAcademico With {.Descripcion = x}).ToList
        End If
        cbCurso.ItemsSource = lcur
        ' With no courses the grid is not loaded and the caller's DataContext is left unchanged.
        If lcur.Count = 0 Then Exit Sub
        ' If the current value is still offered, it does not change, so no EditValueChanged event
        ' fires and the list must be loaded directly.
        If Not lcur.Any(Function(x) x.Descripcion = CStr(cbCurso.EditValue)) Then
            cbCurso.EditValue = lcur.First.Descripcion
        Else
            ObtieneAlumnos()
        End If
        ' Hands back through ByRef the item source that loading set on the grid.
        DataContext = gc.ItemsSource
    End Sub

    ''' <summary>
    ''' Left empty: ApLineas_Cargado hides the Nuevo button.
    ''' </summary>
    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ' The rows are AlumnosUltimaClase: the ticked rows are kept by idAlumno.
        Return "idAlumno"
    End Function

#End Region

#Region " Envíos "

    ''' <summary>
    ''' Students of the ticked rows when the selection column is on, otherwise of every row shown.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of alumnos)
        Dim filas As New List(Of AlumnosUltimaClase)
        ' Goes through visible rows, so grid filters and collapsed groups decide which students
        ' count, and group rows, which hold no data, are skipped.
        For i = 0 To gc.VisibleRowCount - 1
            Dim Fila = gc.GetRowHandleByVisibleIndex(i)
            If Not gc.IsGroupRowHandle(Fila) Then filas.Add(CType(gc.GetRow(Fila), AlumnosUltimaClase))
        Next
        ' Selection is looked up by idAlumno, the key ObtieneCampoIndice gives the host.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then filas = filas.Where(Function(x) ApLineas.ElementosSeleccionados.GetIsSelected(x.idAlumno)).ToList
        If filas.Count = 0 Then Throw New Exception("No hay alumnos. Marque los alumnos (columna Seleccionar) o expanda los grupos que desee")
        Return filas.Select(Function(x) x.Alumno).ToList
    End Function

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' ObtieneDataSource runs while the arguments are evaluated, so its "no students"
            ' exception is shown like any sending error.
            EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, ObtieneDataSource(), ApLineas.dsc.idUsuario, Nothing, "MATRICULAS", Nothing, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
            EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, ObtieneDataSource(), "MATRICULAS", Nothing, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim DocumentoAdjunto As New Microsoft.Win32.OpenFileDialog
        DocumentoAdjunto.CheckPathExists = True
        DocumentoAdjunto.Filter = "Todos los archivos|*.*"
        ' GetValueOrDefault treats a cancelled or closed dialog as no choice and leaves the path
        ' unchanged.
        If DocumentoAdjunto.ShowDialog.GetValueOrDefault Then RutaDocumentoAdjunto.EditValue = DocumentoAdjunto.FileName
    End Sub

#End Region


End Class
