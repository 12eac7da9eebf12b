' Lists exam preparations in a DevExpress grid for the tsWPF.IApLineas host, and offers actions
' that send emails and SMS for them. The host hands over ApLineas through EstableceApLin and gets
' the entity context through ObtieneContexto. That method is the only place bd is assigned, and
' loading, permissions and sending all use bd. EstableceDataContext loads the rows and fills htA
' with a student count per preparation, which the unbound "numeroalumnos" column reads. Opening a
' row and Nuevo both go through Comun.AbrirUcCL with ucPreparacionExamen; an id edits an existing
' record and Nothing opens an empty one.
Imports System.Windows
Imports System.Windows.Controls
Imports bdGarlaVan

Partial Public Class ucPreparacionesExamenes
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Entity context replaced on every ObtieneContexto call and shared by loading, permission
    ''' lookup and the send actions.
    ''' </summary>
    Dim bd As calnoriaEntities
    ''' <summary>
    ''' Maps idPreparacionExamen to the number of its alumnospreparacionesexamenes rows. It is
    ''' rebuilt on each load so the unbound column matches the current list.
    ''' </summary>
    Dim htA As New Hashtable
    Private WithEvents ApLineas As tsWPF.ApLineas

    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Preparaciones Exámenes"
        End Get
    End Property

    Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
        ' Opens the clicked row.
        Dim idPreparacion As Integer = CType(Celda.RowData.Row, preparacionesexamenes).idPreparacionExamen

        Dim uc As New ucPreparacionExamen
        Dim Wi As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, Wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, ApLineas.OtrosParametros, idPreparacion, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            Dim Lista As New List(Of tsWPF.Accion)
            ' These idAccion values must match the Case branches in ApLineas_EjecutarAccion, and
            ' the first one is preselected.
            Lista.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "ENVIAR CORREOS PREDETERMINADOS A PROFESORES Y ALUMNOS Y SMS A ALUMNOS"})
            Lista.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "ENVIAR CORREO DE LA PREPARACION A LOS PROFESORES"})
            ApLineas.ContenedorL.cbAcciones.ItemsSource = Lista
            ApLineas.ContenedorL.beAcciones.EditValue = Lista.First.idAccion
            ApLineas.ContenedorL.beAcciones.EditWidth = 520

            ' Today is taken from the database server clock, truncated to the date, so the date
            ' filter uses the server's day rather than the client's.
            Dim hoy As Date = Comun.AhoraMysql(bd).Date

            Dim Preparaciones As List(Of preparacionesexamenes)
            ' Every branch orders by Fecha, then HoraInicio, newest first, and eager-loads the
            ' related rows. Unless "include all" is checked, a row is kept only if it has no
            ' Fecha, or if Fecha or FechaExamen is today or later. For example, Fecha yesterday
            ' and FechaExamen tomorrow is kept. The If(..., False) turns a null comparison into
            ' False, so Fecha yesterday with a null FechaExamen is dropped.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    If cbIncluirTodas.IsChecked Then
                        Preparaciones = bd.preparacionesexamenes.OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    Else
                        Preparaciones = bd.preparacionesexamenes _
                            .Where(Function(c) If(c.Fecha.HasValue = False OrElse (c.Fecha >= hoy Or c.FechaExamen >= hoy), False)) _
                            .OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    End If

                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If cbIncluirTodas.IsChecked Then
                        ' Only this professor's preparations; rows whose idProfesor is null
                        ' compare as Nothing and are excluded by the If(..., False).
                        Preparaciones = bd.preparacionesexamenes _
                        .Where(Function(c) If(c.idProfesor = Comun.idProfesor, False)).OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    Else
                        Preparaciones = bd.preparacionesexamenes _
                            .Where(Function(c) If((c.Fecha.HasValue = False OrElse (c.Fecha >= hoy Or c.FechaExamen >= hoy)) And c.idProfesor = Comun.idProfesor, False)) _
                            .OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    End If

                Case Else
                    If cbIncluirTodas.IsChecked Then
                        ' Preparations belonging to any of the user's centres in Comun.idCentros,
                        ' or taught by the user.
                        Preparaciones = bd.preparacionesexamenes _
                        .Where(Function(c) If(Comun.idCentros.Contains(c.idCentroAcademico) Or c.idProfesor = Comun.idProfesor, False)).OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    Else
                        Preparaciones = bd.preparacionesexamenes _
                            .Where(Function(c) If((c.Fecha.HasValue = False OrElse (c.Fecha >= hoy Or c.FechaExamen >= hoy)) And (Comun.idCentros.Contains(c.idCentroAcademico) Or c.idProfesor = Comun.idProfesor), False)) _
                            .OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).Include("alumnospreparacionesexamenes").Include("profesores").Include("centrosacademicos").Include("aulas").ToList
                    End If

            End Select

            htA = New Hashtable
            ' Counts come from the collection already loaded by
            ' Include("alumnospreparacionesexamenes").
            For Each c As preparacionesexamenes In Preparaciones.ToList
                Dim n As Integer = c.alumnospreparacionesexamenes.Count
                htA.Add(c.idPreparacionExamen, n)
            Next

            ' DataContext is ByRef, so the caller's variable also receives the list.
            ' ObtieneClasesSeleccionadas later reads the same list back through gc.ItemsSource.
            DataContext = Preparaciones
            gc.ItemsSource = Preparaciones
        Catch ex As Exception
            ' On failure the message is shown and the grid keeps whatever source it had before.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "preparacionesexamenes"
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Dim uc As New ucPreparacionExamen
        Dim Wi As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, Wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        Me.ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        ' Opens a new context on the first database of the connection data and keeps it in bd for
        ' the rest of the control's calls.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        ' Permissions are looked up under the "AP.PEDAGOGIA" key for the user in ApLineas.dsc.
        Return Comun.ObtienePermisos(bd, "AP.PEDAGOGIA", ApLineas.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Supplies the unbound "numeroalumnos" column from htA, keyed by the row's
    ''' idPreparacionExamen. A preparation missing from htA gets Nothing from the Hashtable indexer,
    ''' and any exception sets the cell to 0.
    ''' </summary>
    Private Sub gc_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData
        If e.IsGetData Then
            Dim fieldName As String = e.Column.FieldName.ToLower()
            Select Case fieldName
                Case "numeroalumnos"
                    Try
                        Dim idPreparacionExamen As Integer? = e.GetListSourceFieldValue("idPreparacionExamen")
                        If idPreparacionExamen.HasValue Then
                            e.Value = htA(idPreparacionExamen)
                        End If
                    Catch ex As Exception
                        e.Value = 0
                        Debug.WriteLine(ex.Message)
                    End Try
            End Select
        End If
    End Sub

    Public Sub New()
        InitializeComponent()

        ' The view's Tag holds a command wired to Seleccionar, so it runs with whichever cell
        ' executes the command.
        gc.View.Tag = New DevExpress.Mvvm.DelegateCommand(Of Object)(AddressOf Seleccionar)
    End Sub

    ''' <summary>
    ''' Only the "profesor" column reacts; it opens the teacher control for the row's idProfesor.
    ''' Other columns do nothing.
    ''' </summary>
    Private Sub Seleccionar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData)
        Dim fieldName As String = Celda.Column.FieldName.ToLower()

        Select Case fieldName
            Case "profesor"
                Dim uc As New ucProfesor
                Dim c As preparacionesexamenes = Celda.RowData.Row
                Dim Wi As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, Wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, ApLineas.OtrosParametros, c.idProfesor, True)
        End Select

    End Sub

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "idPreparacionExamen"
    End Function

    ''' <summary>
    ''' Builds a list of ids from either the checked rows (selection mode) or the rows visible in
    ''' the grid. It then re-queries bd for those ids, so the result holds entities from the context
    ''' rather than the grid's objects.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of bdGarlaVan.preparacionesexamenes)
        Dim Lista1, Lista2 As List(Of bdGarlaVan.preparacionesexamenes)

        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Lista1 = gc.DataContext
            If Lista1.Count = 0 Then
                Throw New Exception("Marque primero las clases que quiere imprimir (Columna Seleccionar)")
            End If
            ' For example, if rows 5, 8 and 9 are loaded and only 8 is checked, LDatosI is {8}.
            Dim LDatosI As List(Of Integer) = (From c As preparacionesexamenes In Lista1.ToList Where ApLineas.ElementosSeleccionados.GetIsSelected(c.idPreparacionExamen)).Select(Function(x) x.idPreparacionExamen).ToList

            Lista2 = bd.preparacionesexamenes.Where(Function(c) LDatosI.Contains(c.idPreparacionExamen)).ToList
            Return Lista2
        Else
            Dim LDatosI As New List(Of Integer)
            ' Walks visible indexes and skips group header rows. Children of collapsed groups are
            ' not visible and are left out, which is what the error message below tells the user.
            For n As Integer = 0 To gc.VisibleRowCount - 1
                Dim RowHandle As Integer = gc.GetRowHandleByVisibleIndex(n)
                If gc.IsGroupRowHandle(RowHandle) = False Then
                    Dim c As preparacionesexamenes = gc.GetRow(RowHandle)
                    LDatosI.Add(c.idPreparacionExamen)
                End If
            Next

            If LDatosI.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If
            Lista2 = bd.preparacionesexamenes.Where(Function(c) LDatosI.Contains(c.idPreparacionExamen)).ToList
            Return Lista2
        End If
    End Function

    ''' <summary>
    ''' Toggling "include all" reloads the list with the other date filter.
    ''' </summary>
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(Me.DataContext)
    End Sub

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Try
            Select Case idAccion
                ' Sends the professor's Excel email, the student emails and the student SMS for
                ' each class, adding up the counts each send returns. Nothing is sent if any class
                ' has a Fecha before the local machine's date. A null Fecha yields False and does
                ' not block.
                Case 1
                    Dim Lista As List(Of preparacionesexamenes) = ObtieneClasesSeleccionadas()
                    Dim hoy = Now.Date
                    If Lista.Any(Function(c) If(c.Fecha < hoy, False)) Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    ' The splash screen stays up while sending; the Catch closes it if an
                    ' exception occurs before the normal Close.
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Enviado Mensajes y SMS ...")
                    Dim CorreosEnviador As Integer = 0
                    Dim SMSEnviados As Integer = 0
                    For Each clase In Lista
                        CorreosEnviador = CorreosEnviador + ucPreparacionExamen.EnviaExcelAProfesor(bd, clase, False)
                        CorreosEnviador = CorreosEnviador + ucPreparacionExamen.EnviaCorreosPreparacionExamenAAlumnos(bd, clase, False)
                        SMSEnviados = SMSEnviados + ucPreparacionExamen.EnviaMensajesPreparacionExamenAAlumnos(bd, clase, False)
                    Next
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                    DevExpress.Xpf.Core.DXMessageBox.Show("Se han enviado " & CorreosEnviador.ToString & " correos y " & SMSEnviados.ToString & " SMS.", "Atención")
                Case 2
                    ' Same date check as action 1, but only the professor emails are sent.
                    Dim Lista As List(Of preparacionesexamenes) = ObtieneClasesSeleccionadas()
                    Dim hoy = Now.Date
                    If Lista.Any(Function(c) If(c.Fecha < hoy, False)) Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No se puede enviar correos de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    DevExpress.Xpf.Core.DXSplashScreen.Show(Of tsWPF.SplashScreenJalberen)()
                    DevExpress.Xpf.Core.DXSplashScreen.SetState("Enviado Correos")
                    Dim CorreosEnviador As Integer = 0
                    For Each clase In Lista
                        CorreosEnviador = CorreosEnviador + ucPreparacionExamen.EnviaExcelAProfesor(bd, clase, False)
                    Next
                    DevExpress.Xpf.Core.DXSplashScreen.Close()
                    DevExpress.Xpf.Core.DXMessageBox.Show("Se han enviado " & CorreosEnviador.ToString & " correos.", "Atención")
            End Select
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' In selection mode, returns the checked rows from the grid's source and throws if none are
    ''' checked. Otherwise, returns a one-item list with the grid's current row.
    ''' </summary>
    Private Function ObtieneClasesSeleccionadas() As List(Of preparacionesexamenes)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim LDC As List(Of preparacionesexamenes) = gc.ItemsSource
            Dim DCS As List(Of preparacionesexamenes) = (From c As preparacionesexamenes In LDC Where ApLineas.ElementosSeleccionados.GetIsSelected(c.idPreparacionExamen)).ToList
            If DCS.Count = 0 Then
                Throw New Exception("Marque primero las clases (Columna Seleccionar)")
            Else
                Return DCS
            End If
        End If
        Dim Row As preparacionesexamenes = gc.CurrentItem
        Dim LP As New List(Of preparacionesexamenes)
        LP.Add(Row)
        Return LP
    End Function

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        ' When the host raises Cargado, widens the action editor; EstableceDataContext sets the
        ' width to 520 on each load.
        ApLineas.ContenedorL.beAcciones.EditWidth = 530
    End Sub
End Class
