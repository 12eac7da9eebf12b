Namespace CombinacionCorrespondencia
''' <summary>
''' One class's fields for a mail-merge letter (Utilidades.ObtieneCCClases). Like the other merge
''' rows, every field is text.
''' </summary>
Public Class CombinacionCorrespondenciaClases
    Public Property Descripcion As String
    Public Property Curso As String
    Public Property CentroAcademico As String
    Public Property Aula As String
    Public Property GrupoAlumnos As String
    Public Property ProfesorActual As String
    Public Property LibroTexto As String
    Public Property LibroLectura1 As String
    Public Property LibroLectura2 As String
    Public Property LibroLectura3 As String
    Public Property NivelTrinity As String
    Public Property NumeroAlumnos As String
End Class
End Namespace
