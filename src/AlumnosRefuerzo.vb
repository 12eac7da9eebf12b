Public Class AlumnosRefuerzo

    Public Property idAlumno As String
    Public Property Alumno As bdGarlaVan.alumnos
    ''' <summary>
    ''' Nothing means no value. HoraInicio and HoraFin work the same way.
    ''' </summary>
    Public Property FechaUltimoRefuerzo As Date?
    Public Property Clase As bdGarlaVan.clases
    Public Property Seleccionado As Boolean
    Public Property HoraInicio As TimeSpan?
    Public Property HoraFin As TimeSpan?
    Public Property FueraDeHorario As Boolean
End Class
