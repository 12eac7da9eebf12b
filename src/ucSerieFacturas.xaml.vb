' Edits one invoice series row of the seriesfacturas table in the tsWPF header-line host through
' IApCabLin. EstableceApCabLin stores the host, whose ValidarControl events reach the handler
' here. ObtieneContexto opens the bd context that ObtieneDataContext and ObtienePermisos rely on,
' so it needs to run first. ObtieneDataContext returns a blank series for a Nothing key or loads
' the matching one, and the series code of the host's DataContext becomes the tab title.
Imports tsWPF
Imports bd = bdGarlaVan.Utilidades
Imports System.Data.Entity

Public Class ucSerieFacturas : Implements IApCabLin

    Dim bd As bdGarlaVan.calnoriaEntities

#Region "Campos"
    WithEvents apCL As tsWPF.ApCabLin
#End Region

#Region "Eventos"
    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' Late-bound: the sender's parent must expose propiedadests or a run-time error occurs,
        ' while a Nothing value skips the field checks.
        Dim pts As tsWPF.PropiedadesTS = sender.parent.propiedadests
        If pts IsNot Nothing Then
            Dim sf As bdGarlaVan.seriesfacturas = apCL.DataContext
            ' Field names are lowered before matching, so any case added here has to use the
            ' lower-case name.
            Select Case pts.NombreCampo.ToLower
            End Select
        End If
    End Sub

#End Region

#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Serie de factura"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idSerieFactura"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "seriesfacturas"
        End Get
    End Property
#End Region

#Region "Sobrecargas"
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        ' Each call replaces bd with a new context on the first entry of dcn.BasesDatos.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' apCL must be set first, since the user id comes from its dsc.
        Return Comun.ObtienePermisos(bd, "AP.seriesfacturas", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim sf As bdGarlaVan.seriesfacturas = apCL.DataContext
        ' The host's DataContext must be a seriesfacturas for this conversion to succeed.
        Return sf.Serie
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
    End Sub

    Public Function ObtieneDataContext(ByVal ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Dim sf As bdGarlaVan.seriesfacturas
        If ValorCampoIndice Is Nothing Then
            ' A Nothing key yields a new series with no properties preset, unlike the mail
            ' account, which presets SSL.
            sf = New bdGarlaVan.seriesfacturas
        Else
            ' CInt converts numeric and numeric-text keys, so a Long 7 or the string "7" both
            ' become 7.
            Dim idSerie As Integer = CInt(ValorCampoIndice)
            Dim q = From s In bd.seriesfacturas Select s
                    Where s.idSerieFactura = idSerie
                    Select s
            ' First throws InvalidOperationException if no series has that id.
            sf = q.First
        End If
        Return sf
    End Function
#End Region

End Class
