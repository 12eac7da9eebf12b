' Tipos de la capa de datos que no son tablas: filas calculadas de algunas rejillas y enumerados.
Imports System.Runtime.CompilerServices

''' <summary>Tipo de evaluación (códigos EVALUACIONES.1-3, EVALUACIONES.TNO y EVALUACIONES.EX).</summary>
Public Enum TipoEvaluacion
    TRIMESTRAL = 1
    TRINITY_NO_OFICIAL = 2
    EXTRAORDINARIA = 3
End Enum

''' <summary>Tipo de convocatoria Trinity (convocatoriastrinity.Tipo).</summary>
Public Enum TipoConvocatoriaEnum
    GESE_ISE = 0
    STARS = 1
End Enum

''' <summary>Fila de la rejilla de movimientos de caja: movimientos y recibos juntos.</summary>
Public Class Movimientos
    Public Property id As Integer
    Public Property idMovimiento As Integer
    Public Property idMovimientoCierre As Integer
    Public Property NumeroRecibo As Integer?
    Public Property Fecha As Date?
    Public Property Descripcion As String
    Public Property ImporteEntrada As Decimal?
    Public Property ImporteSalida As Decimal?
    Public Property Tipo As String
    Public Property Usuario As String
    Public Property CentroAcademico As String

    Public Shared Function ObtieneDescripcionTipoMovimiento(t As Utilidades.TipoMovimiento) As String
        Select Case t
            Case Utilidades.TipoMovimiento.TRASPASOCAJA : Return "TRASPASO CAJA"
            Case Utilidades.TipoMovimiento.COBROFACTURA : Return "COBRO FACTURA"
            Case Utilidades.TipoMovimiento.REINTEGROCOBRO : Return "REINTEGRO COBRO"
            Case Utilidades.TipoMovimiento.DevueltoTarjeta : Return "DEVUELTO TARJETA"
            Case Else : Return t.ToString.ToUpper
        End Select
    End Function
End Class

''' <summary>Fila de la rejilla de una evaluación personalizada: un alumno y sus pruebas acertadas
''' en cada concepto (PruebasAcertadas1 es el primer concepto).</summary>
Public Class CalificacionPorAlumno
    Public Property idAlumnoClase As Integer
    Public Property Alumno As alumnos
    ''' <summary>Inscripción del alumno en la clase evaluada.</summary>
    Public Property calificacionesobjetivo As alumnosclases
    Public Property Observaciones As String
    Public Property Calificaciones As List(Of calificacionesporalumnoyconcepto)
    Public Property PruebasAcertadas1 As Double?
    Public Property PruebasAcertadas2 As Double?
    Public Property PruebasAcertadas3 As Double?
    Public Property PruebasAcertadas4 As Double?
    Public Property PruebasAcertadas5 As Double?
    Public Property PruebasAcertadas6 As Double?
    Public Property PruebasAcertadas7 As Double?
    Public Property PruebasAcertadas8 As Double?
    Public Property PruebasAcertadas9 As Double?
    Public Property PruebasAcertadas10 As Double?
    Public Property PruebasAcertadas11 As Double?
    Public Property PruebasAcertadas12 As Double?
    Public Property PruebasAcertadas13 As Double?
    Public Property PruebasAcertadas14 As Double?
    Public Property PruebasAcertadas15 As Double?
    Public Property PruebasAcertadas16 As Double?
    Public Property PruebasAcertadas17 As Double?
    Public Property PruebasAcertadas18 As Double?
    Public Property PruebasAcertadas19 As Double?
    Public Property PruebasAcertadas20 As Double?
End Class

''' <summary>Lista de municipios para los combos de población (CodigoMunicipio / Nombre).</summary>
Public Class poblaciones
    Public Shared Function ObtieneListaPoblaciones(ctx As m3academiaEntities) As IEnumerable
        Return ctx.municipios.OrderBy(Function(m) m.Nombre).ToList
    End Function
End Class

Public Module ExtensionesColecciones
    ''' <summary>Load() de las navegaciones de colección, como en EntityCollection: en un proxy de
    ''' EF la lectura de la propiedad ya ha cargado la colección (carga diferida); si la colección
    ''' es una EntityCollection se carga expresamente.</summary>
    <Extension>
    Public Sub Load(Of T As Class)(coleccion As ICollection(Of T))
        Dim ec = TryCast(coleccion, System.Data.Objects.DataClasses.EntityCollection(Of T))
        If ec IsNot Nothing AndAlso Not ec.IsLoaded Then ec.Load()
    End Sub
End Module
