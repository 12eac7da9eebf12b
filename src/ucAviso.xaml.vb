' A WPF user control that plugs notices ("avisos") into the ApCabLin header/line host through the
' IApCabLin interface. The host must pass itself in through EstableceApCabLin, and ObtieneContexto
' must run before ObtienePermisos or ObtieneDataContext, because both read the context it stores
' in bd. ObtieneDataContext supplies either a new notice tied to the current user or an existing
' one, which opens read-only once its scheduled time has passed. Before saving a new notice,
' AntesGuardar checks the date and the SMS and email fields, reporting each failed rule under its
' own key.
Imports DevExpress.Xpf.Bars
Imports tsWPF
Imports bdGarlaVan
Imports System.Data.Objects
Imports tsl5.Extensiones
Imports tsl5.Datos
Public Class ucAviso
    Implements IApCabLin

    ''' <summary>
    ''' Set only by ObtieneContexto and read by ObtienePermisos and ObtieneDataContext.
    ''' </summary>
    Dim bd As calnoriaEntities

    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' Checks run only while a record is being created, so edits to existing notices skip them.
    ''' Every failing rule sets Cancelar and adds its own key, so several messages can come back
    ''' together.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim reg As avisos = apCL.DataContext

        If apCL.Estado = EstadosCablin.AltaEnCurso Then
            ' A missing date or a past one both fail. For example, a date one minute before Now is
            ' rejected with the "has passed" message.
            If Not reg.FechaProgramada.HasValue OrElse reg.FechaProgramada.Value < Now Then
                MensajesError = New Hashtable
                MensajesError.Add("Almacenar-fechaprogramada", If(reg.FechaProgramada.HasValue, "La fecha programada no puede haber pasado.", "La fecha programada es obligatoria."))
                Cancelar = True
            End If

            ' This rule and the next one make an SMS recipient and a message required together,
            ' one in each direction.
            If reg.DestinatarioSMS IsNot Nothing AndAlso reg.DestinatarioSMS.Trim <> "" AndAlso reg.Mensaje.NothingAVacio = "" Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-MENSAJEOBLIGATORIO", "El mensaje es obligatorio si tiene un destinatario de SMS.")
                Cancelar = True
            End If

            If reg.Mensaje.NothingAVacio <> "" AndAlso reg.DestinatarioSMS.NothingAVacio = "" Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-DESTINATARIOOBLIGATORIO", "El Destinatario es obligatorio si se rellena el mensaje.")
                Cancelar = True
            End If

            ' This rule and the next one make a subject and at least one of the two emails
            ' required together.
            If reg.Asunto.NothingAVacio <> "" AndAlso reg.email1.NothingAVacio = "" AndAlso reg.email2.NothingAVacio = "" Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-emailsobligatorios", "Es obligatorio introducir un email si el aviso tiene asunto.")
                Cancelar = True
            End If

            If (reg.email1.NothingAVacio <> "" OrElse reg.email2.NothingAVacio <> "") AndAlso reg.Asunto.NothingAVacio = "" Then
                If MensajesError Is Nothing Then MensajesError = New Hashtable
                MensajesError.Add("Almacenar-asuntoobligatorios", "Es obligatorio introducir un asunto si hay destinatarios de correos.")
                Cancelar = True
            End If
        End If
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' Keeps email addresses exactly as typed, without changing their letter case.
        teEmail1.CharacterCasing = Windows.Controls.CharacterCasing.Normal
        teEmail2.CharacterCasing = Windows.Controls.CharacterCasing.Normal
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Dim reg As avisos = apCL.DataContext

        Select Case EstadoNuevo
            Case EstadosCablin.AltaEnCurso

            Case EstadosCablin.Normal

        End Select
    End Sub

    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Avisos"
        End Get
    End Property

    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idAviso"
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "avisos"
        End Get
    End Property

    Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are read for the "AP.ADMINISTRATIVOS" key and the host's current user,
        ' through the context from ObtieneContexto.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim reg As avisos = apCL.DataContext
        Return reg.idAviso.ToString
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Try
            Dim reg As avisos

            ' A Nothing key means a new notice. It belongs to the current user, and email2 is
            ' prefilled with the sender of that user's mail account when one is set.
            If ValorCampoIndice Is Nothing Then
                reg = New avisos
                Dim us = bd.usuarios.First(Function(x) x.idUsuario = Comun.dsc.idUsuario)
                reg.usuarios = us
                If us.idCuentaCorreo IsNot Nothing Then reg.email2 = us.cuentascorreo.Remitente
            Else
                Dim alm As Integer = ValorCampoIndice
                ' First throws if no notice has this id, and the Catch below passes the exception
                ' on.
                reg = bd.avisos.First(Function(c) c.idAviso = alm)

                ' Notices whose time has come by the database server's clock have been sent, so
                ' they open read-only. New ones are checked against the local clock instead.
                If reg.FechaProgramada <= AhoraMysql(bd) Then apCL.EstableceSoloLectura()

            End If

            Return reg
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
