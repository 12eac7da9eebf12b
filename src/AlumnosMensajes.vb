' Pairs an alumnos record with a message string in one object.
Imports bdGarlaVan
Public Class AlumnosMensajes
    Public Property alumno As alumnos
    Public Property Mensaje As String
End Class
