' Plain property bag with no logic, pairing an invoice object from bdGarlaVan with flat values
' about the same invoice.
Imports bdGarlaVan

Public Class FacturaConDetalle
 
    ''' <summary>
    ''' Nothing here keeps the fields below in sync with this object, so whoever fills one must set
    ''' the others.
    ''' </summary>
    Public Property Factura As facturas
    Public Property idFactura As Integer
    Public Property RazonSocial As String
    Public Property NombreAlumno As String
    Public Property Mes As Nullable(Of Integer)
    Public Property Importe As Double
    ''' <summary>
    ''' Not derived from Importe; set separately.
    ''' </summary>
    Public Property ImportePendiente As Double
    Public Property CentroAcademico As String
    Public Property FechaEmision As Nullable(Of Date)
    Public Property FechaPago As Nullable(Of Date)
    Public Property NumeroFactura As String
    Public Property SerieFactura As String
    Public Property FechaFactura As Nullable(Of Date)
    Public Property Detalle As String
    Public Property idAlumno As Nullable(Of Integer)
    ''' <summary>
    ''' Starts as Nothing because it has no initializer, so assign a list before adding to it.
    ''' </summary>
    Public Property Cajas As List(Of cajas)
    Public Property idSerieFacturaEspecifica As Nullable(Of Integer)
    Public Property ImporteACobrar As Nullable(Of Double)
    Public Property FormaPago As String
    Public Property Devuelta As Boolean

    ' Esta propiedad se utiliza para alimentar el TreeList de la página Facturas
    Public Property Clase As String
 
End Class
