' Edits one family record inside the tsWPF.ApCabLin host, which calls the IApCabLin members to get
' the entity context, the permissions, the tab title and the familias entity to bind.
' ObtieneContexto must run before the members that use bd, because it creates that context. The
' host's events let the control refuse to delete families with lodged students, stamp the creating
' or modifying user, and react to clicks on link cells. Those clicks open student or group
' editors, or edit the family's documents, which are kept as bytes plus a file name in
' expedientesfamilias rows and saved through bd.
Imports DevExpress.Xpf.Grid
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Imports System.Data.Entity
Imports tsl5.ExtensionesBD
Imports System.Windows.Markup
Imports tsl5.Extensiones.StringExtensions
Imports DevExpress.Docs
Imports DevExpress.XtraRichEdit
Imports bdGarlaVan
Imports WebEye
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.Utils.Text

Public Class ucFamilia
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Created by ObtieneContexto from the first database of the connection data; permissions,
    ''' new-record dates, lookups and the document save all go through it.
    ''' </summary>
    Dim bd As m3academiaEntities
    WithEvents apCL As tsWPF.ApCabLin
    ''' <summary>
    ''' Expediente row last taken from gcExpediente by the editing, viewing or browsing handlers;
    ''' Guardar writes into whichever row this holds when the editor calls back.
    ''' </summary>
    Dim exp As expedientesfamilias

    ''' <summary>
    ''' Deletion is refused as soon as any alumnosdegrupos row belongs to the family.
    ''' </summary>
    Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
        Dim fa As familias
        fa = apCL.DataContext
        If fa.alumnosdegrupos.Any Then
            DevExpress.Xpf.Core.DXMessageBox.Show("No se puede eliminar una familia que ya tiene alumnos alojados. Ponga en su lugar una fecha de baja.", "Atención")
            Cancelar = True
        End If
    End Sub

    ''' <summary>
    ''' Only one of the two user fields is stamped per save: the creator on a new record, the
    ''' modifier on every later save.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim fa As familias
        fa = apCL.DataContext
        If apCL.Estado = tsWPF.EstadosCablin.Nuevo Then
            fa.idUsuarioCreador = apCL.dsc.idUsuario
        Else
            fa.idUsuarioModificador = apCL.dsc.idUsuario
        End If
    End Sub

    ''' <summary>
    ''' Email text keeps the casing the user types.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        teEmail1.CharacterCasing = CharacterCasing.Normal
        teEmail2.CharacterCasing = CharacterCasing.Normal
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Dim fa As familias
        fa = apCL.DataContext

        Select Case EstadoNuevo
            Case tsWPF.EstadosCablin.Nuevo
            Case tsWPF.EstadosCablin.Edicion
        End Select

    End Sub

    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Familia"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idFamilia"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "familias"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub


    ''' <summary>
    ''' Each call replaces bd with a new connection to the first database in dcn.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.FAMILIAS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim fa As familias
        fa = apCL.DataContext
        Return fa.NombreFamilia
    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub
    ''' <summary>
    ''' A Nothing key builds an unsaved family whose FechaAlta comes from Comun.AhoraMysql on bd.
    ''' Any other key is converted with CInt and must match an existing idFamilia, because First
    ''' throws when none does and the exception is rethrown to the host. Both grids are bound to the
    ''' family's own collections, so they show and edit the rows the context saves.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim fa As familias
        Try
            If ValorCampoIndice Is Nothing Then
                fa = New familias
                fa.FechaAlta = Comun.AhoraMysql(bd)
            Else
                Dim apo As Integer
                apo = CInt(ValorCampoIndice)
                fa = bd.familias.First(Function(f) f.idFamilia = apo)
            End If
            gcAlumnos.ItemsSource = fa.alumnosdegrupos
            gcExpediente.ItemsSource = fa.expedientesfamilias
            Return fa
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on the lowercased field name of the clicked cell. Student and group cells open
    ''' their own editor in the main window's document group, keyed by the row's idAlumno or
    ''' idGrupo.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnos.nombrecompletomayusculas"
                Dim al As alumnosdegrupos
                al = Celda.RowData.Row
                Dim alumno As New ucAlumno
                Dim d As dxwInicio
                d = Window.GetWindow(Me)
                Comun.AbrirUcCL(alumno, d.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, al.idAlumno, True)

            Case "gruposalumnos.descripcion"
                Dim ag As alumnosdegrupos
                ag = Celda.RowData.Row
                Dim ucgrupo As New ucGrupoAlumnos
                Dim d As dxwInicio
                d = Window.GetWindow(Me)
                Comun.AbrirUcCL(ucgrupo, d.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ag.idGrupo, True)

            Case "editar"

                ' On the new-item row the object is taken before committing, because committing
                ' turns it into an ordinary row. On other rows the edit is committed first, so exp
                ' holds the latest values.
                If gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                    exp = CType(gcExpediente.GetRow(GridControl.NewItemRowHandle), expedientesfamilias)
                    gcExpediente.View.CommitEditing(True)
                Else
                    gcExpediente.View.CommitEditing(True)
                    exp = CType(gcExpediente.GetFocusedRow, expedientesfamilias)
                End If


                ' The built-in editor opens when the name is empty or ends in .docx, .odt or .doc,
                ' in any case. For example, "acta.pdf" is not empty and not .docx, so the inner
                ' test is true and its negation false. Neither other ending matches, so the
                ' external-editor prompt appears. "Notas.DOCX" opens the editor.
                If Not (exp.NombreFichero.NothingAVacio <> "" AndAlso Not exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".docx")) OrElse exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".odt") Or exp.NombreFichero.NothingAVacio.ToLower.EndsWith(".doc") Then
                    Dim ed As tsWPF.dxwEditor
                    ' With no stored bytes the editor starts on an empty document. Guardar is the
                    ' callback that receives the edited content.
                    If exp.Fichero Is Nothing Then
                        ed = New tsWPF.dxwEditor(Nothing, AddressOf Guardar, Nothing, False)
                    Else
                        Dim e As DocumentFormat
                        ' The stored extension picks the same format for loading and saving, so a
                        ' .doc file is written back as .doc.
                        Select Case IO.Path.GetExtension(exp.NombreFichero.ToLower)
                            Case ".docx"
                                e = DocumentFormat.OpenXml
                            Case ".doc"
                                e = DocumentFormat.Doc
                            Case ".odt"
                                e = DocumentFormat.OpenDocument
                        End Select
                        ed = New tsWPF.dxwEditor(New MemoryStream(exp.Fichero), e, e, AddressOf Guardar, Nothing, False)
                    End If
                    ed.ShowDialog()
                Else
                    If DevExpress.Xpf.Core.DXMessageBox.Show("El fichero no es un documento word. ¿Desea intentar abrirlo en un editor externo? (Los cambios realizados en él no se guardarán en la B.D.)", "Atención", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes Then
                        VerDocumentoexpediente(Nothing, Nothing)
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Opens the stored bytes through Comun.IniciaFichero. It captures the row in the same order as
    ''' the editing handler.
    ''' </summary>
    Private Sub VerDocumentoexpediente(sender As Object, e As RoutedEventArgs)
        Try
            If gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                exp = CType(gcExpediente.GetRow(GridControl.NewItemRowHandle), expedientesfamilias)
                gcExpediente.View.CommitEditing(True)
            Else
                gcExpediente.View.CommitEditing(True)
                exp = CType(gcExpediente.GetFocusedRow, expedientesfamilias)
            End If
            ' Nothing happens when there is no row, no file name or no content. Errors from
            ' opening the file are shown.
            If exp Is Nothing OrElse exp.NombreFichero Is Nothing OrElse exp.Fichero Is Nothing Then Exit Sub
            Comun.IniciaFichero(exp.Fichero, exp.NombreFichero)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub


    ''' <summary>
    ''' The host saves first, and if its Guardar returns True nothing is stored here.
    ''' </summary>
    Private Sub Guardar(ms As MemoryStream)
        If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub

        If exp.NombreFichero.NothingAVacio = "" Then
            ' The prompt repeats until a name is given, and InputBox returns an empty string on
            ' Cancel, so cancelling asks again. For example, "informe" becomes "informe.docx".
            Do
                exp.NombreFichero = InputBox("Introduzca Nombre del fichero", "Nombre Fichero")
            Loop While exp.NombreFichero = ""
            If Not exp.NombreFichero.EndsWith(".docx") Then exp.NombreFichero &= ".docx"
        End If
        ' The stream's full content replaces the stored bytes. Fecha takes local time, and
        ' SaveChanges writes the row through the same context the family came from.
        exp.Fichero = ms.ToArray

        exp.Fecha = Now

        bd.SaveChanges()
    End Sub


    ''' <summary>
    ''' Stores the chosen file's name, without its folder, and all its bytes in the current
    ''' expediente row. No dialog is shown when no row is selected, and read errors are shown
    ''' instead of thrown.
    ''' </summary>
    Private Sub Examinarexpediente(sender As Object, e As RoutedEventArgs) Handles btFicheroExpediente.DefaultButtonClick
        Try
            If gcExpediente.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                exp = CType(gcExpediente.GetRow(GridControl.NewItemRowHandle), expedientesfamilias)
                gcExpediente.View.CommitEditing(True)
            Else
                gcExpediente.View.CommitEditing(True)
                exp = CType(gcExpediente.GetFocusedRow, expedientesfamilias)
            End If


            Dim dlg As New Microsoft.Win32.OpenFileDialog()
            If exp IsNot Nothing AndAlso dlg.ShowDialog = True Then

                Dim bytes() As Byte = File.ReadAllBytes(dlg.FileName)

                exp.NombreFichero = Path.GetFileName(dlg.FileName)
                exp.Fichero = bytes

                ' Committing and then refreshing the focused row makes the grid show the new file
                ' name at once.
                gcExpediente.View.CommitEditing()
                gcExpediente.RefreshRow(gcExpediente.View.FocusedRowHandle)

            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show("No se pudo leer el fichero: " & ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' New expediente rows start dated with the local time.
    ''' </summary>
    Private Sub tvExpediente_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles tvExpediente.InitNewRow
        gcExpediente.SetCellValue(e.RowHandle, "Fecha", Now)
    End Sub


End Class
