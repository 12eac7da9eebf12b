' Rutinas compartidas de la capa de datos: la conexión a la base de datos, el usuario de la
' sesión y los tipos enumerados que se guardan en las tablas.
Imports System.Data.Objects
Imports MySql.Data.MySqlClient

Public Class Utilidades

    ''' <summary>Base de datos en uso: la última que se dio a NuevaConexion, o la que fije el inicio.</summary>
    Public Shared Property bbdd As tsl5.Datos.BBDD

    ''' <summary>Usuario de la sesión (usuarios.idUsuario); lo fija el inicio tras validar al usuario.</summary>
    Public Shared Property idUsuario As Integer

    ''' <summary>Nombre del usuario de la sesión (aparece en los correos de error).</summary>
    Public Shared Property NombreUsuario As String

    ''' <summary>Tipo de calificación de una clase (clases.TipoNota).</summary>
    Public Enum TipoCalificacion
        Trimestral = 1
        TrimestralR = 2
        TrimestralRCG = 3
        InglesFrances = 4
        Oral = 5
        Vocabulary = 6
        RubricSS = 7
        RubricYLE = 8
        RubricCG = 9
        ABC = 10
        ABCDE = 11
        TEXTO = 12
    End Enum

    ''' <summary>Tipo de movimiento de caja (movimientoscaja.Tipo). 0 es "sin tipo"; CIERRE (3) es el
    ''' único que admite importe 0.</summary>
    Public Enum TipoMovimiento
        GASTO = 1
        INGRESO = 2
        CIERRE = 3
        APERTURA = 4
        TRASPASOCAJA = 5
        COBROFACTURA = 6
        REINTEGROCOBRO = 7
        Recibo = 8
        Devolucion = 9
        Regularizacion = 10
        Devuelto = 11
        Pagado = 12
        DevueltoTarjeta = 13
    End Enum

    ''' <summary>Nuevo contexto sobre la base de datos MySQL/MariaDB descrita por bbdd (sin ella, la
    ''' compartida Utilidades.bbdd). largo: consultas pesadas, con tiempo de espera de 5 minutos;
    ''' sinCargaDiferida: las navegaciones no se cargan solas.</summary>
    Public Shared Function NuevaConexion(Optional bbdd As tsl5.Datos.BBDD = Nothing, Optional largo As Boolean = False, Optional sinCargaDiferida As Boolean = False) As calnoriaEntities
        If bbdd Is Nothing Then bbdd = Utilidades.bbdd
        If bbdd Is Nothing Then Throw New InvalidOperationException("No hay ninguna base de datos seleccionada")
        Utilidades.bbdd = bbdd
        Dim csb As New MySqlConnectionStringBuilder With {
            .Server = bbdd.Servidor, .Port = CUInt(bbdd.Puerto), .Database = bbdd.BaseDatos,
            .UserID = bbdd.Usuario, .Password = bbdd.Contrasena, .CharacterSet = "utf8mb4",
            .ConvertZeroDateTime = True}
        Dim cnx As New MySqlConnection(csb.ConnectionString)
        Dim ctx = m3academiaEntities.Modelo(cnx).CreateObjectContext(Of calnoriaEntities)(cnx)
        If largo Then ctx.CommandTimeout = 300
        If sinCargaDiferida Then ctx.ContextOptions.LazyLoadingEnabled = False
        Return ctx
    End Function

    ' Funciones de tsl5.Utilidades que los ficheros llaman sin calificar con bdGarlaVan importado.
    Public Shared Function MesCastellano(mes As Integer?) As String
        Return tsl5.Utilidades.MesCastellano(mes.GetValueOrDefault)
    End Function

    Public Shared Function IntervalosFechasCoincidentes(ini1 As Date?, fin1 As Date?, ini2 As Date?, fin2 As Date?) As Boolean
        Return tsl5.Utilidades.IntervalosFechasCoincidentes(ini1, fin1, ini2, fin2)
    End Function

    Public Shared Function CalculoLetraCif(documento As Object) As String
        Return tsl5.Utilidades.CalculoLetraCif(documento)
    End Function
End Class
