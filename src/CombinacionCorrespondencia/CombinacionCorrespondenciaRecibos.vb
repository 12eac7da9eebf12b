' A flat record of thirty string properties holding one receipt's data alongside its invoice,
' student, class, address, tax and return fields, with no logic or validation of its own.
Namespace CombinacionCorrespondencia
    Public Class CombinacionCorrespondenciaRecibos
        Public Property NumeroRecibo As String
        Public Property NumeroFactura As String
        ''' <summary>
        ''' Like every date here, the issue date is a plain string, so its format is whatever the
        ''' code filling it writes.
        ''' </summary>
        Public Property FechaEmision As String
        Public Property Serie As String
        Public Property RazonSocial As String
        Public Property NombreAlumno As String
        Public Property DocumentoIdentidad As String
        Public Property Clase As String
        Public Property Profesor As String
        Public Property CentroAcademico As String
        Public Property CodigoPostal As String
        Public Property Direccion As String
        Public Property Poblacion As String
        Public Property Provincia As String
        Public Property FechaPago As String
        Public Property Observaciones As String
        Public Property Mes As String
        Public Property Concepto As String
        ''' <summary>
        ''' Amounts and rates are stored as text, so nothing here checks that they are numeric or
        ''' that the base plus VAT equals the total.
        ''' </summary>
        Public Property BaseImponible As String
        Public Property PorcentajeIVA As String
        Public Property ImporteIVA As String
        Public Property TotalFactura As String
        Public Property FechaCreacion As String
        Public Property FechaRecibo As String
        Public Property ImporteRecibo As String
        Public Property ObservacionesRecibo As String
        Public Property FechaDevolucion As String
        Public Property Caja As String
        Public Property IBAN As String
        Public Property MotivoDevolucion As String
    End Class
End Namespace
