Imports System.Data.SqlClient
Imports DevExpress.Xpf.Editors
Imports tsWPF
Imports bdGarlaVan
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.XtraEditors
Imports tsl5


''' <summary>
''' A user-editing screen that an ApCabLin container drives through IApCabLin. The container hands
''' itself over in EstableceApCabLin and then calls ObtieneContexto, which creates the entity
''' context kept in bd. ObtieneDataContext, EstableceOrigenDatosAuxiliares and ObtienePermisos all
''' query bd, so they only work after that call. ObtieneDataContext returns a new or stored usuarios
''' record and fills the group list and centres grid for it. The password and repetition editors are
''' checked as they are edited and again before saving, when a matching password is hashed into the
''' record.
''' </summary>
Public Class ucUsuario
    Implements IApCabLin
    ''' <summary>
    ''' Entity context shared by every query in this class; it stays Nothing until ObtieneContexto
    ''' runs.
    ''' </summary>
    Dim bd As calnoriaEntities
    WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Setting the ByRef Cancelar to True stops the save; both checks below report under the same
    ''' key "almacenar-contraseña".
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef errores As Hashtable) Handles apCL.AntesGuardar

        Dim usr As usuarios = apCL.DataContext

        Dim Contraseña As String = TryCast(pbeContraseña.EditValue, String)

        ' Only a new user must have a password. When editing, an empty password skips the hashing
        ' below, so the stored SHA1Passwd is kept.
        If apCL.Estado = EstadosCablin.Añadiendo Then
            If Contraseña = "" Then
                Dim ev As New ErrorValidacion("almacenar-contraseña", Me.pbeContraseña, "La contraseña es obligatoria")
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(ev)
            End If
        End If

        ' TryCast yields Nothing for a non-string value, and VB compares Nothing as equal to "",
        ' so both mean no password was typed.
        If Contraseña <> "" Then
            Dim rep As String = TryCast(pbeRepeticion.EditValue, String)

            If Contraseña <> rep Then
                Dim ev As New ErrorValidacion("almacenar-contraseña", Me.pbeContraseña, "La contraseña no coincide con la repeticion")
                Cancelar = True
                apCL.ErroresValidacion.AgregaError(ev)
            Else
                ' The hash covers a fixed prefix joined to the password: typing "abc" hashes
                ' "GarsaNor.abc". Any login check must build the same string.
                Dim sha As String = crypt.SHA1("GarsaNor." & Contraseña)
                usr.SHA1Passwd = sha
                ' This runs whenever a matching password is accepted, for new and existing users
                ' alike.
                usr.idGrupobd = 1

            End If
        End If
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        ' Late-bound lookup on the editor's parent; a parent without that member fails at run
        ' time.
        Dim propiedad As PropiedadesTS = sender.parent.propiedadests

        If propiedad IsNot Nothing Then
            Dim oUsu As usuarios = apCL.DataContext
            Select Case propiedad.NombreCampo.ToLower

            End Select
        End If
    End Sub
    Public ReadOnly Property Titulo() As String Implements IApCabLin.Titulo
        Get
            Return "Usuario"
        End Get
    End Property
    Public ReadOnly Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return "idUsuario"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "usuarios"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database listed in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        ObtieneContexto = bd

    End Function

    ''' <summary>
    ''' Checked only while the container has ValidarControles on. A new record with no Nombre yet is
    ''' skipped, and outside add mode any "contraseña" error is cleared.
    ''' </summary>
    Private Sub pbeContraseña_Validate(sender As Object, e As ValidationEventArgs) Handles pbeContraseña.Validate
        If apCL.ValidarControles Then
            If apCL.Estado = EstadosCablin.Añadiendo Then
                Dim usr As usuarios = apCL.DataContext
                If usr.Nombre Is Nothing Then Exit Sub

                Dim NuevaContraseña As String = TryCast(e.Value, String)

                If NuevaContraseña = "" Then
                    Dim ev As New ErrorValidacion("contraseña", Me.pbeContraseña, "La contraseña es obligatoria")
                    apCL.ErroresValidacion.AgregaError(ev, e)
                    e.IsValid = False
                Else
                    apCL.ErroresValidacion.EliminaError("contraseña")
                End If
            Else
                apCL.ErroresValidacion.EliminaError("contraseña")

            End If


        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the password check, but here a missing Nombre clears the error, and outside
    ''' add mode nothing is touched.
    ''' </summary>
    Private Sub pbeRepeticion_Validate(sender As Object, e As ValidationEventArgs) Handles pbeRepeticion.Validate
        If apCL.ValidarControles Then
            If apCL.Estado = EstadosCablin.Añadiendo Then
                Dim usr As usuarios = apCL.DataContext
                If usr.Nombre IsNot Nothing Then
                    Dim NuevaRepeticion As String = TryCast(e.Value, String)

                    If NuevaRepeticion = "" Then
                        Dim ev As New ErrorValidacion("repeticion", Me.pbeRepeticion, "La repetición es obligatoria")
                        apCL.ErroresValidacion.AgregaError(ev, e)
                        e.IsValid = False
                    Else
                        apCL.ErroresValidacion.EliminaError("repeticion")

                    End If
                Else

                    apCL.ErroresValidacion.EliminaError("repeticion")
                End If
            End If

        End If


    End Sub
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the "AP.PERMISOS" entry for the logged-in user held in apCL.dsc.
        Return Comun.ObtienePermisos(bd, "AP.PERMISOS", apCL.dsc.idUsuario)
    End Function
    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim usr As usuarios = apCL.DataContext
        ' A new user has no name yet, so the tab title is Nothing until one is entered.
        Return usr.Nombre
    End Function
    ''' <summary>
    ''' Nothing means a new record. Otherwise First throws if no user has that id.
    ''' </summary>
    Public Overloads Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim usr As usuarios
        Dim gruposusuarios As List(Of gruposusuarios)
        If ValorCampoIndice Is Nothing Then
            usr = New usuarios
            gruposusuarios = (From g In bd.gruposusuarios Where g.Descripcion.ToUpper <> "PROFESORES").ToList
        Else
            Dim cgt As Integer = ValorCampoIndice
            usr = (From p In bd.usuarios Where p.idUsuario = cgt).First
            ' Group choices depend on the current group, compared case-insensitively. A user in a
            ' group described "Profesores" may only pick such groups, and every other user gets
            ' all groups except those.
            If usr.gruposusuarios.Descripcion.ToUpper = "PROFESORES" Then
                gruposusuarios = (From g In bd.gruposusuarios Where g.Descripcion.ToUpper = "PROFESORES").ToList
            Else
                gruposusuarios = (From g In bd.gruposusuarios Where g.Descripcion.ToUpper <> "PROFESORES").ToList
            End If
        End If
        Me.leGrupo.ItemsSource = gruposusuarios

        ' The grid is bound straight to the user's own collection, so rows edited there belong to
        ' the same entity that is saved.
        Me.gcCentros.ItemsSource = usr.centrosacademicosautorizados

        Return usr

    End Function
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim lCentros As List(Of centrosacademicos) = (From e In bd.centrosacademicos).ToList

        cbCentro.ItemsSource = lCentros
        Me.cbTipoFiltro.ItemsSource = Comun.ListaTipoFiltrado


        ' Only cajas without a FechaBaja are offered, sorted by Descripcion.
        Me.cbCaja.ItemsSource = (From c In bd.cajas Where c.FechaBaja Is Nothing Order By c.Descripcion).ToList

        Me.cbCuentaCorreo.ItemsSource = (From c In bd.cuentascorreo).ToList

    End Sub
End Class
