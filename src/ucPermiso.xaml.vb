Imports tsWPF

''' <summary>
''' Editor for a single permission record (permisos), opened from ucPermisos.
''' </summary>
Public Class ucPermiso : Implements IApCabLin

    ''' <summary>
    ''' Connection made by ObtieneContexto; EstableceOrigenDatosAuxiliares, ObtieneDataContext and
    ''' ObtienePermisos all query it, so ObtieneContexto must run before them.
    ''' </summary>
    Dim bd As bdGarlaVan.calnoriaEntities

#Region "Campos"
    ''' <summary>
    ''' Set in EstableceApCabLin; WithEvents lets apCL_AntesGuardar handle its AntesGuardar event,
    ''' and its DataContext and dsc are read by later calls.
    ''' </summary>
    WithEvents apCL As tsWPF.ApCabLin
#End Region

#Region "Eventos"
    ''' <summary>ObtienePermisos looks permissions up by their code, so the code is required.</summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
        Dim p As bdGarlaVan.permiso = apCL.DataContext
        ' Trimming makes a code of only spaces count as missing, just like Nothing.
        If p.CodigoPermiso Is Nothing OrElse p.CodigoPermiso.Trim = "" Then
            ' MensajesError is ByRef, so a table created here reaches the caller when none was
            ' passed in.
            If MensajesError Is Nothing Then MensajesError = New Hashtable
            MensajesError.Add("Almacenar-codigopermiso", "El código del permiso es obligatorio.")
            ' Cancelar is ByRef, so the caller sees True and gets the message alongside it.
            Cancelar = True
        End If
    End Sub
#End Region

#Region "Propiedades"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Permiso"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idPermiso"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "permisos"
        End Get
    End Property
#End Region

#Region "Sobrecargas"
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        ' Assigning to the function name sets the result while still letting the next line change
        ' its Eliminar flag before it is returned.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.PERMISOS", apCL.dsc.idUsuario)
        ' As in ucPermisos, permissions are never deleted.
        ObtienePermisos.Eliminar = False
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim p As bdGarlaVan.permiso = apCL.DataContext
        ' The tab shows the permission code, the same field that apCL_AntesGuardar requires before
        ' saving.
        Return p.CodigoPermiso
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
        ' The permission types, the same group that ucCajas offers.
        cbTipo.ItemsSource = (From en In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "TIPPER").ToList
    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional ByVal BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        ' A Nothing index means a new record; the new permiso is returned without being added to
        ' bd here.
        If ValorCampoIndice Is Nothing Then Return New bdGarlaVan.permiso
        ' CInt accepts an Integer, Long or numeric text such as "12"; First then throws if no
        ' permission has that id.
        Dim id As Integer = CInt(ValorCampoIndice)
        Return bd.permisos.First(Function(x) x.idPermiso = id)
    End Function
#End Region

End Class
