''' <summary>
''' Fila de alumno con su clase actual y la anterior: la rellenan ucAsignacionClases, ucMatriculas y
''' dxwAgregarAlumnos, y la leen sus llamadores (ucClase, ucPreparacionExamen, ucGrupoAlumnos,
''' ucGrupoRefuerzo, ucMatriculasEntreFechas). En ucAsignacionClases también es nodo del árbol de
''' clases: id es la clave y idClaseActual el padre.
''' </summary>
Public Class AlumnosUltimaClase
    Public Property id As Integer
    Public Property idAlumno As Integer
    Public Property idClaseActual As Integer?
    Public Property idClaseOriginal As Integer?
    Public Property NombreClaseActual As String
    Public Property ProfesorClaseActual As String
    Public Property Alumno As bdGarlaVan.alumnos
    Public Property Curso As String
    Public Property Observaciones As String
    Public Property MatriculaActual As bdGarlaVan.matriculas
    Public Property MatriculaAnterior As bdGarlaVan.matriculas
    Public Property ClaseActual As bdGarlaVan.alumnosclases
    Public Property ClaseAnterior As bdGarlaVan.alumnosclases
    Public Property CentroAcademico As String
    Public Property Apellidos As String
    Public Property Nombre As String
    Public Property email1 As String
    Public Property Tlf1 As String
    Public Property Direccion As String
    Public Property FechaBaja As Date?
    Public Property ImportePendiente As Decimal?
    Public Property AñoAlta As Integer
    Public Property NumeroAlumnos As Integer
    ''' <summary>
    ''' Marca de la rejilla de dxwAgregarAlumnos: los llamadores solo toman las filas marcadas.
    ''' </summary>
    Public Property Seleccionado As Boolean

    ''' <summary>
    ''' La matrícula de la fila (la actual); Nothing si no tiene.
    ''' </summary>
    Public ReadOnly Property idMatricula As Integer?
        Get
            If MatriculaActual Is Nothing Then Return Nothing
            Return MatriculaActual.idmatricula
        End Get
    End Property

    Public ReadOnly Property NombreCompleto As String
        Get
            If Alumno IsNot Nothing Then Return Alumno.NombreCompleto
            Return (Nombre & " " & Apellidos).Trim
        End Get
    End Property
End Class
