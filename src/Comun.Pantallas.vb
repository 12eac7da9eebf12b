Imports DevExpress.Xpf.Docking

''' <summary>
''' Opening of the screens as tabs of the main window: the only code that creates the tsWPF hosts
''' (ApCabLin for a record screen, ApLineas for a list screen).
''' </summary>
Partial Public Class Comun

    ''' <summary>
    ''' Opens a record screen in a new tab of GrupoDocumentos, on the record whose key is Id (Nothing:
    ''' a new record). When the same screen is already open on that record, its tab is brought to the
    ''' front instead. dcfg, dcn and dsc default to the session's. A user without the screen's
    ''' Consultar permission gets a message and no tab; any other failure while loading removes the
    ''' tab and is thrown.
    ''' </summary>
    Public Shared Sub AbrirUcCL(uc As IApCabLin, GrupoDocumentos As DocumentGroup, Optional Padre As Object = Nothing,
                                Optional dcfg As tsl5.Datos.DatosConfiguracionCliente = Nothing,
                                Optional dcn As tsl5.Datos.DatosConexionCliente = Nothing, Optional Modo As Integer = 0,
                                Optional dsc As tsl5.Datos.DatosSesionCliente = Nothing, Optional OtrosParametros As String = "",
                                Optional Id As Object = Nothing, Optional Activar As Boolean = True)
        Dim abierto = BuscaPestaña(GrupoDocumentos, ApCabLin.Etiqueta(uc, Id))
        If abierto IsNot Nothing Then
            ActivaPestaña(abierto)
            Return
        End If
        Dim ap As New ApCabLin(uc, GrupoDocumentos, If(dcfg, Comun.dcfg), If(dcn, Comun.dcn), If(dsc, Comun.dsc), OtrosParametros)
        AbreEnPestaña(GrupoDocumentos, ap.DocPanel, Function() ap.Abrir(Id), uc.Titulo, Activar)
    End Sub

    ''' <summary>
    ''' Opens a list screen in a new tab of GrupoDocumentos, with the same rules as AbrirUcCL.
    ''' </summary>
    Public Shared Sub AbrirUcL(uc As IApLineas, GrupoDocumentos As DocumentGroup,
                               dcfg As tsl5.Datos.DatosConfiguracionCliente, dcn As tsl5.Datos.DatosConexionCliente,
                               Modo As Integer, dsc As tsl5.Datos.DatosSesionCliente, Optional OtrosParametros As String = "",
                               Optional Indicador As Boolean = False, Optional p9 As Object = Nothing, Optional p10 As Object = Nothing)
        Dim ap As New ApLineas(uc, GrupoDocumentos, If(dcfg, Comun.dcfg), If(dcn, Comun.dcn), If(dsc, Comun.dsc), OtrosParametros)
        AbreEnPestaña(GrupoDocumentos, ap.DocPanel, AddressOf ap.Abrir, uc.Titulo, True)
    End Sub

    ''' <summary>Records an error that a record screen caught but could not handle.</summary>
    Public Shared Sub ErrorNoControladoApCL(apCL As ApCabLin, ex As Exception)
        GeneraRegistroCorreoExcepcion(Nothing, ex, apCL.Pantalla.GetType.Name)
    End Sub

    ''' <summary>Records an error that a list screen caught but could not handle.</summary>
    Public Shared Sub ErrorNoControladoApL(ApLineas As ApLineas, ex As Exception)
        GeneraRegistroCorreoExcepcion(Nothing, ex, ApLineas.Pantalla.GetType.Name)
    End Sub

    ''' <summary>
    ''' Adds the panel to the group and opens the screen in it (the screen is then inside the main
    ''' window while it loads). Abrir returns False when the user may not consult the screen.
    ''' </summary>
    Private Shared Sub AbreEnPestaña(Grupo As DocumentGroup, Panel As DocumentPanel, Abrir As Func(Of Boolean), Titulo As String, Activar As Boolean)
        Grupo.Items.Add(Panel)
        Dim abierto As Boolean
        Try
            abierto = Abrir()
        Catch
            Grupo.Items.Remove(Panel)
            Throw
        End Try
        If Not abierto Then
            Grupo.Items.Remove(Panel)
            DevExpress.Xpf.Core.DXMessageBox.Show("No tiene permiso para consultar " & Titulo & ".", "Permisos")
        ElseIf Activar Then
            ActivaPestaña(Panel)
        End If
    End Sub

    Private Shared Function BuscaPestaña(Grupo As DocumentGroup, Etiqueta As String) As DocumentPanel
        Return Grupo.Items.OfType(Of DocumentPanel).FirstOrDefault(Function(p) String.Equals(CStr(p.Tag), Etiqueta))
    End Function

    Private Shared Sub ActivaPestaña(Panel As DocumentPanel)
        If Global.tsWPF.Comun.dm IsNot Nothing Then
            Global.tsWPF.Comun.dm.DockController.Activate(Panel)
        Else
            Dim g = TryCast(Panel.Parent, DocumentGroup)
            If g IsNot Nothing Then g.SelectedTabIndex = g.Items.IndexOf(Panel)
        End If
    End Sub

End Class
