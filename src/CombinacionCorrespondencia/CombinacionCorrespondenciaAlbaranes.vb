Namespace CombinacionCorrespondencia
''' <summary>
''' One work delivery note's fields for a mail-merge letter (Utilidades.ObtieneCCAlbaranes). Every
''' field is text; hours, price and amount take the text of their numbers.
''' </summary>
Public Class CombinacionCorrespondenciaAlbaranes
    Public Property NumeroAlbaran As String
    Public Property FechaTrabajo As String
    Public Property HoraInicio As String
    Public Property HoraFin As String
    Public Property NumeroHoras As String
    Public Property Precio As String
    Public Property Importe As String
    Public Property Descripcion As String
    Public Property Observaciones As String
    Public Property ImpartidaEn As String
    Public Property Profesor As String
    Public Property RazonSocial As String
    Public Property CIF As String
    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property CentroAcademico As String
End Class
End Namespace
