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
    ''' <summary>
    ''' The student's latest ordinary class other than Clase, taken as dxwAgregarAlumnos takes its
    ''' ClaseAnterior; MatriculaAnterior is its enrolment. Both are Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property ClaseAnterior As bdGarlaVan.alumnosclases
        Get
            Return Alumno.alumnosclases.Where(Function(ac) ac.ComoRefuerzo = False AndAlso ac.idClase <> Clase.idClase).OrderByDescending(Function(ac) ac.FechaInscripcion).FirstOrDefault
        End Get
    End Property
    Public ReadOnly Property MatriculaAnterior As bdGarlaVan.matriculas
        Get
            Return If(ClaseAnterior Is Nothing, Nothing, ClaseAnterior.matriculas)
        End Get
    End Property
End Class
