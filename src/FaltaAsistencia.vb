''' <summary>
''' Plain data holder with no logic, carrying ids, texts, a date and references to bdGarlaVan
''' alumnos and gruporefuerzo entities.
''' </summary>
Public Class FaltaAsistencia

    Public Property id As Integer

    Public Property Alumno As bdGarlaVan.alumnos

    Public Property Tipo As String

    Public Property GrupoRefuerzo As bdGarlaVan.gruporefuerzo

    Public Property Observaciones As String

    Public Property Fecha As Date

    Public Property ClaseOrdinaria As String

    ''' <summary>
    ''' Nullable, unlike id, so it can be Nothing when no related id is set.
    ''' </summary>
    Public Property idRelacionado As Integer?
End Class
