' Edits one mail account row of the cuentascorreo table inside the tsWPF header-line host by
' implementing IApCabLin. EstableceApCabLin hands in the host, whose AntesGuardar and
' ValidarControl events are wired to the handlers below. ObtieneContexto fills the shared bd
' context that ObtieneDataContext and ObtienePermisos both query, so it needs to run before them.
' ObtieneDataContext builds a blank account or loads one by idCuenta, and ObtieneTituloPestaña
' reads the sender address from the host's DataContext.
Imports tsWPF
Imports bd = bdGarlaVan.Utilidades
Imports System.Data.Entity


Public Class ucCuentaCorreo : Implements IApCabLin

    ''' <summary>
    ''' Shared by ObtieneDataContext and ObtienePermisos; it stays Nothing until ObtieneContexto
    ''' assigns it.
    ''' </summary>
    Dim bd As bdGarlaVan.calnoriaEntities

#Region "Campos"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses receive events from whichever ApCabLin
    ''' EstableceApCabLin assigns.
    ''' </summary>
    WithEvents apCL As tsWPF.ApCabLin
#End Region

#Region "Eventos"

    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
    End Sub

#End Region

#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Cuenta de Correo"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            ' Key column name; ObtieneDataContext filters on the same idCuenta property.
            Return "idCuenta"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "cuentascorreo"
        End Get
    End Property
#End Region

#Region "Sobrecargas"
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        ' Each call replaces bd with a fresh context built from the first entry of dcn.BasesDatos,
        ' so entities loaded earlier belong to the previous context.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' apCL must already be set, since the user id for the AP.CUENTASCORREO lookup comes from
        ' its dsc.
        Return Comun.ObtienePermisos(bd, "AP.CUENTASCORREO", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        ' The host's DataContext must be a cuentascorreo, or this implicit conversion throws.
        Dim cc As bdGarlaVan.cuentascorreo = apCL.DataContext
        Return cc.Remitente
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim cc As bdGarlaVan.cuentascorreo
        ' A Nothing key means a new record: a detached account is created with SSL set explicitly
        ' to False.
        If ValorCampoIndice Is Nothing Then
            cc = New bdGarlaVan.cuentascorreo
            cc.SSL = False
        Else
            ' DirectCast only unboxes an Integer, so a key passed as a Long or a String throws
            ' InvalidCastException, unlike the CInt conversion used for invoice series.
            Dim cta As Integer = DirectCast(ValorCampoIndice, Integer)
            Dim q = From c In bd.cuentascorreo Select c
                    Where c.idCuenta = cta
                    Select c
            ' First throws InvalidOperationException when no row matches, for example a key of 42
            ' with no account.
            cc = q.First
        End If
        Return cc
    End Function

#End Region

End Class
