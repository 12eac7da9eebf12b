' Manages the list of document templates shown in a grid, for a host screen that drives it through
' the IApCabLin interface. The host calls ObtieneContexto first to open the shared entity context
' bd, and EstableceApCabLin to give the control apCL; permissions, loading, saving and copying all
' use both. ObtieneDataContext fills the group and permission pickers and binds the templates
' through a BindingList whose added rows are attached to bd. Editing opens one of two designers by
' the template's group code: a rich-text mail-merge editor for Word-style templates or a report
' designer for "GRUPLA.AV-" groups. Each designer writes the result back to the template's file
' record in bd.
Imports GarlaVan.CombinacionCorrespondencia
Imports bdGarlaVan
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Data.Objects
Imports tsWPF
Imports DevExpress.Xpf.RichEdit
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner

Public Class ucPlantillas
    Implements IApCabLin

    ''' <summary>
    ''' Entity context shared by every method here; it stays Nothing until the host calls
    ''' ObtieneContexto, so any earlier call that touches it fails.
    ''' </summary>
    Private bd As calnoriaEntities

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            ' An empty key field name is returned, so the host is given no index column for this
            ' screen.
            Return ""
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        ' apCL is declared WithEvents, so this assignment also hooks the host's Cargado and
        ' AntesGuardar events to the handlers below.
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Pide confirmación si cambia el grupo
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gcGrupo_Validate(sender As Object, e As DevExpress.Xpf.Grid.GridCellValidationEventArgs)
        ' A cell with no previous value is a group being set for the first time, so no
        ' confirmation is asked.
        If e.CellValue IsNot Nothing Then
            If e.Value <> e.CellValue Then
                Dim result As MessageBoxResult = DevExpress.Xpf.Core.DXMessageBox.Show("Si cambia el grupo de la plantilla deberá crearla de nuevo. ¿Desea realmente Cambiarla?", "Atención", MessageBoxButton.YesNo)
                If result = MessageBoxResult.No Then
                    ' Marking the cell invalid rejects the new value when the user answers No.
                    e.IsValid = False
                    Exit Sub
                End If
            End If
        End If
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "plantillas"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a context on the first database listed for the client, stores it in bd for the
        ' rest of the control and hands the same instance to the host.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the fixed key "AP.PLANTILLAS" for the user in the host's
        ' connection data, which needs both bd and apCL to be set.
        Return Comun.ObtienePermisos(bd, "AP.PLANTILLAS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Plantillas"
    End Function

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Plantillas"
        End Get
    End Property
    ''' <summary>
    ''' Host container set by EstableceApCabLin; its events drive the handlers below and its Guardar
    ''' call is used before each file save.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' New rows are entered through the grid's new-item row, so the host's New button and state
        ' selector are hidden for this screen.
        CType(apCL.ContenedorCL.btNuevo, DevExpress.Xpf.Bars.BarItem).IsVisible = False
        CType(apCL.ContenedorCL.siEstado, DevExpress.Xpf.Bars.BarItem).IsVisible = False
        Dim mi As New MenuItem With {.Header = "Copiar Plantilla"}
        AddHandler mi.Click, AddressOf CopiarPlantilla
        ' Adds a "Copiar Plantilla" entry to the grid's own context menu, wired to
        ' CopiarPlantilla.
        CType(gc.ContextMenu, ContextMenu).Items.Add(mi)
    End Sub


    ''' <summary>
    ''' Inicializa la fila marcando como no ocultar y no listado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tvPlantillas_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
        ' Both flags start as False so a new template is neither hidden nor a list-type template
        ' unless the user changes them.
        gc.SetCellValue(e.RowHandle, "Oculta", False)
        gc.SetCellValue(e.RowHandle, "TipoListado", False)
    End Sub

    Private Sub gc_AntesEliminar(gc As tsWPF.tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesEliminar

    End Sub

    ''' <summary>
    ''' Template being edited; Guardar and the report designer's save handler both write into it, so
    ''' it must be set before a designer opens.
    ''' </summary>
    Dim PlantillaActual As bdGarlaVan.plantillas
    Private Sub btEditar_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim Plantilla As bdGarlaVan.plantillas
            ' On the new-item row the object is read from that row first and the edit committed
            ' afterwards; on other rows the edit is committed first and the focused object read
            ' after it.
            If gc.View.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle Then
                Plantilla = CType(gc.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle), plantillas)
                gc.View.CommitEditing(True, False)
            Else
                gc.View.CommitEditing(True, False)
                Plantilla = CType(gc.GetFocusedRow(), bdGarlaVan.plantillas)
            End If
            ' A template can't be edited without a group, since the group decides which designer
            ' opens and where the result is written.
            If Plantilla.idGrupo Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("La columna Grupo de plantilla es obligatoria", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Else
                EditarPlantilla(Plantilla)
            End If
        Catch ex As Exception
            ' Any failure while opening the designer, including the one EditarPlantilla rethrows
            ' after showing its message, ends here and is only written to debug output.
            Debug.Write(ex.Message)
        End Try

    End Sub

    Private Sub EditarPlantilla(Plantilla As bdGarlaVan.plantillas)
        Try
            ' Stored before any designer opens, because the designer's save callback finds the
            ' template only through this field.
            PlantillaActual = Plantilla
            ' A group chosen in the grid is known by its id until the row is saved: the group follows it.
            If Plantilla.enumeraciones Is Nothing OrElse Plantilla.enumeraciones.idEnumeracion <> Plantilla.idGrupo Then
                Dim idGrupo As Integer = Plantilla.idGrupo
                ' First throws if no enumeration has that id, which EditarPlantilla's handler then
                ' shows and rethrows.
                Plantilla.enumeraciones = bd.enumeraciones.First(Function(x) x.idEnumeracion = idGrupo)
            End If
            ' Eight rich-text groups open dxwEditor: with the stored bytes when a file exists, or
            ' empty otherwise, with Guardar as the save callback and the loader matching the
            ' group's mail-merge type; any other code goes to the report designer.
            Select Case Plantilla.enumeraciones.Codigo
                Case "GRUPLA.INFORMESACADEMICOS", "GRUPLA.ALUMNOS"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeAlumnos, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeAlumnos, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.MATRICULAS"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeMatriculas, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeMatriculas, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.FAMILIAS"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeFamilia, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeFamilia, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.CLASES"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeClases, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeClases, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.CALIFICACIONES"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeCalificaciones, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeCalificaciones, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.RECIBOS"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeRecibos, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeRecibos, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.FACTURAS"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergefacturas, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergefacturas, False)
                    End If
                    ded.ShowDialog()
                Case "GRUPLA.ALBARANES"
                    Dim ded As dxwEditor
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        ded = New dxwEditor(Nothing, AddressOf Guardar, AddressOf CargarDatosMailMergeAlbaranes, False)
                    Else
                        ded = New dxwEditor(New MemoryStream(Plantilla.ficheros.Fichero), AddressOf Guardar, AddressOf CargarDatosMailMergeAlbaranes, False)
                    End If
                    ded.ShowDialog()
                Case Else
                    ' Report groups use a new designer form each time; mdiController is set here
                    ' before the panel event is hooked, since that handler reads the field.
                    Dim designForm As New XRDesignForm()
                    mdiController = designForm.DesignMdiController
                    AddHandler mdiController.DesignPanelLoaded, AddressOf mdiController_DesignPanelLoaded
                    Dim tsl5Report As XtraReport
                    ' With no stored file, a blank report class is chosen by group code; for
                    ' example "GRUPLA.AV-RECIBOS" opens PlantillaRecibos, and a code missing from
                    ' this list throws "Grupo no valido".
                    If Plantilla.idFichero Is Nothing OrElse Plantilla.ficheros.Fichero Is Nothing Then
                        Select Case Plantilla.enumeraciones.Codigo
                            Case "GRUPLA.AV-ALUMNOS"
                                tsl5Report = New PlantillaAlumnos
                            Case "GRUPLA.AV-FACTURAS"
                                tsl5Report = New Plantillafacturas
                            Case "GRUPLA.AV-RECIBOS"
                                tsl5Report = New PlantillaRecibos
                            Case "GRUPLA.AV-PROFESORES"
                                tsl5Report = New PlantillaProfesores
                            Case "GRUPLA.AV-CLASES"
                                tsl5Report = New PlantillaClase
                            Case "GRUPLA.AV-PREPARACIONEXAMEN"
                                tsl5Report = New PlantillaPreparacionExamen
                            Case "GRUPLA.AV-GRUPOALUMNOS"
                                tsl5Report = New PlantillaGrupoAlumnos
                            Case "GRUPLA.AV-ALUMNOSDEGRUPOS"
                                tsl5Report = New PlantillaAlumnosDeGrupos
                            Case "GRUPLA.AV-LIBROS"
                                tsl5Report = New PlantillaLibro
                            Case "GRUPLA.AV-UNIDADES"
                                tsl5Report = New PlantillaAlumnoUnidad
                            Case "GRUPLA.AV-CALIFICACIONESPER"
                                tsl5Report = New PlantillaEvaluacionPersonalizada
                            Case Else
                                Throw New Exception("Grupo no valido")
                        End Select
                    Else
                        ' Stored report layouts are read back as UTF-8 text, written into a fresh
                        ' memory stream and loaded from it; the Using block disposes the writer
                        ' and stream once the report is built.
                        Dim s = System.Text.Encoding.UTF8.GetString(Plantilla.ficheros.Fichero)

                        ' create a reader&writer for a MemoryStream
                        Using writer As New StreamWriter(New MemoryStream())

                            ' write the string into the stream
                            writer.Write(s)
                            writer.Flush()

                            ' load the XtraReport object from the stream
                            tsl5Report = XtraReport.FromStream(writer.BaseStream, True)
                        End Using
                    End If
                    ' The template's description is shown as the report's name and also kept in
                    ' Tag.
                    tsl5Report.DisplayName = Plantilla.Descripcion
                    tsl5Report.Tag = Plantilla.Descripcion
                    mdiController.OpenReport(tsl5Report)

                    designForm.ShowDialog()

            End Select
        Catch ex As Exception
            ' The message is shown here and the exception rethrown with the original as its inner
            ' exception, so the caller sees the failure as well.
            MsgBox(ex.Message)
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los datos de ejemplo para la combinación de correspondencia
    ''' </summary>
    ''' <param name="drte">Editor que se va a utilizar</param>
    Friend Shared Sub CargarDatosMailMergeAlumnos(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        ' The list stays empty: only its element type CombinacionCorrespondenciaAlumnos is given
        ' to the editor, and no data rows.
        Dim listSource As New List(Of CombinacionCorrespondenciaAlumnos)

        Dim t = listSource

        drte.Options.MailMerge.DataSource = t

    End Sub

    ''' <summary>
    ''' Same pattern for enrolments: an empty list typed by CombinacionCorrespondenciaMatriculas
    ''' becomes the editor's mail-merge source.
    ''' </summary>
    Friend Shared Sub CargarDatosMailMergeMatriculas(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaMatriculas)

        Dim t = listSource

        drte.Options.MailMerge.DataSource = t

    End Sub
    ''' <summary>
    ''' Same pattern for families, typed by CombinacionCorrespondenciaFamilias.
    ''' </summary>
    Friend Shared Sub CargarDatosMailMergeFamilia(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaFamilias)

        Dim t = listSource
        drte.Options.MailMerge.DataSource = t
    End Sub

    ''' <summary>
    ''' Same pattern for classes, typed by CombinacionCorrespondenciaClases.
    ''' </summary>
    Friend Shared Sub CargarDatosMailMergeClases(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaClases)

        drte.Options.MailMerge.DataSource = listSource
    End Sub

    ''' <summary>
    ''' Same pattern for grades; this loader and the ones after it are instance members, unlike the
    ''' Shared ones above.
    ''' </summary>
    Private Sub CargarDatosMailMergeCalificaciones(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaCalificaciones)

        drte.Options.MailMerge.DataSource = listSource
    End Sub
    ''' <summary>
    ''' Same pattern for receipts, typed by CombinacionCorrespondenciaRecibos.
    ''' </summary>
    Private Sub CargarDatosMailMergeRecibos(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaRecibos)

        drte.Options.MailMerge.DataSource = listSource
    End Sub

    ''' <summary>
    ''' Same pattern for invoices, typed by CombinacionCorrespondenciafacturas.
    ''' </summary>
    Private Sub CargarDatosMailMergefacturas(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciafacturas)

        drte.Options.MailMerge.DataSource = listSource
    End Sub


    ''' <summary>
    ''' Same pattern for delivery notes, typed by CombinacionCorrespondenciaAlbaranes.
    ''' </summary>
    Private Sub CargarDatosMailMergeAlbaranes(drte As DevExpress.Xpf.RichEdit.RichEditControl)
        Dim listSource As New List(Of CombinacionCorrespondenciaAlbaranes)

        drte.Options.MailMerge.DataSource = listSource
    End Sub

    ''' <summary>
    ''' Controller of the report designer opened most recently; EditarPlantilla sets it and the
    ''' panel-loaded handler reads it.
    ''' </summary>
    Dim mdiController As XRDesignMdiController

    Private Sub mdiController_DesignPanelLoaded(sender As Object, e As DesignerLoadedEventArgs)
        Dim currentDesignPanel As XRDesignPanel = DirectCast(sender, XRDesignPanel)

        ' Each loaded design panel gets a save handler holding the host, the current template,
        ' that panel and bd, so saving in the designer writes to PlantillaActual.
        mdiController.AddCommandHandler(New SaveCommandHandler(apCL, PlantillaActual, currentDesignPanel, bd))

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        Try
            'Grupos
            Dim grupos = (From e In bd.enumeraciones Where e.gruposenumeraciones.Grupo = "GRUPLA").ToList
            Dim grupos2 As New List(Of bdGarlaVan.enumeraciones)
            Dim ssd As ObjectSet(Of plantillas) = bd.CreateObjectSet(Of plantillas)
            For Each et In grupos
                ' A group is offered only when the user has print permission on that group's own
                ' code.
                If Comun.ObtienePermisos(bd, et.Codigo, apCL.dsc.idUsuario).Impresion Then
                    grupos2.Add(et)
                End If
            Next
            cbGrupo.ItemsSource = grupos2
            'Tipos de permiso
            cbPermiso.ItemsSource = (From e In bd.permisos).ToList
            'Plantillas

            Dim plas = (From e In bd.plantillas).ToList

            ' The grid's DataContext is the entity context, while its rows come from the binding
            ' list set below.
            gc.DataContext = bd

            ' A new binding list is built on every call; because bplas is WithEvents, assigning it
            ' moves the ListChanged handler to the new list.
            bplas = New BindingList(Of plantillas)(plas)
            gc.ItemsSource = bplas
            apCL.Estado = EstadosCablin.Correcto

            ' The loaded template list is returned to the host as its data context.
            Return plas
        Catch exc As Exception
            Throw exc
        End Try

    End Function

    Private Sub Guardar(ms As MemoryStream)
        'Guardar los datos
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub

        ' A template with no file yet gets a new file record typed by the "TIPFIC.PLANTILLA"
        ' enumeration, linked through the navigation property.
        If Not PlantillaActual.idFichero.HasValue Then
            'Guardar 
            Dim idtipofic = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.PLANTILLA").idEnumeracion
            PlantillaActual.ficheros = New ficheros With {.idTipo = idtipofic}

        End If
        '*****Extensión de los ficheros***********
        Dim extensionfichero As String
        ' The extension follows the group code: for example, id 42 in "GRUPLA.AV-FACTURAS" is
        ' named "42.repx", while id 42 in "GRUPLA.ALUMNOS" is named "42.docx".
        If PlantillaActual.enumeraciones.Codigo.StartsWith("GRUPLA.AV-") Then
            extensionfichero = ".repx"
        Else
            extensionfichero = ".docx"

        End If

        ' The whole stream content is copied into the record whatever its current position, along
        ' with the time and the template's description.
        PlantillaActual.ficheros.Fichero = ms.ToArray
        PlantillaActual.ficheros.Fecha = Now
        PlantillaActual.ficheros.Descripcion = PlantillaActual.Descripcion

        PlantillaActual.ficheros.NombreFichero = PlantillaActual.idPlantilla.ToString & extensionfichero
        ' One SaveChanges writes the file record and its link to the template together.
        bd.SaveChanges()

    End Sub

    Private Sub CopiarPlantilla(sender As Object, e As RoutedEventArgs)
        ' Copies the grid's current template, taking the group, observations and both flags; the
        ' code is not copied.
        Dim plantilla As plantillas = CType(gc.CurrentItem, plantillas)
        Dim bri As New bdGarlaVan.plantillas
        Dim i As Integer = 1
        Do
            bri.Descripcion = "Copia " & i.ToString & " " & plantilla.Descripcion
            ' The counter grows until the description is unused; if "Copia 1 Informe" already
            ' exists, the copy is named "Copia 2 Informe".
            i += 1
        Loop While (From p In bd.plantillas).ToList.Any(Function(x) x.Descripcion = bri.Descripcion)

        bri.idGrupo = plantilla.idGrupo
        bri.Observaciones = plantilla.Observaciones
        bri.Oculta = plantilla.Oculta
        bri.TipoListado = plantilla.TipoListado
        bd.plantillas.AddObject(bri)
        ' Saved before the file record is built, because the file name below uses the new row's
        ' idPlantilla.
        bd.SaveChanges()
        Dim idtipofic = bd.enumeraciones.First(Function(x) x.Codigo = "TIPFIC.PLANTILLA").idEnumeracion
        bri.ficheros = New ficheros With {.idTipo = idtipofic}

        Dim extensionfichero As String
        ' The extension comes from the source template's group, which the copy shares.
        If plantilla.enumeraciones.Codigo.StartsWith("GRUPLA.AV-") Then
            extensionfichero = ".repx"
        Else
            extensionfichero = ".docx"

        End If
        ' A source without a file record gives the copy a file record with no content.
        bri.ficheros.Fichero = If(plantilla.ficheros Is Nothing, Nothing, plantilla.ficheros.Fichero)
        bri.ficheros.Fecha = Now
        bri.ficheros.Descripcion = bri.Descripcion
        bri.ficheros.NombreFichero = (bri.idPlantilla.ToString & extensionfichero)
        bd.SaveChanges()
        ' Reloads every list and rebinds the grid so the new copy shows up.
        ObtieneDataContext(Nothing, False)
    End Sub

    ''' <summary>
    ''' Rows bound to the grid; new rows added through it are attached to bd by the ListChanged
    ''' handler below.
    ''' </summary>
    Private WithEvents bplas As BindingList(Of plantillas)

    Private Sub bplas_AddingNew(sender As Object, e As AddingNewEventArgs) Handles bplas.AddingNew

    End Sub


    Private Sub bplas_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles bplas.ListChanged
        If e.ListChangedType = ListChangedType.ItemAdded Then
            ' Attaching each added row to the context makes the next SaveChanges insert it.
            bd.plantillas.AddObject(bplas(e.NewIndex))
        End If
    End Sub

    Private Sub gc_DespuesEliminar(gc As tsWPF.tsGridControl) Handles gc.DespuesEliminar

        ' Once the host has deleted the current row, it is also removed from the bound list.
        bplas.Remove(CType(gc.CurrentItem, plantillas))

    End Sub

    Private Sub tvPlantillas_ValidateRow(sender As Object, e As DevExpress.Xpf.Grid.GridRowValidationEventArgs) Handles tvPlantillas.ValidateRow
        Dim plantilla As plantillas
        ' The row is taken from the new-item row when that row has focus, otherwise from the
        ' grid's current item.
        If tvPlantillas.FocusedRowHandle = DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle Then
            plantilla = CType(gc.GetRow(DevExpress.Xpf.Grid.DataControlBase.NewItemRowHandle), plantillas)
        Else
            plantilla = CType(gc.CurrentItem, plantillas)
        End If

        ' An idPlantilla of 0 marks a row not yet saved to the database.
        If plantilla.idPlantilla = 0 Then 'Línea nueva
            ' In the bound list more than one match is needed to fail, so a single match there
            ' passes; any match among rows in the database set fails.
            If bplas.Where(Function(x) x.Descripcion = plantilla.Descripcion).Count > 1 OrElse bd.plantillas.Any(Function(x) x.Descripcion = plantilla.Descripcion) Then
                e.IsValid = False
            End If
            ' The code is optional: duplicates are checked only when it is filled in, so many rows
            ' may leave it empty.
            If plantilla.Codigo IsNot Nothing AndAlso plantilla.Codigo <> "" Then
                If bplas.Where(Function(x) x.Codigo = plantilla.Codigo).Count > 1 OrElse bd.plantillas.Any(Function(x) x.Codigo = plantilla.Codigo) Then
                    e.IsValid = False
                End If
            End If

        Else
            ' A saved row is compared only with database rows of a different idPlantilla, so
            ' keeping its own description is allowed.
            If bd.plantillas.Any(Function(x) x.idPlantilla <> plantilla.idPlantilla And x.Descripcion = plantilla.Descripcion) Then
                e.IsValid = False
            End If
            If plantilla.Codigo IsNot Nothing AndAlso plantilla.Codigo <> "" Then
                ' The code check on saved rows uses both the bound list, needing more than one
                ' match, and database rows of other ids.
                If bplas.Where(Function(x) x.Codigo = plantilla.Codigo).Count > 1 OrElse bd.plantillas.Any(Function(x) x.idPlantilla <> plantilla.idPlantilla And x.Codigo = plantilla.Codigo) Then
                    e.IsValid = False
                End If

            End If
        End If
        If Not e.IsValid Then
            ' One message covers both checks, because the code does not record whether the
            ' description or the code clashed.
            e.SetError("Nombre de Plantilla o Código ya utilizado")
            DevExpress.Xpf.Core.DXMessageBox.Show("Nombre de Plantilla o Código ya utilizado", "Error")
        End If

    End Sub

End Class
