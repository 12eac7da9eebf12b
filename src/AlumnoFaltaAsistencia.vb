''' <summary>
''' Mutable data holder for an absence entry, tying an alumnosclases record to its attendance
''' details.
''' </summary>
Public Class AlumnoFaltaAsistencia
    Public idFaltaAsistencia As Integer

    Property alumnosclases As bdGarlaVan.alumnosclases

    Property HaFaltado As Boolean
    Property Observaciones As String
    Property FechaHoraPrimerAviso As String
    Property Guardado As Boolean

End Class
