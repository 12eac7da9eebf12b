' Implements the student editing screen as a user control that a tsWPF.ApCabLin host drives
' through the IApCabLin members. The host first hands itself over with EstableceApCabLin and
' obtains the data context from ObtieneContexto, which also stores it in bd for every handler
' here. It then raises Cargado, EstadoCambiado and AntesGuardar, all of which work on the alumnos
' record held in the host's DataContext. AntesGuardar validates that record, normalises its photo
' and carries withdrawal or reactivation dates down to the student's enrollments, classes and
' reinforcement rows before the host stores it.
Imports tsl5.FuncionesAuxiliares
Imports tsl5.Extensiones
Imports tsl5.Imagen
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports DevExpress.Xpf.Grid
Imports bdGarlaVan.Utilidades
Imports System.ComponentModel
Imports bdGarlaVan
Imports DevExpress.Xpf.Bars
Imports DevExpress.Utils
Imports System.Drawing.Imaging
Imports System.IO

Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below only start receiving events once
    ''' EstableceApCabLin assigns the host.
    ''' </summary>
    Private WithEvents apCL As tsWPF.ApCabLin
    ''' <summary>
    ''' Bound list of expedientes, watched so that rows added through it also reach the student's
    ''' own expedientes collection.
    ''' </summary>
    Private WithEvents blexp As BindingList(Of expedientes)


    Private Sub blexp_AddingNew(sender As Object, e As System.ComponentModel.AddingNewEventArgs) Handles blexp.AddingNew

    End Sub

    ''' <summary>
    ''' Only additions are mirrored. The new row at e.NewIndex is attached to the current student so
    ''' the context tracks it. Other change types are ignored.
    ''' </summary>
    Private Sub bplas_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles blexp.ListChanged
        If e.ListChangedType = ListChangedType.ItemAdded Then
            Dim a = DirectCast(Me.apCL.DataContext, alumnos)

            a.expedientes.Add(blexp(e.NewIndex))
        End If
    End Sub

    ''' <summary>
    ''' After the grid deletes its current row, the same object is removed from blexp. A removal
    ''' does not raise ItemAdded, so the handler above leaves it alone.
    ''' </summary>
    Private Sub gc_DespuesEliminar(gc As tsGridControl) Handles gcExpediente.DespuesEliminar
        Me.blexp.Remove(DirectCast(gc.CurrentItem, expedientes))
    End Sub


    ''' <summary>
    ''' Rejects the save by setting Cancelar, and reports one message per failed check under an
    ''' "Almacenar-..." key. Later checks create the table only if no earlier check did, so several
    ''' errors can be returned together.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Try
            Dim a = CType(Me.apCL.DataContext, alumnos)

            ' A document made only of spaces becomes Nothing, so it is stored as null instead of
            ' blanks.
            If a.DocumentoIdentidad IsNot Nothing AndAlso a.DocumentoIdentidad.Trim = "" Then a.DocumentoIdentidad = Nothing


            'comprobación de email
            If a.email1.NothingAVacio.Trim <> "" AndAlso Not a.email1.EsEmailValido Then
                MensajesError = New Hashtable
                MensajesError.Add("Almacenar-email1", "El email1 es incorrecto.")
                Cancelar = True
            End If
            ' An empty address is allowed; only a non-blank address that fails EsEmailValido
            ' blocks the save.
            If a.email2.NothingAVacio.Trim <> "" AndAlso Not a.email2.EsEmailValido Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-email2", "El email2 es incorrecto.")
                Cancelar = True
            End If
            If a.EmailAlumno.NothingAVacio.Trim <> "" AndAlso Not a.EmailAlumno.EsEmailValido Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-emailAlumno", "El email del alumno es incorrecto.")
                Cancelar = True
            End If

            ' The photo is mandatory only while inserting. When modifying, a record with no image
            ' passes this check.
            If a.ficheros Is Nothing OrElse a.ficheros.Fichero Is Nothing Then
                If Me.apCL.Estado = tsWPF.EstadosCablin.Insertar Then
                    If MensajesError Is Nothing Then MensajesError = New Hashtable
                    MensajesError.Add("Almacenar-Foto", "La fotografía es obligatoria")
                    Cancelar = True
                End If
            Else
                Try
                    ' An image wider or taller than 300 pixels is re-encoded as JPEG within a
                    ' 300x300 size, and those bytes replace the original. For example, 600x400 is
                    ' rewritten, while 300x200 keeps its original bytes and format.
                    Using msOrigen As New MemoryStream(a.ficheros.Fichero), img As System.Drawing.Image = System.Drawing.Image.FromStream(msOrigen)
                    If img.Width > 300 Or img.Height > 300 Then
                        Using im As System.Drawing.Image = ResizeImage(img, New System.Drawing.Size(300, 300), True), ms As New System.IO.MemoryStream
                        im.Save(ms, ImageFormat.Jpeg)
                        a.ficheros.Fichero = ms.ToArray
                        End Using
                    End If
                    End Using

                Catch ex As Exception
                    ' Bytes that cannot be decoded as an image cancel the save only while
                    ' inserting. When modifying, the exception is absorbed and the stored bytes
                    ' are left as they are.
                    If Me.apCL.Estado = tsWPF.EstadosCablin.Insertar Then
                        If MensajesError Is Nothing Then MensajesError = New Hashtable
                        MensajesError.Add("Almacenar-Foto", "La fotografía es obligatoria, y la actual parece dañada. Adjunte otra de nuevo.")
                        Cancelar = True
                    End If
                End Try
            End If


            'si se ha dado de baja, al alumno y a las matrículas no anuladas, se les pone fecha de baja manual
            If a.FechaBaja IsNot Nothing Then
                ' Only rows still open (FechaBaja Nothing) take the student's withdrawal date and
                ' cause, so rows closed earlier keep their own values.
                For Each mt In a.matriculas.Where(Function(mt1) mt1.FechaBaja Is Nothing)
                    mt.FechaBaja = a.FechaBaja
                    mt.idCausaBaja = a.idCausaBaja
                Next
                For Each ac In a.alumnosclases.Where(Function(ac1) ac1.FechaBaja Is Nothing)
                    ac.FechaBaja = a.FechaBaja
                    ac.idCausa = a.idCausaBaja
                Next
                Dim hoy = Now.Date
                ' Reinforcement rows get this fixed cause rather than the student's. First throws
                ' if the code is absent from enumeraciones.
                Dim idCausaBaja = bd.enumeraciones.First(Function(x) x.Codigo = "CABACR.DESCONOCIDO").idEnumeracion

                ' Reinforcements that have already ended are left untouched. A row whose FechaFin
                ' is before today or equal to it is skipped, while one with no FechaFin or a later
                ' FechaFin is closed.
                For Each ar In a.alumnosrefuerzos.Where(Function(x) x.FechaBaja Is Nothing AndAlso (x.FechaFin Is Nothing OrElse x.FechaFin > hoy))
                    ar.FechaBaja = a.FechaBaja
                    ar.idCausaBaja = idCausaBaja
                Next
                For Each ar In a.alumnosgruporefuerzo.Where(Function(x) x.FechaBaja Is Nothing)
                    ar.FechaBaja = a.FechaBaja
                    ar.idCausaBaja = idCausaBaja
                Next

            End If

            ' The creator or modifier user is stamped only when no check has cancelled the save.
            If Not Cancelar Then
                If Me.apCL.Estado = tsWPF.EstadosCablin.Insertar Then
                    a.idUsuarioCreador = Me.apCL.dsc.idUsuario
                Else
                    a.idUsuarioModificador = Me.apCL.dsc.idUsuario
                End If
            End If

            'comprobar forma de pago. Si es domiciliacion, y no tiene documento de identidad, ni de facturación, se informa de ello, pero se sigue almacenando
            Dim idfor = a.idFormaPago

            If idfor = (From en In bd.enumeraciones Where en.Codigo = "FP.DOMICILIACION" Select en.idEnumeracion).First() Then
                If a.DocumentoIdentidadFacturacion.NothingAVacio = "" And a.DocumentoIdentidad = "" Then
                    DevExpress.Xpf.Core.DXMessageBox.Show("Si se tiene los recibos domiciliados, debería rellenar el documento de identidad del alumno, o el de facturación", "Atención")
                End If
            End If


            ' FechaPrimeraMatricula only ever moves earlier. If the earliest dated enrollment
            ' precedes the stored value, it replaces it. A later one leaves it unchanged, and a
            ' missing value is filled in.
            If a.matriculas.Where(Function(x) x.Fecha IsNot Nothing).Count > 0 Then
                Dim Fecha = a.matriculas.Where(Function(x) x.Fecha IsNot Nothing).OrderBy(Function(x) x.Fecha).First().Fecha
                If a.FechaPrimeraMatricula IsNot Nothing Then
                    If Fecha < a.FechaPrimeraMatricula Then
                        'si la fecha mínima de las matrículas es anterior a la fecha de primera matrícula, se actualiza
                        a.FechaPrimeraMatricula = Fecha
                    End If
                Else
                    a.FechaPrimeraMatricula = Fecha
                End If
            End If

            ' Reactivation case: FechaBaja was changed and is now Nothing. The original value is
            ' read from the ObjectStateManager entry. Enrollments and classes whose FechaBaja
            ' equals it were presumably closed by the withdrawal above, and they reopen. Their
            ' causes and the reinforcement rows are not reverted.
            If Me.apCL.Estado = EstadosCablin.Modificar Then
                'puede ocurrir que haya dado de baja una matrícula, y quiera volver a activar el alumno
                Dim oSE = bd.ObjectStateManager.GetObjectStateEntry(a)
                If oSE.State = EntityState.Modified AndAlso oSE.GetModifiedProperties.Contains("FechaBaja") AndAlso a.FechaBaja Is Nothing Then
                    ' A null original comes back as DBNull, which this test filters out before
                    ' converting to Nullable(Of Date).
                    If oSE.OriginalValues("FechaBaja").GetType Is GetType(System.DBNull) = False Then
                        Dim FechaBajaAnterior As Nullable(Of Date) = oSE.OriginalValues("FechaBaja")
                        If FechaBajaAnterior IsNot Nothing Then
                            'volver a poner la matrícula en activo
                            Dim lmt = a.matriculas.Where(Function(x) x.FechaBaja = FechaBajaAnterior).ToList
                            For Each x In lmt
                                x.FechaBaja = Nothing
                            Next
                            'clases
                            Dim Clases = a.alumnosclases.Where(Function(x) x.FechaBaja = FechaBajaAnterior)
                            For Each ac In Clases
                                ac.FechaBaja = Nothing
                            Next

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Removes the economic tabs when the user lacks consult permission on AP.DATOSECONOMICOS, and
    ''' removes the confidential column when the user lacks it on CONFIDENCIALIDAD. The three email
    ''' editors are set to normal casing so addresses keep the case typed.
    ''' </summary>
    Private Sub apCL_Cargado() Handles apCL.Cargado
        If Comun.ObtienePermisos(bd, "AP.DATOSECONOMICOS", apCL.dsc.idUsuario).Consultar = False Then
            tcPestañas.Items.Remove(tifacturas)
            tcPestañas.Items.Remove(tiDatosEconomicos)
        End If
        If Not Comun.ObtienePermisos(bd, "CONFIDENCIALIDAD", apCL.dsc.idUsuario).Consultar Then
            gcExpediente.Columns.Remove(gcConfidencial)
        End If

        teEmail1.CharacterCasing = System.Windows.Controls.CharacterCasing.Normal
        teEmail2.CharacterCasing = System.Windows.Controls.CharacterCasing.Normal
        teEmailAlumno.CharacterCasing = System.Windows.Controls.CharacterCasing.Normal

    End Sub

    ''' <summary>
    ''' Insertar sets cash payment and attaches an empty "Foto" ficheros entity. Its Fichero stays
    ''' Nothing until an image is loaded, which is what makes AntesGuardar report the missing photo.
    ''' </summary>
    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim a = CType(Me.apCL.DataContext, alumnos)
        Select Case EstadoNuevo
            Case EstadosCablin.Insertar
                'se añade la ficha
                Dim idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FOTO").First().idEnumeracion
                Dim idFormaPago = (From e In bd.enumeraciones Where e.Codigo = "FP.CONTADO").First().idEnumeracion
                'se pone forma de pago al contado por defecto. Aunque lo correcto sería pagar por domiciliación
                a.idFormaPago = idFormaPago
                Dim f = New ficheros With {.Descripcion = "Foto",
                                           .idTipo = idTipo}
                a.ficheros = f
            Case EstadosCablin.Modificar
                ' Shows the latest class computed by UltimaClaseConverter from the student's class
                ' rows.
                teClaseActual.EditValue = New GarlaVan.Convertidores.UltimaClaseConverter().Convert(a.alumnosclases, Nothing, Nothing, Nothing)
                ' A student without a photo gets an empty photo record, so the editor has an
                ' entity to bind to.
                If a.idFicheroFoto Is Nothing Then
                    Dim idTipo = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.FOTO").First().idEnumeracion
                    Dim f = New ficheros With {.Descripcion = "Foto",
                                               .idTipo = idTipo}
                    a.ficheros = f
                End If
                ' A withdrawn student cannot receive a new enrollment from this screen.
                If a.FechaBaja IsNot Nothing Then
                    btNuevaMatricula.IsEnabled = False
                Else
                    btNuevaMatricula.IsEnabled = True
                End If
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Alumnos"
        End Get
    End Property

    ''' <summary>
    ''' Metadata the host uses to identify records: the key field name and the base table.
    ''' </summary>
    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idAlumno"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "alumnos"
        End Get
    End Property

    ''' <summary>
    ''' Must be called before any host event, since the Handles bindings attach through this
    ''' assignment.
    ''' </summary>
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a new context on the first database of the connection and keeps it in bd, which
        ' every handler and query in this control uses.
        bd = NuevaConexion(dcn.BasesDatos(0), True, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Screen-level permissions for AP.ALUMNOS. It needs both bd and apCL to be set first.
        Return Comun.ObtienePermisos(bd, "AP.ALUMNOS", Me.apCL.dsc.idUsuario)
    End Function

End Class
