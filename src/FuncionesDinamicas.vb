' Offers shared actions with near-identical parameter lists: ending the process, opening a
' component built by reflection from a type name, and relaunching the application. Both opening
' functions resolve the type, call its parameterless constructor, cast the instance to the
' interface their opener expects, pass it to that opener with the window's grupodoc, and return
' it.
Imports System.Windows
Imports tsWPF
Imports tsl5

Public Class FuncionesDinamicas
    Public Shared Sub Salir(VentanaContenedor As Window, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, dsc As Datos.DatosSesionCliente, OtrosParametros As String)
        Environment.Exit(0)
    End Sub

    Public Shared Function AbrirAp(Tipo As String, VentanaContenedor As dxwInicio, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, dsc As Datos.DatosSesionCliente, OtrosParametros As String) As Object
        Dim AreaRestriccionesDw As Type = Rutinas.FindType(Tipo)
        ' GetConstructor returns Nothing when the type has no public parameterless constructor,
        ' and the Invoke on the next line then throws.
        Dim areaRestriccionesConstructor As Reflection.ConstructorInfo = AreaRestriccionesDw.GetConstructor(New Type() {})
        Dim areaRestricciones As Object = areaRestriccionesConstructor.Invoke(New Object() {})
        Comun.AbrirUcCL(CType(areaRestricciones, IApCabLin), VentanaContenedor.grupodoc, Nothing, dcfg, dcn, 0, dsc, OtrosParametros, Nothing, True)
        Return areaRestricciones
    End Function

    Public Shared Function AbrirApL(Tipo As String, VentanaContenedor As dxwInicio, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, dsc As Datos.DatosSesionCliente, OtrosParametros As String) As Object
        Dim AreaRestriccionesDw As Type = Rutinas.FindType(Tipo)
        Dim areaRestriccionesConstructor As Reflection.ConstructorInfo = AreaRestriccionesDw.GetConstructor(New Type() {})
        Dim areaRestricciones As Object = areaRestriccionesConstructor.Invoke(New Object() {})
        Comun.AbrirUcL(CType(areaRestricciones, IApLineas), VentanaContenedor.grupodoc, dcfg, dcn, 0, dsc, OtrosParametros, False, Nothing, Nothing)
        Return areaRestricciones
    End Function

    Public Shared Sub CambiarConexionBD(Tipo As String, VentanaContenedor As dxwInicio, dcfg As Datos.DatosConfiguracionCliente, dcn As Datos.DatosConexionCliente, dsc As Datos.DatosSesionCliente, OtrosParametros As String)
        ' The new instance is started before Shutdown is called, because shutting down first would
        ' end this process before the relaunch.
        Process.Start(Application.ResourceAssembly.Location, "FuerzaSeleccionBD")
        Application.Current.Shutdown()

    End Sub
End Class
