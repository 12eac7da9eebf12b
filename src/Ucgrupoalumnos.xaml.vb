' Maintains a trip-abroad group (gruposalumnos) in a tabbed header/detail screen driven by the
' ApCabLin host, which calls the IApCabLin members to get the context, permissions, lookups and
' the record. ObtieneContexto must run first because it creates the shared context bd that nearly
' every other method queries or saves through. ObtieneDataContext loads the group and binds each
' grid to one of its child collections. After a save, students not yet invoiced get one invoice
' each. Other handlers add students with their required document slots, edit attached Word files
' in an embedded editor, send emails or messages and log them against the group, and print
' templates.
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.IO
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports bdGarlaVan
Imports Microsoft.Win32
Imports tsl5.Datos
Imports tsl5.Extensiones
Imports tsWPF

''' <summary>
''' Lógica de interacción para ucGrupoAlumnos.xaml
''' </summary>
Public Class ucGrupoAlumnos
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Shared object context created in ObtieneContexto; all queries, new entities and SaveChanges
    ''' calls in this control go through it.
    ''' </summary>
    Private bd As calnoriaEntities

    ''' <summary>
    ''' Declared WithEvents so that assigning it in EstableceApCabLin connects every "Handles
    ''' apCL.…" handler in this class.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' Programming row opened in the embedded editor; the editor's save callback Guardar writes
    ''' back to it.
    ''' </summary>
    Private Property expActual As programacionpedagogica_ce
    ''' <summary>
    ''' Internal-documentation row opened in the embedded editor; GuardarDoc writes back to it.
    ''' </summary>
    Private Property DocActual As documentacioninternaviajes
    ''' <summary>
    ''' Per-student document row whose editor is open, set in tvDocumentosPorAlumno_ShownEditor and
    ''' used by VerDocumento, Examinar and EliminaDocumento.
    ''' </summary>
    Private Property DocumentoActual As documentosporalumno
    Private Property DocumentoActualrh As Integer

    ''' <summary>
    ''' Runs after the host saves the group. When the activity has a price, it creates one invoice
    ''' per eligible student on the trip for that price or for the student's own price. Any
    ''' exception, including a missing "VARIOS" product, which makes First throw, is caught and
    ''' shown in a message box.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar

        Try
            Dim go As gruposalumnos = apCL.DataContext
            'Generar facturar alumnos monitores
            If go.ImporteActividad > 0 Then
                ' All invoices use the single product whose code is "VARIOS".
                Dim prod = (From p In bd.productos Where p.Codigo = "VARIOS").First
                Dim idProducto As Integer
                idProducto = prod.idProducto
                ' Eligible rows have no invoice yet and either no special price or a positive one.
                ' Examples: ImporteEspecial Nothing takes the group price, 0 is skipped, 35 is
                ' invoiced at 35. Rows already linked to an invoice are skipped, so saving again
                ' does not invoice them twice.
                Dim ALutil As List(Of alumnosdegrupos) = (From x In go.AlumnosDelViaje.ToList
                                                          Where (Not x.ImporteEspecial.HasValue OrElse x.ImporteEspecial > 0) And Not x.idFactura.HasValue).ToList
                If ALutil.Count > 0 Then
                    ' Asks once for the whole batch and states how many invoices will be created;
                    ' answering No creates none.
                    If DXMessageBox.Show("Se van a generar " & CInt(ALutil.Count) & " facturas. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        Dim f As facturas
                        For Each a As alumnosdegrupos In ALutil
                            If Not a.ImporteEspecial.HasValue Then
                                f = Comun.GenerarFactura1Producto(bd, a.alumnos, idProducto, go.ImporteActividad, go.Descripcion)
                            Else
                                f = Comun.GenerarFactura1Producto(bd, a.alumnos, idProducto, a.ImporteEspecial, go.Descripcion)
                            End If
                            ' Linking the invoice to the student row means later saves will skip
                            ' this row.
                            a.facturas = f
                            bd.facturas.AddObject(f)
                        Next
                        ' One SaveChanges stores every invoice and every student link together,
                        ' and the product is updated only after that.
                        bd.SaveChanges()
                        prod.ActualizaProducto(bd)
                    End If
                End If
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.INICIAL
            Case EstadosCablin.Cargado
                ' Runs when the record has finished loading.
                Me.ExpandeFilasAlumnos()
            Case EstadosCablin.Editando
        End Select
    End Sub

    ''' <summary>
    ''' Caption the host shows for this screen.
    ''' </summary>
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Viaje al Extranjero"
        End Get
    End Property

    ''' <summary>
    ''' Key column the host uses to identify the record; ObtieneDataContext receives its value.
    ''' </summary>
    Public ReadOnly Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return "idGrupo"
        End Get
    End Property

    ''' <summary>
    ''' Name of the base table the host works against.
    ''' </summary>
    Public ReadOnly Property NombreTablaBase() As String Implements IApCabLin.NombreTablaBase
        Get
            Return "gruposalumnos"
        End Get
    End Property

    ''' <summary>
    ''' Called by the host to hand over its ApCabLin; because of WithEvents, the event handlers only
    ''' start firing once this assignment is made.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Builds a new context on the first database of the connection and keeps it in bd for this
    ''' control. The host must call this before any other method that uses bd.
    ''' </summary>
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Reads the permissions of the current host user for the "AP.GRUPOSALUMNOS" key, so both bd
    ''' and apCL must already be set.
    ''' </summary>
    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GRUPOSALUMNOS", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Tab caption is the group's description.
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim go As gruposalumnos = Me.apCL.DataContext
        Return go.Descripcion
    End Function

    ''' <summary>
    ''' Runs for action 1. It passes the group's current student ids to the selection dialog, then
    ''' adds a row for each student ticked in the dialog. Nothing changes if the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub AñadirAlumnos()
        Dim go As gruposalumnos = apCL.DataContext
        'Añadir alumnos
        Dim Alumnos As List(Of Integer) = (From ac In go.alumnosdegrupos Select ac.idAlumno).ToList
        Dim dxf As New dxwAgregarAlumnos(apCL.dcn, Alumnos, 0, 0, Nothing, "", "", Nothing, True, False)
        dxf.Title = "Agregar alumnos al grupo " & go.Descripcion
        If dxf.ShowDialog Then
            Dim US = (From a In dxf.NuevosAlumnos Where a.Seleccionado = True).ToList
            ' One timestamp, taken from Comun.AhoraMysql, is shared by every student added in this
            ' batch.
            Dim fecha As System.DateTime = Comun.AhoraMysql(bd)
            Dim nuevo As alumnosdegrupos
            For Each afecha As AlumnosUltimaClase In US
                nuevo = New alumnosdegrupos
                nuevo.idAlumno = afecha.idAlumno
                nuevo.FechaBaja = Nothing
                nuevo.FechaInscripcion = fecha
                ' Loads the student entity from bd so the new row is attached to the same context.
                nuevo.alumnos = (From a In bd.alumnos Where a.idAlumno = afecha.idAlumno).First
                go.alumnosdegrupos.Add(nuevo)
                'Añadir Documentos
                For Each docTS In go.documentosgruposalumnos
                    Dim dad As New documentosporalumno
                    dad.Descripcion = docTS.Descripcion
                    nuevo.documentosporalumno.Add(dad)
                    go.documentosporalumno.Add(dad)
                Next
            Next
            Me.ExpandeFilasAlumnos()
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks on link cells, chosen by lowercased column field name. Student, invoice and
    ''' family links open the matching editor in the main window's document group, keyed by the
    ''' row's id.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim NombreCampo As String = Celda.Column.FieldName.ToLower
        Select Case NombreCampo
            Case "alumnos.nombrecompletomayusculas"
                Dim aldg As alumnosdegrupos = Celda.RowData.Row
                Dim uc As New ucAlumno
                Dim w As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, aldg.idAlumno, True)
            Case "idfactura"
                Dim aldg As alumnosdegrupos = Celda.RowData.Row
                Dim uc As New ucFactura
                Dim w As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(uc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, aldg.idFactura, True)
            Case "editarfamilia"
                Dim aldg As alumnosdegrupos = Celda.RowData.Row
                ' A student row with no family opens the family list instead of a single family.
                If aldg.idFamilia Is Nothing Then
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Dim uc As New ucFamilias
                    Comun.AbrirUcL(uc, w.grupodoc, apCL.dcfg, apCL.dcn, 0, apCL.dsc, "", True, Nothing, Nothing)
                Else
                    Dim uc As New ucFamilia
                    Dim w As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(uc, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, aldg.idFamilia, True)
                End If
            Case "editar"
                ' A row still on the new-item line is read before committing; any other row is
                ' committed first and then read, so expActual always refers to the row being
                ' edited.
                If gcProgramacion.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                    Me.expActual = gcProgramacion.GetRow(GridControl.NewItemRowHandle)
                    gcProgramacion.View.CommitEditing(True, False)
                Else
                    gcProgramacion.View.CommitEditing(True, False)
                    Me.expActual = gcProgramacion.GetFocusedRow()
                End If

                If expActual IsNot Nothing Then

                    ' Only Word-type files open in the embedded editor. Or and OrElse share one
                    ' precedence level, so this is true when the name is empty or ends with .docx,
                    ' .odt or .doc. Example: "plan.pdf" makes it false and leads to the
                    ' external-editor prompt.
                    If Not (expActual.NombreFichero.NothingAVacio <> "" AndAlso Not expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) OrElse expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") Or expActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then
                        Dim dxe As dxwEditor
                        Dim format As DevExpress.XtraRichEdit.DocumentFormat
                        ' With no stored content the editor starts on a blank document; otherwise
                        ' the stored bytes are loaded in the format picked from the file
                        ' extension, and the same format is used to save.
                        If expActual.Fichero Is Nothing Then
                            dxe = New dxwEditor(Nothing, New tsWPF.dxwEditor.Guardar(AddressOf Guardar), Nothing, False)
                        Else
                            Select Case Path.GetExtension(expActual.NombreFichero.ToLower)
                                Case ".docx" : format = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                                Case ".doc" : format = DevExpress.XtraRichEdit.DocumentFormat.Doc
                                Case ".odt" : format = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                            End Select
                            dxe = New dxwEditor(New MemoryStream(expActual.Fichero), format, format, New tsWPF.dxwEditor.Guardar(AddressOf Guardar), Nothing, False)
                        End If
                        dxe.ShowDialog()
                    Else
                        If DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            ' The external viewer works on a copy of the bytes, so edits made
                            ' there never return to the row, as the prompt tells the user.
                            VerDocumentoProgramacion(Nothing, Nothing)
                        End If
                    End If
                End If

            ' Same flow as "editar", applied to the internal-documentation grid and saved through
            ' GuardarDoc.
            Case "editardocumentacion"
                If gcDocumentacionInterna.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                    Me.DocActual = gcDocumentacionInterna.GetRow(GridControl.NewItemRowHandle)
                    gcDocumentacionInterna.View.CommitEditing(True, False)
                Else
                    gcDocumentacionInterna.View.CommitEditing(True, False)
                    Me.DocActual = gcDocumentacionInterna.GetFocusedRow()
                End If

                If DocActual IsNot Nothing Then

                    If Not (DocActual.NombreFichero.NothingAVacio <> "" AndAlso Not DocActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) OrElse DocActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") Or DocActual.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then
                        Dim dxe As dxwEditor
                        Dim format As DevExpress.XtraRichEdit.DocumentFormat
                        If DocActual.Fichero Is Nothing Then
                            dxe = New dxwEditor(Nothing, New tsWPF.dxwEditor.Guardar(AddressOf GuardarDoc), Nothing, False)
                        Else
                            Select Case Path.GetExtension(DocActual.NombreFichero.ToLower)
                                Case ".docx" : format = DevExpress.XtraRichEdit.DocumentFormat.OpenXml
                                Case ".doc" : format = DevExpress.XtraRichEdit.DocumentFormat.Doc
                                Case ".odt" : format = DevExpress.XtraRichEdit.DocumentFormat.OpenDocument
                            End Select
                            dxe = New dxwEditor(New MemoryStream(DocActual.Fichero), format, format, New tsWPF.dxwEditor.Guardar(AddressOf GuardarDoc), Nothing, False)
                        End If
                        dxe.ShowDialog()
                    Else
                        If DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            VerDocumentoDocumentacion(Nothing, Nothing)
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Save callback of the embedded editor for programming rows. It first runs the host's save; a
    ''' True result stops here, and the print handler likewise goes on only when the same call
    ''' returns False.
    ''' </summary>
    Private Sub Guardar(ms As MemoryStream)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        ' A row with no file name asks for one until a non-empty name is entered, then appends
        ' ".docx" if missing. Example: "plan" becomes "plan.docx".
        If Me.expActual.NombreFichero.NothingAVacio = "" Then
            Do
                Me.expActual.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While Me.expActual.NombreFichero = ""
            If Not Me.expActual.NombreFichero.EndsWith(".docx") Then Me.expActual.NombreFichero += ".docx"
        End If
        ' Stores the editor's bytes and stamps the time, then saves through bd directly.
        Me.expActual.Fichero = ms.ToArray()
        Me.expActual.Fecha = Now
        bd.SaveChanges()
    End Sub

    ''' <summary>
    ''' Same as Guardar, but writes to DocActual, the internal-documentation row.
    ''' </summary>
    Private Sub GuardarDoc(ms As MemoryStream)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        If Me.DocActual.NombreFichero.NothingAVacio = "" Then
            Do
                Me.DocActual.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While Me.DocActual.NombreFichero = ""
            If Not Me.DocActual.NombreFichero.EndsWith(".docx") Then Me.DocActual.NombreFichero += ".docx"
        End If
        Me.DocActual.Fichero = ms.ToArray()
        Me.DocActual.Fecha = Now
        bd.SaveChanges()
    End Sub

    ''' <summary>
    ''' Emails the group's active members, meaning rows with no FechaBaja. Both lists use the same
    ''' filter over the same collection, so their positions line up.
    ''' </summary>
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Dim go As gruposalumnos = Me.DataContext
        Dim ListaDestinatariosAlumnos As List(Of alumnos) = (From x In go.alumnosdegrupos Where x.FechaBaja Is Nothing Select x.alumnos).ToList
        Dim ListaDestinatariosGrupo As List(Of Integer) = (From x In go.alumnosdegrupos Where x.FechaBaja Is Nothing Select x.idAlumnoGrupo).ToList
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, ListaDestinatariosAlumnos, apCL.dsc.idUsuario, ListaDestinatariosGrupo, "GRUPO_ALUMNOS", go.idGrupo, True)

        ' Logs the email against the group with type "TIPMENGR.EMAILALUMNOS" and saves through the
        ' host. First throws if that enumeration is missing.
        Dim ma As New mensajesagrupos
        ma.Asunto = tbAsuntoCorreo.Text.NothingAVacio
        ma.Cuerpo = tbCuerpo.Text.NothingAVacio
        ma.FechaCreacion = Comun.AhoraMysql(bd)
        ma.idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPMENGR.EMAILALUMNOS").First.idEnumeracion
        go.mensajesagrupos.Add(ma)
        apCL.Guardar(Nothing, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Emails monitors, but only addresses in email1 that contain "@". No template is passed,
    ''' unlike the student email.
    ''' </summary>
    Private Sub btEnviarCorreosAMonitores_Click(sender As Object, e As RoutedEventArgs)
        Dim go As gruposalumnos = Me.DataContext
        Dim ListaDestinatariosAlumnos As List(Of String) = (From x In go.Monitores Where x.alumnos.email1 IsNot Nothing AndAlso x.alumnos.email1.Contains("@") Select x.alumnos.email1).ToList
        Comun.EnviaCorreos3(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, Nothing, RutaDocumentoAdjunto.Text.NothingAVacio, ListaDestinatariosAlumnos, apCL.dsc.idUsuario, "GRUPO_ALUMNOS", go.idGrupo, True)
        Dim ma As New mensajesagrupos
        ma.Asunto = tbAsuntoCorreo.Text.NothingAVacio
        ma.Cuerpo = tbCuerpo.Text.NothingAVacio
        ma.FechaCreacion = Comun.AhoraMysql(bd)
        ma.idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPMENGR.EMAILMONITORES").First.idEnumeracion
        go.mensajesagrupos.Add(ma)
        apCL.Guardar(Nothing, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Clears the subject, body, template and attachment fields shared by both email buttons.
    ''' </summary>
    Private Sub btLimpiaDatosCorreo_Click(sender As Object, e As RoutedEventArgs)
        tbAsuntoCorreo.Text = ""
        tbCuerpo.Text = ""
        cbPlantilla.Text = ""
        RutaDocumentoAdjunto.Text = ""
    End Sub

    ''' <summary>
    ''' Sends a message to every student row of the group. Unlike the email button there is no
    ''' FechaBaja filter. The students are reloaded from bd by id.
    ''' </summary>
    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim go As gruposalumnos = Me.DataContext
        Dim ListaDestinatariosGrupo As List(Of Integer) = (From a In go.alumnosdegrupos Select a.idAlumno).ToList
        Dim ListaAlumnos As List(Of alumnos) = (From a In bd.alumnos Where ListaDestinatariosGrupo.Contains(a.idAlumno)).ToList
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, ListaAlumnos, "GRUPO_ALUMNOS", go.idGrupo, True)
        Dim ma As New mensajesagrupos
        ma.Asunto = tbAsunto.Text.NothingAVacio
        ma.FechaCreacion = Comun.AhoraMysql(bd)
        ' Logged with type "TIPMENGR.SMSALUMNOS". Only the subject is stored, because this tab has
        ' no body field.
        ma.idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPMENGR.SMSALUMNOS").First.idEnumeracion
        go.mensajesagrupos.Add(ma)
        apCL.Guardar(Nothing, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Action ids match the list built in EstableceOrigenDatosAuxiliares; id 1 is the only one
    ''' handled.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1 : AñadirAlumnos()
        End Select
    End Sub

    ''' <summary>
    ''' Hides the messaging and email tabs when the user lacks the Otros permission on
    ''' "ENVIOS.MENSAJES" or "ENVIOS.CORREOS" respectively.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        Dim permisos As Permisos
        permisos = Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario)
        If Not permisos.Otros Then tcPestañas.HideTabItem(tiEnviosMensaje, True)
        permisos = Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario)
        If Not permisos.Otros Then tcPestañas.HideTabItem(tiEnviosCorreos, True)
    End Sub

    ''' <summary>
    ''' Fills the lookups. The host's print list offers both group templates and preselects the
    ''' first one if there is any. The email template combo gets only the per-student template. The
    ''' action list holds action 1, which is preselected.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim plantillasPeriodos As List(Of Plantilla) = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-GRUPOALUMNOS", "GRUPLA.AV-ALUMNOSDEGRUPOS"}, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = plantillasPeriodos
        If plantillasPeriodos.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = plantillasPeriodos.First.idPlantilla
        Me.cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-ALUMNOSDEGRUPOS"}, False)
        Me.cbNivel.ItemsSource = (From n In bd.nivelestrinity Order By n.Descripcion).ToList
        Me.cbTipoProgramacion.ItemsSource = (From x In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPPROGCE").ToList

        'acciones
        Dim acciones As New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR ALUMNOS/MONITORES A ESTE VIAJE AL EXTRANJERO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion
    End Sub

    ''' <summary>
    ''' Returns the record the host binds. When ValorCampoIndice is Nothing it builds a new, unsaved
    ''' group. Otherwise it loads the group by id, and First throws if the id does not exist.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim idGrupo As Integer

        Dim go As gruposalumnos
        ' The family combo lists families without FechaBaja.
        Dim familia As List(Of familias) = (From x In bd.familias Where x.FechaBaja Is Nothing).ToList
        If ValorCampoIndice Is Nothing Then
            go = New gruposalumnos
            Me.cbFamilia.ItemsSource = familia
        Else
            idGrupo = ValorCampoIndice
            go = (From g In bd.gruposalumnos Where g.idGrupo = idGrupo).First
            ' For an existing group, families that have FechaBaja but still belong to one of its
            ' students are added, so those rows can still show their family. Contains skips
            ' families already in the list.
            For Each a In (From x In go.alumnosdegrupos Where x.idFamilia IsNot Nothing AndAlso x.familias.FechaBaja IsNot Nothing).ToList
                'añadir todas las familias a las que pertenezcan alguno de los alumnos asociados al grupo
                If Not familia.Contains(a.familias) Then familia.Add(a.familias)
            Next
            Me.cbFamilia.ItemsSource = familia
        End If
        ' Each grid is bound to the group's own navigation collection, so grid edits change the
        ' entities tracked by bd.
        Me.gcAlumnos.ItemsSource = go.alumnosdegrupos
        Me.gcAgenda.ItemsSource = go.agendagruposalumnos
        Me.gcDocumentos.ItemsSource = go.documentosgruposalumnos
        Me.gcProgramacion.ItemsSource = go.programacionpedagogica_ce
        Me.gcDocumentacionInterna.ItemsSource = go.documentacioninternaviajes
        Me.gcInformacionGeneral.ItemsSource = go.informaciongeneralviajes
        Me.gcLugares.ItemsSource = go.lugaresdeinteresgrupos
        Me.gcProgramacionDiaria.ItemsSource = go.programaciondiaria_ce
        Me.gcMensajesaGrupo.ItemsSource = go.mensajesagrupos
        Return go
    End Function

    ''' <summary>
    ''' Lets the user pick any file as the email attachment; only its path is stored in the field.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        Dim myDialog As New OpenFileDialog
        myDialog.CheckPathExists = True
        myDialog.Filter = "Todos los archivos|*.*"
        If myDialog.ShowDialog Then
            RutaDocumentoAdjunto.EditValue = myDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' Renaming a required group document renames every per-student entry whose description matches
    ''' the old value. Example: "Pasaporte" to "DNI" renames every "Pasaporte" entry. New rows and
    ''' empty old values are skipped.
    ''' </summary>
    Private Sub tvDocumentosGrupo_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles tvDocumentosGrupo.CellValueChanged
        Dim st As String = e.Column.FieldName.ToLower
        Select Case st
            Case "descripcion"
                If e.RowHandle <> GridControl.NewItemRowHandle Then
                    Dim ODesc As String = e.OldValue
                    If ODesc.NothingAVacio <> "" Then
                        Dim go As gruposalumnos = apCL.DataContext
                        For Each dap As documentosporalumno In (From x In go.documentosporalumno Where x.Descripcion = ODesc)
                            dap.Descripcion = e.Value.ToString
                        Next
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' After a group document row is saved, each student lacking an entry with that description
    ''' gets one, added to both the student and the group collections. Because the rename above runs
    ''' first, renamed documents already match and are not duplicated.
    ''' </summary>
    Private Sub tvDocumentosGrupo_RowUpdated(sender As Object, e As RowEventArgs) Handles tvDocumentosGrupo.RowUpdated
        Dim go As gruposalumnos = apCL.DataContext
        Dim doca As documentosgruposalumnos = e.Row
        For Each al As alumnosdegrupos In go.alumnosdegrupos
            If Not al.documentosporalumno.Any(Function(x) x.Descripcion = doca.Descripcion)
                Dim nuevadoc As New documentosporalumno
                nuevadoc.Descripcion = doca.Descripcion
                al.documentosporalumno.Add(nuevadoc)
                'Añadir tambien a la colección principal
                go.documentosporalumno.Add(nuevadoc)
            End If
        Next
        ExpandeFilasAlumnos()
    End Sub

    Private Sub ExpandeFilasAlumnos()
    End Sub

    ''' <summary>
    ''' Opens the file of the per-student document whose editor is active; errors are shown in a
    ''' message box.
    ''' </summary>
    Private Sub VerDocumento(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Comun.IniciaFichero(DocumentoActual.Fichero, DocumentoActual.NombreFichero)

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the chosen file into the active per-student document, storing only the file name
    ''' without its path plus the full bytes. It then commits the grid edit and shows the name in
    ''' the button that raised the event.
    ''' </summary>
    Private Sub Examinar(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            Dim myDialog As New OpenFileDialog
            If myDialog.ShowDialog Then
                Dim doc As Byte() = System.IO.File.ReadAllBytes(myDialog.FileName)
                DocumentoActual.NombreFichero = Path.GetFileName(myDialog.FileName)
                DocumentoActual.Fichero = doc
                gcDocumentosPorAlumno.View.CommitEditing()
                Dim x As ButtonEdit = sender
                x.EditValue = DocumentoActual.NombreFichero
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Remembers which per-student document row is being edited, for the file buttons of that row's
    ''' editor.
    ''' </summary>
    Private Sub tvDocumentosPorAlumno_ShownEditor(sender As Object, e As EditorEventArgs) Handles tvDocumentosPorAlumno.ShownEditor
        Me.DocumentoActual = e.Row
        Me.DocumentoActualrh = e.RowHandle
    End Sub

    ''' <summary>
    ''' Removes the attached file from the active per-student document and clears the text of the
    ''' ButtonEdit that contains the clicked button.
    ''' </summary>
    Private Sub EliminaDocumento(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DocumentoActual.NombreFichero = Nothing
        DocumentoActual.Fichero = Nothing
        Dim c As ButtonEdit = tsWPF.modExtensiones.ObtienePadreDeTipo(Of ButtonEdit)(sender)
        c.EditValue = Nothing
    End Sub

    ''' <summary>
    ''' Prints only when the host's save returns False. Templates are reread from the database with
    ''' OverwriteChanges, so unsaved local edits to them are discarded.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        If Not apCL.Guardar(Nothing, Nothing, True, False) Then
            bd.plantillas.MergeOption = MergeOption.OverwriteChanges
            Dim plantilla As plantillas = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
            Select Case plantilla.enumeraciones.Codigo
                ' The group template receives a one-item list holding this group.
                Case "GRUPLA.AV-GRUPOALUMNOS"
                    Dim lp As New List(Of gruposalumnos)
                    Dim go As gruposalumnos = apCL.DataContext
                    lp.Add(go)
                    Informes.ImprimeInforme(plantilla, lp)
                Case "GRUPLA.AV-ALUMNOSDEGRUPOS"
                    Dim lp As New List(Of alumnosdegrupos)
                    Dim go As gruposalumnos = apCL.DataContext
                    ' The student template receives the group's student rows, leaving out
                    ' monitors.
                    lp = (From x In go.alumnosdegrupos Where Not x.EsMonitor).ToList
                    Informes.ImprimeInforme(plantilla, lp)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Opens the stored file of the current internal-documentation row; does nothing when no row is
    ''' current.
    ''' </summary>
    Private Sub VerDocumentoDocumentacion(sender As Object, e As RoutedEventArgs)
        Try
            Dim at As documentacioninternaviajes = gcDocumentacionInterna.CurrentItem

            If at IsNot Nothing Then
                Comun.IniciaFichero(at.Fichero, at.NombreFichero)
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the stored file of the current programming row; does nothing when no row is current.
    ''' </summary>
    Private Sub VerDocumentoProgramacion(sender As Object, e As RoutedEventArgs)
        Try
            Dim at As programacionpedagogica_ce = gcProgramacion.CurrentItem

            If at IsNot Nothing Then
                Comun.IniciaFichero(at.Fichero, at.NombreFichero)
            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a chosen file into the focused internal-documentation row, then commits and refreshes
    ''' the row so the new file name shows. Does nothing without a focused row.
    ''' </summary>
    Private Sub ExaminarDocumentacionInterna(sender As Object, e As RoutedEventArgs) Handles btFicheroDocumentacion.DefaultButtonClick
        Try
            Dim at As documentacioninternaviajes = gcDocumentacionInterna.GetFocusedRow
            Dim myDialog As New OpenFileDialog
            If at IsNot Nothing AndAlso myDialog.ShowDialog Then
                Dim doc As Byte() = System.IO.File.ReadAllBytes(myDialog.FileName)
                at.NombreFichero = Path.GetFileName(myDialog.FileName)
                at.Fichero = doc
                gcDocumentacionInterna.View.CommitEditing()
                gcDocumentacionInterna.RefreshRow(gcDocumentacionInterna.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Same as ExaminarDocumentacionInterna, for the focused programming row.
    ''' </summary>
    Private Sub ExaminarProgramacion(sender As Object, e As RoutedEventArgs) Handles btFicheroProgramacion.DefaultButtonClick
        Try
            Dim at As programacionpedagogica_ce = gcProgramacion.GetFocusedRow
            Dim myDialog As New OpenFileDialog
            If at IsNot Nothing AndAlso myDialog.ShowDialog Then
                Dim doc As Byte() = System.IO.File.ReadAllBytes(myDialog.FileName)
                at.NombreFichero = Path.GetFileName(myDialog.FileName)
                at.Fichero = doc
                gcProgramacion.View.CommitEditing()
                gcProgramacion.RefreshRow(gcProgramacion.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' New programming rows default their date to the time from Comun.AhoraMysql.
    ''' </summary>
    Private Sub tvProgramacion_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvProgramacion.InitNewRow
        gcProgramacion.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
    End Sub
    ''' <summary>
    ''' New internal-documentation rows get the same date default.
    ''' </summary>
    Private Sub tvDocumentaciointerna_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvDocumentacionInterna.InitNewRow
        gcDocumentacionInterna.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
    End Sub

    ''' <summary>
    ''' New general-information rows get the same date default.
    ''' </summary>
    Private Sub tvInformacionGeneral_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvInformacionGeneral.InitNewRow
        gcInformacionGeneral.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
    End Sub

End Class
