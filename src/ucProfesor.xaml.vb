Imports bdGarlaVan
Imports System.Data.Objects
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports System.Data.Objects.DataClasses
Imports System.Linq.Expressions
Imports System.IO
Imports tsl5
Imports tsl5.Extensiones
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.XtraScheduler
Imports DevExpress.Xpf.Scheduler
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows

Partial Public Class ucProfesor
    Implements IApCabLin


#Region "Declaraciones"
    ''' <summary>
    ''' Implements the profile screen for a profesor inside the ApCabLin header/line framework,
    ''' which loads the entity through ObtieneDataContext, raises validation, save, delete, print
    ''' and action events handled here, and switches between the Consultando and Editando states.
    ''' Every query and save goes through the shared context bd, and the grids are bound to
    ''' collections of the loaded profesor. Saving also maintains the linked usuarios login record
    ''' and shrinks the photo. The expediente grid works on the list held in blexp. Its document
    ''' editor and viewer both read the focused row into exp first, and Guardar later writes into
    ''' that same exp.
    ''' </summary>
    Private WithEvents blexp As BindingList(Of expedientesprofesores)
    Private WithEvents bd As calnoriaEntities
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Expediente row taken from the grid by the editar, VerDocumento and Examinar paths; Guardar
    ''' writes the edited document into whichever row was stored here last.
    ''' </summary>
    Private exp As expedientesprofesores
    ''' <summary>
    ''' Appointments shown in the scheduler; ObtieneTodosRegistrosAgenda replaces this list on each
    ''' call and rebinds the scheduler to it.
    ''' </summary>
    Private RegistrosAgenda As New BindingList(Of CustomEvent)
#End Region
    ''' <summary>
    ''' Deletion is blocked while the profesor still has any clases, because Cancelar is returned as
    ''' True through ByRef to the framework.
    ''' </summary>
    Private Sub apCL_AntesEliminar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar
        Dim bry As profesores = apCL.DataContext
        If bry.clases.Count > 0 Then
            Cancelar = True
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede eliminar un profesor que tiene clases.")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' blexp is built from a ToList copy, so rows added in the grid do not reach the entity on
    ''' their own. Each ItemAdded is linked to the current profesor from both sides so the context
    ''' tracks it and saves it with the profesor.
    ''' </summary>
    Private Sub bplas_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles blexp.ListChanged
        If e.ListChangedType = ComponentModel.ListChangedType.ItemAdded Then
            Dim bry As profesores = apCL.DataContext
            Dim n As expedientesprofesores = blexp.Item(e.NewIndex)
            n.profesores = bry
            bry.expedientesprofesores.Add(n)
        End If
    End Sub
    ''' <summary>
    ''' Runs before the framework saves. It shrinks the photo, validates the user code and password
    ''' fields, then creates or updates the usuarios record tied to the profesor. Any failure sets
    ''' Cancelar and shows the message, so the save does not happen.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Try
            Dim brx As String

            Dim bry As profesores = apCL.DataContext
            If bry.ficheros IsNot Nothing AndAlso bry.ficheros.Fichero IsNot Nothing Then
                ' A photo wider or taller than 300 pixels is re-encoded as JPEG through
                ' Imagen.ResizeImage with a 300x300 target. For example, 1200x800 is resized,
                ' while 300x200 is stored unchanged.
                Using iimagen As Image = Image.FromStream(New System.IO.MemoryStream(bry.ficheros.Fichero))
                    If iimagen.Width > 300 Or iimagen.Height > 300 Then
                        Using imagenp As Image = Imagen.ResizeImage(iimagen, New System.Drawing.Size(300, 300), True)
                            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                            imagenp.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                            bry.ficheros.Fichero = ms.ToArray
                        End Using
                    End If
                End Using
            End If

            ' TryCast gives Nothing for a non-string value, and in VB a Nothing string compares
            ' equal to "", so null and empty fields follow the same branches below.
            brx = TryCast(Me.teCodigoUsuario.EditValue, String)
            Dim passwd As String = TryCast(Me.pbeContraseña.EditValue, String)
            ' An empty password skips both checks. A password with no user code is rejected, and
            ' so is a password that differs from its repetition.
            If passwd = "" Then
            Else
                If brx = "" Then
                    Dim rp3 As New ErrorValidacion("almacenar-usuario", Me.teCodigoUsuario, "El usuario es obligatorio si mete contraseña", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                    Cancelar = True
                    apCL.ErroresValidacion.AgregaError(rp3, Nothing)
                    Exit Sub
                Else
                    Dim reppasswd As String = TryCast(Me.pbeRepeticion.EditValue, String)
                    If Not passwd = reppasswd Then
                        Dim rp2 As New ErrorValidacion("almacenar-contraseña", Me.pbeContraseña, "La contraseña no coincide con la repeticion", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                        Cancelar = True
                        apCL.ErroresValidacion.AgregaError(rp2, Nothing)
                        Exit Sub
                    End If
                End If
            End If

            ' Cancelar is ByRef and may already arrive as True from the caller; in that case no
            ' usuarios work is done.
            If Cancelar Then
                Exit Try
            End If

            ' First throws if the group or the database group named here does not exist, and the
            ' Catch below then cancels the save.
            Dim idGrupo As Integer = (From gu In bd.gruposusuarios Where gu.Descripcion = "PROFESORES").First.idGrupo
            Dim idGrupoBD As Integer = (From gB In bd.grupobd Where gB.Descripcion = "LECTURA/ESCRITURA").First.idGrupoBD
            ' With no user code, a usuarios record is still kept, but with Usuario set to Nothing.
            ' Name, mail account, remote-connection permission, filter type and groups are copied
            ' from the profesor and the screen.
            If brx Is Nothing OrElse brx = "" Then
                If bry.usuarios Is Nothing Then
                    bry.usuarios = New usuarios
                End If
                Dim p = bry.usuarios
                p.Usuario = Nothing
                p.Nombre = bry.Nombre & " " & bry.Apellidos
                If Me.pbeContraseña.EditValue IsNot Nothing AndAlso Me.pbeContraseña.EditValue.ToString <> "" Then
                    ' The password is hashed with tsl5.crypt.SHA1 after a fixed prefix is
                    ' prepended; a blank password field leaves the stored hash as it was.
                    p.SHA1Passwd = tsl5.crypt.SHA1("GarsaNor." & Me.pbeContraseña.EditValue.ToString)
                End If
                p.idCuentaCorreo = bry.idCuentaCorreo
                p.PermisoConexionesRemotas = bry.PermisoConexionesRemotas
                p.TipoFiltrado = Me.cbTipoFiltro.EditValue
                p.idGrupo = idGrupo
                p.idGrupobd = idGrupoBD
            Else
                Dim yaexiste As IQueryable(Of usuarios)
                ' For an unsaved user every record with this code counts as a clash; otherwise the
                ' profesor's own usuarios row is excluded so re-saving the same code passes.
                If bry.idUsuario Is Nothing Then
                    yaexiste = From x In bd.usuarios Where x.Usuario = brx
                Else
                    yaexiste = From x In bd.usuarios Where x.Usuario = brx And x.idUsuario <> bry.idUsuario
                End If
                If yaexiste.Count > 0 Then
                    Dim rp As New ErrorValidacion("almacenar-usuario", Me.teCodigoUsuario, "El código de usuario ya existe. Elija otro", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
                    Cancelar = True
                    apCL.ErroresValidacion.AgregaError(rp, Nothing)
                    Exit Sub
                End If
                If bry.usuarios Is Nothing Then
                    bry.usuarios = New usuarios
                End If
                Dim p = bry.usuarios
                p.Usuario = Me.teCodigoUsuario.EditValue.ToString
                p.Nombre = bry.Nombre & " " & bry.Apellidos
                If Me.pbeContraseña.EditValue IsNot Nothing AndAlso Me.pbeContraseña.EditValue.ToString <> "" Then p.SHA1Passwd = tsl5.crypt.SHA1("GarsaNor." & Me.pbeContraseña.EditValue.ToString)
                p.idCuentaCorreo = bry.idCuentaCorreo
                p.PermisoConexionesRemotas = bry.PermisoConexionesRemotas
                p.TipoFiltrado = Me.cbTipoFiltro.EditValue
                p.idGrupo = idGrupo
                p.idGrupobd = idGrupoBD
            End If
        Catch ex As Exception
            Cancelar = True
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each state change of the framework. Entering Editando loads the user code into its
    ''' editor, gives the profesor an empty Foto record when it has none, and loads the agenda.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(ByVal EstadoAnterior As EstadosCablin, ByVal EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim bry As profesores = Me.apCL.DataContext
        Select Case EstadoNuevo
            Case EstadosCablin.Consultando
                ' Entering Consultando always attaches a new empty Foto ficheros record, whose
                ' idTipo is looked up by the TIPFIC.FOTO code; First throws if that code is
                ' absent.
                Dim idTipoFoto As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FOTO").First.idEnumeracion
                Dim f As New ficheros With {.Descripcion = "Foto", .idTipo = idTipoFoto}
                bry.ficheros = f
            Case EstadosCablin.Editando
                If bry.usuarios IsNot Nothing Then
                    Me.teCodigoUsuario.EditValue = bry.usuarios.Usuario
                End If
                If bry.idFicheroFoto Is Nothing Then
                    Dim idTipoFoto As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FOTO").First.idEnumeracion
                    Dim f As New ficheros With {.Descripcion = "Foto", .idTipo = idTipoFoto}
                    bry.ficheros = f
                End If
                ObtieneTodosRegistrosAgenda()
        End Select
    End Sub
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Profesores"
        End Get
    End Property

    ''' <summary>
    ''' Key column the framework uses to identify the profesor and to pass back as ValorCampoIndice.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idProfesor"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "profesores"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Replaces the context created in the constructor with one for the first database of the given
    ''' connection data; since bd is WithEvents, bd_SavingChanges follows the new context.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    ''' <summary>
    ''' Screen permissions come from the AP.PROFESORES entry for the session user.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.PROFESORES", apCL.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Handles field validation from the framework. The field name comes from the PropiedadesTS of
    ''' the editor's parent, read late-bound, and controls without it are ignored.
    ''' </summary>
    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim propTS As PropiedadesTS = sender.parent.propiedadests
        If propTS IsNot Nothing Then
            Dim bry As profesores = Me.apCL.DataContext
            Dim nombrecampo As String = StringExtensions.NothingAVacio(propTS.NombreCampo).ToLower
            Select Case nombrecampo
                Case "codigopostal", "codigopostalfacturacion"
                    If e.Value IsNot Nothing Then
                        Dim codigopostal As String = e.Value.ToString
                        ' Looks up the municipality for the postal code. When none matches, it
                        ' retries with the first three digits plus 00; for example, 28014 becomes
                        ' 28000. The Length check keeps Substring(0, 3) from failing on codes
                        ' shorter than three characters.
                        Dim municip As IQueryable(Of municipios) = From c In bd.codigospostales Where c.CodigoPostal = codigopostal Select c.municipios
                        If municip.Count = 0 Then 'intento buscar el codigo postal con los tres primeros dígitos más 00
                            If codigopostal.Length > 2 Then
                                codigopostal = codigopostal.Substring(0, 3) & "00"
                                municip = From c In bd.codigospostales Where c.CodigoPostal = codigopostal Select c.municipios
                            End If
                        End If
                        If municip.Count > 0 Then
                            ' Only the first matching municipality is used when the code maps to
                            ' several.
                            bry.CodigoMunicipio = municip.First.CodigoMunicipio
                        End If
                    End If
                Case "codigomunicipio", "codigomunicipiofacturacion"
                    Dim munic = TryCast(e.Value, String)
                    If Not munic = "" Then
                        ' First throws when the municipality code is not in municipios; otherwise
                        ' the province name is shown in ProvinciaPersona.
                        Dim provincia As String = (From m In bd.municipios Where m.CodigoMunicipio = munic).First.provincias.Nombre
                        Me.ProvinciaPersona.EditValue = provincia
                    End If
            End Select
        Else
        End If
    End Sub

    ''' <summary>
    ''' Tab caption is Apellidos followed by Nombre, for example "García Pérez Ana".
    ''' </summary>
    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim per As profesores = Me.apCL.DataContext
        Return per.Apellidos & " " & per.Nombre
    End Function
    ''' <summary>
    ''' Handles the framework's Enlazar event. Clicking descripcion on a clases row opens that class
    ''' in a new ucClase tab of the main window's document group, and editar opens the focused
    ''' expediente document.
    ''' </summary>
    Private Sub Ap_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "descripcion"
                If TypeOf Celda.RowData.Row IsNot clases Then Exit Select
                Dim clase As clases = Celda.RowData.Row
                Dim ucCL As New ucClase
                Dim principal As dxwInicio = Window.GetWindow(Me)
                Comun.AbrirUcCL(ucCL, principal.grupodoc, Nothing, Me.apCL.dcfg, Me.apCL.dcn, 0, Me.apCL.dsc, Me.apCL.OtrosParametros, clase.idClase, True)
            Case "editar"
                ' For the new-item row the object is read by its special handle before committing;
                ' for other rows the edit is committed first and the focused row is read
                ' afterwards.
                If Me.gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                    Me.exp = Me.gcExpediente.GetRow(GridControl.NewItemRowHandle)
                    Me.gcExpediente.View.CommitEditing(True, False)
                Else
                    Me.gcExpediente.View.CommitEditing(True, False)
                    Me.exp = Me.gcExpediente.GetFocusedRow
                End If
                ' The built-in editor opens when the file name is empty or ends in .docx, .odt or
                ' .doc. For example, "acta.pdf" is non-empty, is not .docx and matches neither
                ' .odt nor .doc, so it falls to the external-viewer prompt.
                If Not (Not StringExtensions.NothingAVacio(exp.NombreFichero) = "" AndAlso Not StringExtensions.NothingAVacio(exp.NombreFichero).ToLower.EndsWith(".docx")) OrElse StringExtensions.NothingAVacio(exp.NombreFichero).ToLower.EndsWith(".odt") Or StringExtensions.NothingAVacio(exp.NombreFichero).ToLower.EndsWith(".doc") Then
                    Dim w As dxwEditor
                    Dim ftype As DocumentFormat
                    ' With no stored bytes the editor starts with an empty document. Otherwise the
                    ' format is chosen from the extension, and the same format is used for loading
                    ' and saving.
                    If exp.Fichero Is Nothing Then
                        w = New dxwEditor(Nothing, AddressOf Guardar, Nothing, False)
                    Else
                        Select Case System.IO.Path.GetExtension(exp.NombreFichero.ToLower)
                            Case ".docx"
                                ftype = DocumentFormat.OpenXml
                            Case ".doc"
                                ftype = DocumentFormat.Doc
                            Case ".odt"
                                ftype = DocumentFormat.OpenDocument
                        End Select
                        w = New dxwEditor(New System.IO.MemoryStream(exp.Fichero), ftype, ftype, AddressOf Guardar, Nothing, False)
                    End If
                    w.ShowDialog()
                Else
                    ' Opening externally reuses VerDocumento. Changes made in that external
                    ' program are not written back to exp.
                    If DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", System.Windows.MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        VerDocumento(Nothing, Nothing)
                    End If
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Save callback passed to dxwEditor. When apCL.Guardar returns True it stops without storing
    ''' anything; otherwise the document bytes go into exp and bd is saved.
    ''' </summary>
    Private Sub Guardar(ms As MemoryStream)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub
        If StringExtensions.NothingAVacio(exp.NombreFichero) = "" Then
            ' The prompt repeats until a non-empty name is entered, and .docx is appended when it
            ' is missing; for example, "acta" becomes "acta.docx".
            Do
                exp.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While exp.NombreFichero = ""
            If Not exp.NombreFichero.EndsWith(".docx") Then
                exp.NombreFichero &= ".docx"
            End If
        End If
        exp.Fichero = ms.ToArray
        ' Fecha is set to the local clock here, while new rows get their default date from
        ' Comun.AhoraMysql.
        exp.Fecha = Now()
        bd.SaveChanges()
    End Sub
    ''' <summary>
    ''' Fills the combo boxes and the framework's template and action lists from bd. The first
    ''' template found, if any, and action 1 are preselected.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Me.cbPoblacion.ItemsSource = bdGarlaVan.poblaciones.ObtieneListaPoblaciones(bd)
        Dim lEnumeraciones = From e In bd.enumeraciones
        Dim lSexo As List(Of bdGarlaVan.enumeraciones) = (From x In lEnumeraciones Where x.gruposenumeraciones.Grupo = "SEXO").ToList
        Me.cbSexo.ItemsSource = lSexo
        Dim lcentros As List(Of centrosacademicos) = (From c In bd.centrosacademicos Select c).ToList
        Me.cbCentro.ItemsSource = lcentros
        Me.cbPermisoCentro.ItemsSource = lcentros
        Me.cbCuenta.ItemsSource = (From c In bd.cuentascorreo Select c).ToList
        Me.cbTipoFiltro.ItemsSource = Comun.ListaTipoFiltrado
        Dim lPlantillas As List(Of Plantilla) = Comun.ObtienePlantillas(bd, New String() {"GRUPLA.AV-PROFESORES"}, False)
        Me.apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = lPlantillas
        ' Only templates of the GRUPLA.AV-PROFESORES group are offered, which matches the only
        ' case apCL_ImprimirPlantilla prints.
        If lPlantillas.Count > 0 Then Me.apCL.ContenedorCL.bePlantilla.EditValue = lPlantillas.First.idPlantilla
        Me.cbProfesorSustituto.ItemsSource = (From x In bd.profesores).ToList
        Dim acciones = New List(Of Accion)
        ' Action 1 is the only entry here and the only case apCL_EjecutarAccion acts on.
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR CORREO DE CLASE ONLINE PARA PROFESOR DE HOY"})
        Me.apCL.ContenedorCL.cbAcciones.ItemsSource = acciones
        Me.apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion
    End Sub

    ''' <summary>
    ''' Builds the entity for the framework. A Nothing key gives a new profesor; otherwise First
    ''' loads it by idProfesor and throws if it is missing. Missing photo and usuarios records are
    ''' created so the bound editors always have a target.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim idPersona As Integer
        Dim ucprf As profesores
        If ValorCampoIndice Is Nothing Then
            ucprf = New profesores
        Else
            idPersona = ValorCampoIndice
            ucprf = (From p In bd.profesores Where p.idProfesor = idPersona).First
        End If
        If ucprf.idFicheroFoto Is Nothing Then
            Dim idTipoFoto As Integer = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FOTO").First.idEnumeracion
            Dim f As New ficheros With {.Descripcion = "Foto", .idTipo = idTipoFoto}
            ucprf.ficheros = f
            Me.Foto.DataContext = ucprf
        End If
        If ucprf.usuarios Is Nothing Then
            ucprf.usuarios = New usuarios
        End If

        ' Classes are shown newest academic year first, then by description.
        Me.gcClase.ItemsSource = ucprf.clases.OrderByDescending(Function(x) x.cursos.CursoAcademico).ThenBy(Function(x) x.Descripcion).ToList
        Me.gcCentros.ItemsSource = ucprf.usuarios.centrosacademicosautorizados
        Me.gcFaltasAsistencia.ItemsSource = ucprf.faltasasistenciaprofesores
        Me.gcMaterialEntregadoAnt.ItemsSource = ucprf.materialentregado
        Me.gcMaterialEntregado.ItemsSource = ucprf.movimientosproductos
        ' Users without Consultar on CONFIDENCIALIDAD get a blexp without any Confidencial record.
        Dim perm As Permisos = Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario)
        If perm.Consultar Then
            blexp = New BindingList(Of expedientesprofesores)(ucprf.expedientesprofesores.ToList)
        Else
            blexp = New BindingList(Of expedientesprofesores)(ucprf.expedientesprofesores.Where(Function(x) x.Confidencial = False).ToList)
        End If
        Me.gcExpediente.ItemsSource = blexp
        ' Mail is listed when it was logged for this profesor under PROFESORES or was sent to
        ' either of its two email addresses, compared case-insensitively.
        Me.gcCorreos.ItemsSource = (From x In bd.correos Where (x.Aplicacion = "PROFESORES" And x.idAplicacion = ucprf.idProfesor) Or x.Destinatario.ToLower = ucprf.email1.ToLower Or x.Destinatario.ToLower = ucprf.email2.ToLower).ToList
        Return ucprf
    End Function
    ''' <summary>
    ''' Every save through bd reloads the shared professor list held by Comun.
    ''' </summary>
    Private Sub bd_SavingChanges(ByVal sender As Object, e As EventArgs) Handles bd.SavingChanges
        Comun.CargaListaProfesores(bd)
    End Sub

    ''' <summary>
    ''' Rotates the stored photo 90 degrees clockwise and stores it again as JPEG; each click adds
    ''' another quarter turn.
    ''' </summary>
    Private Sub btRotar_Click(sender As Object, e As RoutedEventArgs)
        Dim bry As profesores = apCL.DataContext
        If bry.ficheros IsNot Nothing AndAlso bry.ficheros.Fichero IsNot Nothing Then
            Try
                Using iimagen As Image = Image.FromStream(New System.IO.MemoryStream(bry.ficheros.Fichero))
                    iimagen.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream()
                    iimagen.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                    bry.ficheros.Fichero = ms.ToArray
                End Using
            Catch ex As Exception
                DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            End Try
        End If
    End Sub

    Private Sub btCapturar_Click(sender As Object, e As RoutedEventArgs)
        Dim cliente As profesores = apCL.DataContext
        ' A DocumentoIdentidad of only blanks is cleared to Nothing before the capture.
        If cliente.DocumentoIdentidad IsNot Nothing AndAlso cliente.DocumentoIdentidad.Trim = "" Then cliente.DocumentoIdentidad = Nothing
        Try
            Dim devices = wcc.GetVideoCaptureDevices().ToList
            If devices.Count = 0 Then Throw New Exception("No existe ninguna cámara conectada al ordenador")
            ' The last capture device listed is used, and a pause of 500 ms comes before the first
            ' frame is read.
            wcc.StartCapture(devices(devices.Count - 1))
            System.Threading.Thread.Sleep(500)
            Dim ms As New System.IO.MemoryStream
            Dim bmp As Bitmap = Nothing
            bmp = wcc.GetCurrentImage()
            bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
            bmp.Dispose()
            Dim b As Byte() = ms.ToArray()
            ' A JPEG smaller than 6144 bytes leads to a restart of the capture and a second frame,
            ' which is stored without a further check.
            If b.Length < 6144 Then
                wcc.StopCapture()
                System.Threading.Thread.Sleep(500)
                wcc.StartCapture(devices(devices.Count - 1))
                System.Threading.Thread.Sleep(200)
                bmp = wcc.GetCurrentImage()
                ms.SetLength(0)
                bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                bmp.Dispose()
                b = ms.ToArray
            End If
            cliente.ficheros.Fichero = b
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Capture is stopped on every path, and any error from stopping is ignored so it
            ' cannot hide the message above.
            Try
                wcc.StopCapture()
            Catch

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Prints the chosen template for the current profesor. OverwriteChanges makes the template
    ''' query reload values from the database. Only templates whose group code is
    ''' GRUPLA.AV-PROFESORES are printed; others are silently skipped.
    ''' </summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Try
            Dim lp As New List(Of profesores)
            bd.plantillas.MergeOption = MergeOption.OverwriteChanges
            Dim p As plantillas = (From x In bd.plantillas Where x.idPlantilla = idPlantilla).First
            Dim t As String = p.enumeraciones.Codigo
            Dim clPro As profesores = apCL.DataContext
            ' Templates PROF.ME and PROF.RM print a receipt for material, so at least one row of
            ' gcMaterialEntregado must be selected; the selected movements are passed through
            ' ProductosEntregadosAImprimir.
            If p.Codigo = "PROF.ME" Or p.Codigo = "PROF.RM" Then
                If Me.gcMaterialEntregado.SelectedItems Is Nothing OrElse Me.gcMaterialEntregado.SelectedItems.Count = 0 Then
                    Throw New Exception("Es necesario marcar el material entregado para la impresión del recibo")
                End If
                clPro.ProductosEntregadosAImprimir = Me.gcMaterialEntregado.ElementosSeleccionados.Cast(Of movimientosproductos).ToList
            End If
            lp.Add(clPro)
            Select Case t
                Case "GRUPLA.AV-PROFESORES"
                    Informes.ImprimeInforme(p, lp)
            End Select
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    ''' <summary>
    ''' Opens the focused expediente document with Comun.IniciaFichero, but only when both a name
    ''' and bytes are stored.
    ''' </summary>
    Private Sub VerDocumento(sender As Object, e As RoutedEventArgs)
        Try
            If Me.gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                Me.exp = Me.gcExpediente.GetRow(GridControl.NewItemRowHandle)
                Me.gcExpediente.View.CommitEditing(True, False)
            Else
                Me.gcExpediente.View.CommitEditing(True, False)
                Me.exp = Me.gcExpediente.GetFocusedRow
            End If
            If exp IsNot Nothing AndAlso exp.NombreFichero IsNot Nothing AndAlso exp.Fichero IsNot Nothing Then
                Comun.IniciaFichero(exp.Fichero, exp.NombreFichero)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a file from disk into the focused expediente row. Only the bare file name is kept, and
    ''' the row is committed and refreshed so the grid shows the new name.
    ''' </summary>
    Private Sub Examinar(sender As Object, e As RoutedEventArgs) Handles btFichero.DefaultButtonClick
        Try
            If Me.gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                Me.exp = Me.gcExpediente.GetRow(GridControl.NewItemRowHandle)
                Me.gcExpediente.View.CommitEditing(True, False)
            Else
                Me.gcExpediente.View.CommitEditing(True, False)
                Me.exp = Me.gcExpediente.GetFocusedRow
            End If
            Dim openDialog2 As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
            If exp IsNot Nothing AndAlso openDialog2.ShowDialog() Then
                Dim a() As Byte = IO.File.ReadAllBytes(openDialog2.FileName)
                exp.NombreFichero = IO.Path.GetFileName(openDialog2.FileName)
                exp.Fichero = a
                Me.gcExpediente.View.CommitEditing()
                Me.gcExpediente.RefreshRow(Me.gcExpediente.View.FocusedRowHandle)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Once the framework has loaded, the scheduler types are set. Users without Consultar on
    ''' CONFIDENCIALIDAD lose the Confidencial column, which matches the filtering of blexp.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        AgendaAcademia.EstableceTiposRegistroAgenda(Me.schctrl, "")
        Dim perm As Permisos = Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario)
        If Not perm.Consultar Then
            Me.gcExpediente.Columns.Remove(Me.gcConfidencial)
        End If
    End Sub

    ''' <summary>
    ''' New expediente rows take their date from Comun.AhoraMysql(bd) and not from the local clock.
    ''' </summary>
    Private Sub tvExpediente_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvExpediente.InitNewRow
        Me.gcExpediente.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
    End Sub

    ''' <summary>
    ''' Opens a context before the framework supplies one, so permissions can be read at
    ''' construction. Without Otros on PL.ADMINISTRADORES the expediente tab is hidden.
    ''' </summary>
    Public Sub New()
        MyBase.New
        InitializeComponent()
        bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), False, False)
        Dim p As Permisos = Comun.ObtienePermisos(bd, "PL.ADMINISTRADORES", Comun.dsc.idUsuario)
        If Not p.Otros Then
            Me.tiExpediente.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

#Region "Agenda"
    ''' <summary>
    ''' Appointments can never be dragged in this agenda.
    ''' </summary>
    Private Sub schctrl_AllowAppointmentDrag(sender As Object, e As AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentDrag
        e.Allow = False
    End Sub

    ''' <summary>
    ''' Replaces the scheduler's edit form with ucRegistroAgenda.
    ''' </summary>
    Private Sub schctrl_EditAppointmentFormShowing(sender As Object, e As EditAppointmentFormEventArgs)
        e.Form = New ucRegistroAgenda(Me.schctrl, e.Appointment, Nothing)
    End Sub

    ''' <summary>
    ''' Loads every agenda entry of the current profesor into a new list through AgendaAcademia and
    ''' binds it as the scheduler's data source, dropping the entries shown before.
    ''' </summary>
    Private Sub ObtieneTodosRegistrosAgenda()
        Dim x As profesores = apCL.DataContext
        RegistrosAgenda = New BindingList(Of CustomEvent)
        AgendaAcademia.ObtieneAgendaProfesor(bd, x.idProfesor, Me.RegistrosAgenda, Me.schctrl, Nothing, Nothing)
        Me.schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
    End Sub

    ''' <summary>
    ''' Resizing is allowed only when the appointment's Modificable custom field is true; CBool
    ''' throws if the field holds a value it cannot convert.
    ''' </summary>
    Private Sub schctrl_AppointmentResizing(sender As Object, e As AppointmentResizeEventArgs) Handles schctrl.AppointmentResizing
        e.Allow = CBool(e.EditedAppointment.CustomFields.Item("Modificable"))
        e.Handled = True
    End Sub

#End Region


    ''' <summary>
    ''' Runs the action picked in the framework's list. Action 1 asks the profesor entity to
    ''' generate today's online-class mail, and any other id does nothing.
    ''' </summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim u As profesores = apCL.DataContext
                    u.GeneraCorreoClaseOnline(Nothing, Nothing)
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
                End Try
            Case Else

        End Select
    End Sub
End Class
