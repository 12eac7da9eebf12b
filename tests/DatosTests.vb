Imports System.ComponentModel.DataAnnotations.Schema
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports MySqlConnector

''' <summary>
''' El esquema db/garlavan.sql carga en MariaDB y tiene cada tabla, vista y columna que mapea el
''' modelo de bdGarlaVan. Conexión: GARLAVAN_TEST_DB o Server=localhost;User ID=garlavan;Password=garlavan.
''' </summary>
Public Class DatosTests

    ''' <summary>
    ''' Counts as a column only a property of one of these types or of its Nullable form, which is
    ''' unwrapped further down; navigation properties such as alumnosclases or permisos are left out
    ''' because entity and collection types are not listed here.
    ''' </summary>
    Private Shared ReadOnly Escalares As Type() = {GetType(Integer), GetType(Decimal), GetType(Double), GetType(Boolean),
        GetType(Date), GetType(TimeSpan), GetType(String), GetType(Byte())}

    ''' <summary>Las clases con [Table] son las entidades; sus columnas, las propiedades de lectura y
    ''' escritura de tipo simple sin [NotMapped] (así las mapea DbModelBuilder).</summary>
    Private Shared Function ModeloMapeado() As Dictionary(Of String, List(Of String))
        Dim tipos As Type()
        ' GetTypes throws ReflectionTypeLoadException when some types in the assembly cannot be
        ' loaded; the catch keeps the ones that did load (the non-null entries), so the model is
        ' built from whatever loaded.
        Try
            tipos = GetType(bdGarlaVan.alumnos).Assembly.GetTypes
        Catch ex As ReflectionTypeLoadException
            tipos = ex.Types.Where(Function(t) t IsNot Nothing).ToArray
        End Try
        Dim modelo As New Dictionary(Of String, List(Of String))
        For Each t In tipos
            ' False means only classes that carry [Table] themselves count; a subclass of an
            ' entity without its own [Table] is not treated as a table.
            Dim tabla = t.GetCustomAttribute(Of TableAttribute)(False)
            If tabla Is Nothing Then Continue For
            ' Keyed by the table name in [Table], not the class name; a second class with the same
            ' table name overwrites the first one's column list.
            modelo(tabla.Name) = (From p In t.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                                  Where p.CanRead AndAlso p.CanWrite AndAlso p.GetCustomAttribute(Of NotMappedAttribute)() Is Nothing AndAlso
                                        Escalares.Contains(If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType))
                                  Select p.Name).ToList
        Next
        Return modelo
    End Function

    ''' <summary>db/garlavan.sql, buscado hacia arriba desde la salida de las pruebas o desde este fuente.</summary>
    Private Shared Function RutaEsquema(<CallerFilePath> Optional fuente As String = "") As String
        ' Tries the test output folder first, then the folder of this source file (filled in at
        ' compile time by CallerFilePath), climbing to the drive root from each; the first
        ' db/garlavan.sql found wins.
        For Each inicio In {AppContext.BaseDirectory, Path.GetDirectoryName(fuente)}
            Dim d = New DirectoryInfo(inicio)
            While d IsNot Nothing
                If File.Exists(Path.Combine(d.FullName, "db", "garlavan.sql")) Then Return Path.Combine(d.FullName, "db", "garlavan.sql")
                d = d.Parent
            End While
        Next
        Throw New FileNotFoundException("No se encuentra db/garlavan.sql")
    End Function

    <Fact>
    Public Sub ClaseActualEsLaInscripcionSinBajaMasRecienteYCierreSeDescribeCIERRE()
        Dim clase = New bdGarlaVan.clases With {.Descripcion = "B1", .HoraInicioLunes = New TimeSpan(17, 0, 0), .HoraFinLunes = New TimeSpan(18, 0, 0),
            .HoraInicioMiercoles = New TimeSpan(17, 30, 0), .HoraFinMiercoles = New TimeSpan(18, 30, 0)}
        Dim a As New bdGarlaVan.alumnos
        ' VB date literals are month/day/year, so these are 1 Sep 2024, 1 Sep 2025, 1 Oct 2025 and
        ' 1 Nov 2025; the three entries later than or older than the expected one are either
        ' older, marked ComoRefuerzo, or have a FechaBaja, so the 1 Sep 2025 one must be chosen.
        a.alumnosclases.Add(New bdGarlaVan.alumnosclases With {.clases = New bdGarlaVan.clases, .FechaInscripcion = #9/1/2024#})
        a.alumnosclases.Add(New bdGarlaVan.alumnosclases With {.clases = clase, .FechaInscripcion = #9/1/2025#})
        a.alumnosclases.Add(New bdGarlaVan.alumnosclases With {.clases = New bdGarlaVan.clases, .FechaInscripcion = #10/1/2025#, .ComoRefuerzo = True})
        a.alumnosclases.Add(New bdGarlaVan.alumnosclases With {.clases = New bdGarlaVan.clases, .FechaInscripcion = #11/1/2025#, .FechaBaja = #12/1/2025#})
        Assert.Same(clase, a.ClaseActual)
        ' Only Monday (L) and Wednesday (X) hours are set and only those days appear, in week
        ' order, joined by ", ".
        Assert.Equal("L 17:00-18:00, X 17:30-18:30", clase.DescripcionHorariaCorta)
        ' ucMovimientosCaja solo deja reimprimir las filas cuyo Tipo es "CIERRE".
        Assert.Equal("CIERRE", bdGarlaVan.Movimientos.ObtieneDescripcionTipoMovimiento(bdGarlaVan.Utilidades.TipoMovimiento.CIERRE))
    End Sub

    <Fact>
    Public Sub EsquemaTieneTodoLoQueMapeaElModelo()
        Dim modelo = ModeloMapeado()
        ' Equals the number of [Table] classes found; adding or removing an entity class in
        ' bdGarlaVan means changing this figure.
        Assert.Equal(94, modelo.Count)
        Assert.True(modelo.ContainsKey("permisos") AndAlso modelo.ContainsKey("vf_alumnosextendidos"))

        Dim cadena = If(Environment.GetEnvironmentVariable("GARLAVAN_TEST_DB"), "Server=localhost;User ID=garlavan;Password=garlavan")
        ' A fresh database per run with 8 hex characters from a GUID, so parallel or repeated runs
        ' don't collide; the name is pasted unquoted into CREATE and DROP, which works because it
        ' holds only letters, digits and "_".
        Dim bd = "garlavan_prueba_" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using cn As New MySqlConnection(cadena)
            cn.Open()
            Call New MySqlCommand("CREATE DATABASE " & bd & " CHARACTER SET utf8mb4", cn).ExecuteNonQuery()
            Try
                cn.ChangeDatabase(bd)
                ' The whole script is sent as a single command text against the new empty
                ' database.
                Call New MySqlCommand(File.ReadAllText(RutaEsquema), cn).ExecuteNonQuery()

                ' Case-insensitive so that a model name and the name the server reports, differing
                ' only in case, still match.
                Dim columnas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Dim vistas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using r = New MySqlCommand("SELECT c.TABLE_NAME, c.COLUMN_NAME, t.TABLE_TYPE FROM information_schema.COLUMNS c JOIN information_schema.TABLES t " &
                                           "ON t.TABLE_SCHEMA = c.TABLE_SCHEMA AND t.TABLE_NAME = c.TABLE_NAME WHERE c.TABLE_SCHEMA = DATABASE()", cn).ExecuteReader
                    While r.Read
                        columnas.Add(r.GetString(0) & "." & r.GetString(1))
                        ' information_schema marks views with TABLE_TYPE "VIEW"; views appear in
                        ' COLUMNS too, so their columns are checked like those of tables.
                        If r.GetString(2) = "VIEW" Then vistas.Add(r.GetString(0))
                    End While
                End Using

                ' Every model column written as "tabla.columna" that the schema lacks; the message
                ' below lists them all at once instead of stopping at the first.
                Dim faltan = (From m In modelo From c In m.Value Where Not columnas.Contains(m.Key & "." & c) Select m.Key & "." & c).ToList
                Assert.True(faltan.Count = 0, "Faltan en el esquema: " & String.Join(", ", faltan))
                Assert.Contains("vf_alumnosextendidos", vistas)
            Finally
                ' In Finally so the test database is dropped even when an assertion above throws.
                Call New MySqlCommand("DROP DATABASE " & bd, cn).ExecuteNonQuery()
            End Try
        End Using
    End Sub

End Class
