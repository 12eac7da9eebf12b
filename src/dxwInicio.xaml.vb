Imports System.Reflection
Imports DevExpress.Xpf.Core

''' <summary>
''' Main window. Every screen opens as a tab of grupodoc. The database is chosen and the user logs
''' in on the panel bdEntrada; the menu works only after that.
''' </summary>
Public Class dxwInicio

    Private Sub dxwInicio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Comun.dwi = Me
        tsWPF.Comun.dm = dlm
        IO.Directory.CreateDirectory(Comun.RutaTemporal)
        Try
            Comun.dcn = tsl5.Datos.DatosConexionCliente.Cargar()
        Catch ex As Exception
            tbMensaje.Text = ex.Message
        End Try
        If Comun.dcn.BasesDatos Is Nothing OrElse Comun.dcn.BasesDatos.Count = 0 Then
            tbMensaje.Text &= vbCrLf & "No hay ninguna base de datos en GarlaVan.conexiones.xml."
            IsEnabled = False
            Return
        End If
        cbBaseDatos.ItemsSource = Comun.dcn.BasesDatos.ToList
        cbBaseDatos.SelectedIndex = 0
        ' The user picks the database when there are several, or when CambiarConexionBD restarted
        ' the program to choose again.
        If Comun.dcn.BasesDatos.Count = 1 AndAlso Not Environment.GetCommandLineArgs.Contains("FuerzaSeleccionBD") Then
            tbBaseDatos.Visibility = Visibility.Collapsed
            cbBaseDatos.Visibility = Visibility.Collapsed
        End If
        txUsuario.Focus()
    End Sub

    ''' <summary>
    ''' Checks the user and the password hash (stored as ucUsuario stores it) in the chosen
    ''' database. On success the chosen database becomes BasesDatos(0) and the session is filled.
    ''' </summary>
    Private Sub btEntrar_Click(sender As Object, e As RoutedEventArgs)
        Dim bbdd As tsl5.Datos.BBDD = cbBaseDatos.SelectedItem
        Dim nombre As String = txUsuario.Text.Trim
        Dim clave As String = tsl5.crypt.SHA1("GarsaNor." & pbContrasena.Password)
        Try
            Dim bd As calnoriaEntities = bdGarlaVan.Utilidades.NuevaConexion(bbdd, False, False)
            Dim u As usuarios = bd.usuarios.FirstOrDefault(Function(x) x.Usuario = nombre)
            If u Is Nothing OrElse u.SHA1Passwd <> clave Then
                tbMensaje.Text = "Usuario o contraseña incorrectos."
                pbContrasena.Clear()
                Return
            End If
            Comun.dcn.BasesDatos.Remove(bbdd)
            Comun.dcn.BasesDatos.Insert(0, bbdd)
            bdGarlaVan.Utilidades.bbdd = bbdd
            Comun.IniciaSesion(bd, u)
        Catch ex As Exception
            tbMensaje.Text = ex.Message
            Return
        End Try
        Title = "GarlaVan - " & bbdd.Nombre & " - " & bdGarlaVan.Utilidades.NombreUsuario
        bdEntrada.Visibility = Visibility.Collapsed
        mnPrincipal.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Calls the FuncionesDinamicas method named in the entry's Tag ("method|type|OtrosParametros").
    ''' Salir takes no type.
    ''' </summary>
    Private Sub Menu_Click(sender As Object, e As RoutedEventArgs)
        Dim mi As MenuItem = e.OriginalSource
        Dim partes() As String = CStr(mi.Tag).Split("|"c)
        If partes.Length < 3 Then Return
        Dim metodo As MethodInfo = GetType(FuncionesDinamicas).GetMethod(partes(0))
        Dim args As New List(Of Object) From {Me, Comun.dcfg, Comun.dcn, Comun.dsc, partes(2)}
        If metodo.GetParameters.Length = 6 Then args.Insert(0, partes(1))
        Try
            metodo.Invoke(Nothing, args.ToArray)
        Catch ex As TargetInvocationException
            DXMessageBox.Show(ex.InnerException.Message, CStr(mi.Header))
        End Try
    End Sub

End Class
