' Lists student absences in a date range, merged from three sources: ordinary-class absences,
' reinforcement-session absences and exam-preparation absences. They become one date-sorted list
' of FaltaAsistencia rows shown in grid gc. The host must call EstableceApLin and ObtieneContexto,
' which creates the shared context bd, before EstableceDataContext sets default dates and runs the
' first load. After that, each date change reloads the list, and link cells open the related
' student or session form. The email and message buttons send to the students behind either the
' marked rows or every visible row.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.ComponentModel
Imports bdGarlaVan
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF
Imports tsWPF.Comun
Imports System.Data.Objects
Imports System.Data.Entity
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Public Class ucFaltasAsistenciaEF
    Implements IApLineas
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Faltas de Asistencias"
        End Get
    End Property
    ''' <summary>
    ''' Stays False until EstableceDataContext runs, and ObtieneFaltas returns at once while it is
    ''' False.
    ''' </summary>
    Private datacontextestablecido As Boolean
    ''' <summary>
    ''' Entity context assigned by ObtieneContexto; queries, template lookup, permissions and
    ''' sending all use this one instance.
    ''' </summary>
    Private bd As calnoriaEntities

#Region "enlazar"
    Private WithEvents ApLineas As tsWPF.ApLineas
    ''' <summary>
    ''' Runs when a link cell is clicked. The lowercased field name of the column picks the form
    ''' that Comun.AbrirUcCL opens in the main window's document group. The student column opens
    ''' ucAlumno for the row's idAlumno.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Try
            Dim fi As FaltaAsistencia = Celda.RowData.Row
            Select Case Celda.Column.FieldName.ToLower
                Case "alumno.nombrecompleto"
                    Dim uc As New ucAlumno
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(uc, w.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros, fi.Alumno.idAlumno)

                ' Opens the session behind the row. Tipo is compared in lower case, so
                ' "Preparación de Examen" matches "preparación de examen". A row with no
                ' idRelacionado does nothing.
                Case "fecha"
                    If fi.idRelacionado IsNot Nothing Then
                        Select Case fi.Tipo.ToLower
                            Case "clase ordinaria"
                                Dim uc As New ucClase
                                Dim w As dxwInicio = Window.GetWindow(Me)
                                Comun.AbrirUcCL(uc, w.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros, fi.idRelacionado)
                            Case "clase refuerzo"
                                Dim uc As New ucClaseRefuerzo
                                Dim w As dxwInicio = Window.GetWindow(Me)
                                Comun.AbrirUcCL(uc, w.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros, fi.idRelacionado)
                            Case "preparación de examen"
                                Dim uc As New ucPreparacionExamen
                                Dim w As dxwInicio = Window.GetWindow(Me)
                                Comun.AbrirUcCL(uc, w.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros, fi.idRelacionado)
                        End Select
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        ' The default range runs from one month before the time returned by Comun.AhoraMysql up to
        ' that time. It only fills editors that are still empty, so a range the user chose is
        ' kept.
        Dim a = Comun.AhoraMysql(bd)
        If teFechaInicial.EditValue Is Nothing Then teFechaInicial.EditValue = a.AddMonths(-1)
        If teFechaFinal.EditValue Is Nothing Then teFechaFinal.EditValue = a
        ' Set after the defaults above, so the EditValueChanged events they raise reach the guard
        ' in ObtieneFaltas and return. The data then loads once, in the call below.
        datacontextestablecido = True
        ' Only templates under these two codes are offered; cbPlantilla's value is passed on when
        ' sending email.
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
        ObtieneFaltas(BackGround)
    End Sub

    Private Sub ObtieneFaltas(Background As Boolean)
        If Not datacontextestablecido Then Exit Sub
        Try
            ' A background load shows no splash screen. Both the success path and the Catch close
            ' any active splash.
            If Not Background Then
                If Not DXSplashScreen.IsActive Then DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                DXSplashScreen.SetState("Obteniendo Faltas Asistencia ...")
            End If
            ' Both bounds are cut to midnight with .Date, and all three queries compare them
            ' inclusively.
            Dim fi As Date = DirectCast(teFechaInicial.EditValue, Date).Date
            Dim ff As Date = DirectCast(teFechaFinal.EditValue, Date).Date

            ' Only rows with HaFaltado = True are read. The Include loads the class, so
            ' DescripcionDetallada and idClase are available without further queries.
            Dim faltasAsistencia As List(Of faltasasistencias) = bd.faltasasistencias _
            .Where(Function(x) x.Fecha >= fi And x.Fecha <= ff And x.HaFaltado = True) _
            .Include(Function(x) x.alumnosclases.clases).ToList()

            ' Reinforcement and exam-preparation absences are filtered on the session's date, not
            ' on a date of their own.
            Dim faltasRefuerzo As List(Of alumnosrefuerzos) = bd.alumnosrefuerzos _
            .Where(Function(x) x.clasesrefuerzo.Fecha >= fi And x.clasesrefuerzo.Fecha <= ff And x.HaFaltado) _
            .Include(Function(x) x.clasesrefuerzo) _
            .Include(Function(x) x.alumnos).ToList()

            Dim faltasPreparacionExamenes As List(Of alumnospreparacionesexamenes) = bd.alumnospreparacionesexamenes _
            .Where(Function(x) x.preparacionesexamenes.Fecha >= fi And x.preparacionesexamenes.Fecha <= ff And x.HaFaltado) _
            .Include(Function(x) x.preparacionesexamenes).ToList()

            Dim l As New List(Of FaltaAsistencia)
            ' Ids run 1, 2, 3… across all three lists in turn. For example, 2 ordinary and 3
            ' reinforcement absences give ids 1–2 and 3–5. The id is the grid key and the
            ' selection key, and it is assigned before sorting.
            Dim id As Integer = 0
            For Each falta In faltasAsistencia
                ' Absences with no alumnosclases link are dropped and use no id.
                If falta.alumnosclases IsNot Nothing Then
                    id += 1
                    Dim fa As New FaltaAsistencia With {
                            .id = id,
                            .Alumno = falta.alumnosclases.alumnos,
                            .ClaseOrdinaria = falta.alumnosclases.clases.DescripcionDetallada,
                            .idRelacionado = falta.alumnosclases.clases.idClase,
                            .Fecha = falta.Fecha.Value,
                            .GrupoRefuerzo = Nothing,
                            .Observaciones = "",
                            .Tipo = "Clase Ordinaria"
                        }
                    l.Add(fa)
                End If
            Next
            For Each faltaRefuerzo In faltasRefuerzo
                id += 1
                ' For reinforcement and exam-preparation rows, the class shown comes from the
                ' student's current class (blank when there is none); idRelacionado is the session
                ' that the "fecha" link opens.
                Dim fa As New FaltaAsistencia With {
                            .id = id,
                            .Alumno = faltaRefuerzo.alumnos,
                            .ClaseOrdinaria = If(faltaRefuerzo.alumnos.ClaseActual Is Nothing, "", faltaRefuerzo.alumnos.ClaseActual.DescripcionDetallada),
                            .idRelacionado = faltaRefuerzo.idClaseRefuerzo,
                            .Fecha = faltaRefuerzo.clasesrefuerzo.Fecha.Value,
                            .GrupoRefuerzo = faltaRefuerzo.clasesrefuerzo.gruporefuerzo,
                            .Observaciones = faltaRefuerzo.clasesrefuerzo.Descripcion,
                            .Tipo = "Clase Refuerzo"
                        }
                l.Add(fa)
            Next
            For Each faltaPreparaciones In faltasPreparacionExamenes
                id += 1
                Dim fa As New FaltaAsistencia With {
                            .id = id,
                            .Alumno = faltaPreparaciones.alumnos,
                            .ClaseOrdinaria = If(faltaPreparaciones.alumnos.ClaseActual Is Nothing, "", faltaPreparaciones.alumnos.ClaseActual.DescripcionDetallada),
                            .idRelacionado = faltaPreparaciones.idPreparacionExamen,
                            .Fecha = faltaPreparaciones.preparacionesexamenes.Fecha.Value,
                            .GrupoRefuerzo = Nothing,
                            .Observaciones = faltaPreparaciones.preparacionesexamenes.TemasAReforzar,
                            .Tipo = "Preparación de Examen"
                        }
                l.Add(fa)
            Next
            ' OrderBy is stable, so rows on the same date keep source order: ordinary, then
            ' reinforcement, then exam preparation.
            l = l.OrderBy(Function(x) x.Fecha).ToList()

            ' DataContext is passed ByRef, so the caller's variable receives the same list that
            ' the grid shows.
            DataContext = l
            gc.ItemsSource = l
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        Catch ex As Exception
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Opens a new ucFactura form in the document group with the host's connection settings.
    ''' </summary>
    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc As New ucFactura
        Dim w As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, w.grupodoc, , ApLineas.dcfg, ApLineas.dcn, , ApLineas.dsc, ApLineas.OtrosParametros)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' Builds a new context on the first database in the connection data and replaces bd with it.
    ''' </summary>
    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0))
        Return bd
    End Function

    ''' <summary>
    ''' Permissions come from the "AP.ADMINISTRATIVOS" entry for the current user, and deletion is
    ''' always turned off. The rows here are built in memory, not read from one table.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim perm = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        perm.Eliminar = False
        Return perm
    End Function
    ''' <summary>
    ''' Matches the sequential id set in ObtieneFaltas.
    ''' </summary>
    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "id"
    End Function

    ''' <summary>
    ''' Each date editor reloads with the splash screen shown; changes made before
    ''' EstableceDataContext are ignored by the guard.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        ObtieneFaltas(False)

    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        ObtieneFaltas(False)
    End Sub

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Try

        Dim l As List(Of alumnos) = ObtieneDataSource()
        ' NothingAVacio turns empty fields into empty strings. Any exception from
        ' ObtieneDataSource, such as having nothing selected, stops the send and shows its
        ' message.
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, l, ApLineas.dsc.idUsuario,, "FACTURAS",, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Try
        Dim l As List(Of alumnos) = ObtieneDataSource()
        ' Uses the same recipient rule as the email button.
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, l, "FACTURAS",, True)
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Function ObtieneDataSource() As List(Of alumnos)
        ' With the select toggle on, students come from marked rows. A student marked on several
        ' absences appears once for each row.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim l As List(Of FaltaAsistencia) = gc.DataContext
            ' Throws when no row is marked.
            If Not l.Any(Function(x) ApLineas.ElementosSeleccionados.GetIsSelected(x.id)) Then Throw New Exception("Marque primero las faltas")
            Dim la = (From x As FaltaAsistencia In l Where ApLineas.ElementosSeleccionados.GetIsSelected(x.id) Select x.Alumno).ToList
            Return la
        Else
            Dim l As New List(Of Integer)
            ' Without the toggle, every visible data row counts and group rows are skipped. Rows
            ' inside collapsed groups are not visible, so they are left out.
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim rowhandle = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(rowhandle) Then
                    Dim fa As FaltaAsistencia = gc.GetRow(rowhandle)
                    l.Add(fa.Alumno.idAlumno)
                End If
            Next
            If l.Count = 0 Then Throw New Exception("No hay seleccionado. Si el listado está agrupado, debe expandir los grupos que desee procesar")
            ' Students are read again from bd by id. Contains matches each student once, even when
            ' the id was collected from several rows.
            Dim la As List(Of alumnos) = (From x As alumnos In bd.alumnos Where (l.Contains(x.idAlumno))).ToList
            Return la
        End If
    End Function
End Class
