' Holds a family's name, contact, address and transport details as String auto-properties with no
' logic or validation.
Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaFamilias
    Public Property NombreFamilia As String
    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property Poblacion As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property Caracteristicas As String
    ''' <summary>
    ''' Kept as text, so no unit or numeric range is enforced here.
    ''' </summary>
    Public Property DistanciaDomicilioEscuela As String
    Public Property Transporte As String
End Class
End Namespace
