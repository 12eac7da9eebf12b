' Stand-in for tsl5.Datos (tsl5 assembly): connection, session and configuration data that the
' screens pass around. The connection list is read from the settings file GarlaVan.conexiones.xml
' (beside the executable, or the path in the environment variable GARLAVAN_CONEXIONES).
Imports System.IO
Imports System.Xml.Linq

Namespace tsl5.Datos

    ''' <summary>One database the program may open.</summary>
    Public Class BBDD
        Public Property Nombre As String
        Public Property Servidor As String
        Public Property Puerto As Integer = 3306
        Public Property BaseDatos As String
        Public Property Usuario As String
        Public Property Contrasena As String
    End Class

    ''' <summary>The databases of the installation; screens open the first one.</summary>
    Public Class DatosConexionCliente
        Public Property BasesDatos As New List(Of BBDD)

        ''' <summary>
        ''' Reads the settings file: root &lt;conexiones&gt; with one &lt;bd nombre servidor puerto
        ''' basedatos usuario contrasena/&gt; per database: the file GARLAVAN_CONEXIONES names, or
        ''' GarlaVan.conexiones.xml beside the executable.
        ''' </summary>
        Public Shared Function Cargar() As DatosConexionCliente
            Dim ruta As String = Environment.GetEnvironmentVariable("GARLAVAN_CONEXIONES")
            If String.IsNullOrEmpty(ruta) Then ruta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GarlaVan.conexiones.xml")
            If Not File.Exists(ruta) Then Throw New FileNotFoundException("No se encuentra el fichero de conexiones " & ruta, ruta)
            Dim dcn As New DatosConexionCliente
            For Each bd In XDocument.Load(ruta).Root.Elements("bd")
                Dim b As New BBDD With {.Nombre = CStr(bd.Attribute("nombre")), .Servidor = CStr(bd.Attribute("servidor")),
                    .BaseDatos = CStr(bd.Attribute("basedatos")), .Usuario = CStr(bd.Attribute("usuario")),
                    .Contrasena = CStr(bd.Attribute("contrasena"))}
                If bd.Attribute("puerto") IsNot Nothing Then b.Puerto = CInt(bd.Attribute("puerto").Value)
                dcn.BasesDatos.Add(b)
            Next
            If dcn.BasesDatos.Count = 0 Then Throw New InvalidDataException("El fichero de conexiones " & ruta & " no define ninguna base de datos")
            Return dcn
        End Function
    End Class

    ''' <summary>The session of the user who logged in.</summary>
    Public Class DatosSesionCliente
        Public Property idUsuario As Integer
    End Class

    ''' <summary>Client configuration; the screens only pass it along.</summary>
    Public Class DatosConfiguracionCliente
    End Class

End Namespace
