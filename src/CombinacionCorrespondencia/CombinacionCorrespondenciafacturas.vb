Namespace CombinacionCorrespondencia
''' <summary>
''' One invoice's fields for a mail-merge letter (Utilidades.ObtieneCCfacturas). Amounts and dates
''' arrive already formatted as text.
''' </summary>
Public Class CombinacionCorrespondenciafacturas
    Public Property NumeroFactura As String
    Public Property FechaEmision As String
    Public Property FechaPago As String
    Public Property Mes As String
    Public Property RazonSocial As String
    Public Property DocumentoIdentidad As String
    Public Property CentroAcademico As String
    Public Property Clase As String
    Public Property Profesor As String
    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property Poblacion As String
    Public Property Provincia As String
    Public Property Observaciones As String
    Public Property Detalle As String
    ''' <summary>
    ''' BaseImponible, PorcentajeIVA, ImporteIVA and TotalFactura are plain text here, so nothing in
    ''' this class computes them or checks that they agree with one another; the filler must keep
    ''' them consistent.
    ''' </summary>
    Public Property BaseImponible As String
    Public Property PorcentajeIVA As String
    Public Property ImporteIVA As String
    Public Property TotalFactura As String
    ''' <summary>
    ''' ImportePendiente is also text, kept apart from TotalFactura; a merged letter shows whatever
    ''' string it was given, with no link to the amounts above.
    ''' </summary>
    Public Property ImportePendiente As String
End Class
End Namespace
