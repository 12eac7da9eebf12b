Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

''' <summary>
''' El menú de dxwInicio abre cada pantalla por su nombre (Tag "método|tipo|OtrosParametros"): el
''' método existe en FuncionesDinamicas, y el tipo existe, se crea sin argumentos y es lo que el
''' método abre (IApCabLin con AbrirAp, IApLineas con AbrirApL). Los tipos se leen como metadatos,
''' porque las pantallas heredan de WPF.
''' </summary>
Public Class InicioTests

    Private Shared Function Metadato(clave As String) As String
        Return GetType(InicioTests).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute).First(Function(a) a.Key = clave).Value
    End Function

    Private Shared Function Fuente(ruta As String, <CallerFilePath> Optional este As String = "") As String
        Return File.ReadAllText(Path.Combine(Path.GetDirectoryName(este), "..", ruta))
    End Function

    <Fact>
    Public Sub CadaEntradaDelMenuAbreUnaPantallaQueExiste()
        Dim rutas = Directory.GetFiles(Metadato("Net48"), "*.dll").Concat(Directory.GetFiles(Metadato("GvBin"), "*.dll")).
            Concat({Path.Combine(Metadato("GvBin"), "GarlaVan.exe")})
        Using mlc As New MetadataLoadContext(New PathAssemblyResolver(rutas.GroupBy(Function(r) Path.GetFileName(r)).Select(Function(g) g.Last)))
            Dim programa = mlc.LoadFromAssemblyPath(Path.Combine(Metadato("GvBin"), "GarlaVan.exe"))
            Dim tipos = programa.GetTypes
            Dim funciones = tipos.First(Function(t) t.Name = "FuncionesDinamicas")
            Dim entradas = Regex.Matches(Fuente("src/dxwInicio.xaml"), "Tag=""([^|""]+)\|([^|""]*)\|")
            Assert.True(entradas.Count > 50)
            For Each e As Match In entradas
                Dim metodo = funciones.GetMethod(e.Groups(1).Value)
                Assert.True(metodo IsNot Nothing, e.Value)
                If e.Groups(2).Value = "" Then Continue For
                Dim t = tipos.FirstOrDefault(Function(x) String.Equals(x.FullName, e.Groups(2).Value, StringComparison.OrdinalIgnoreCase))
                Assert.True(t IsNot Nothing AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing, e.Value)
                Dim interfaz = If(metodo.Name = "AbrirAp", "tsWPF.IApCabLin", "tsWPF.IApLineas")
                Assert.True(t.GetInterfaces.Any(Function(i) i.FullName = interfaz), e.Value & " no es " & interfaz)
            Next
        End Using
    End Sub

End Class
