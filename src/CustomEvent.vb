''' <summary>
''' Registro de la agenda (citas del SchedulerControl): AgendaAcademia.CreaEvento los crea y las
''' pantallas los enlazan en una BindingList como origen de las citas. Modificable y Profesor son
''' campos propios de la cita (CustomFields).
''' </summary>
Public Class CustomEvent
    ''' <summary>
    ''' Tipo del registro; coincide con el número de etiqueta de
    ''' AgendaAcademia.EstableceTiposRegistroAgenda (7 = el registro que se está editando).
    ''' Las entradas de alumnos son las pares (2, 4, 6).
    ''' </summary>
    Public Enum TipoAgenda
        CLASE_ORDINARIA_PROFESOR = 1
        CLASE_ORDINARIA_ALUMNOS = 2
        PREPARACION_EXAMEN_PROFESOR = 3
        PREPARACION_EXAMEN_ALUMNOS = 4
        REFUERZO = 5
        REFUERZO_ALUMNOS = 6
        ClaseRefuerzo = 7
        PreparacionExamen = 7
    End Enum

    Public Property id As Integer
    Public Property Subject As String
    Public Property Description As String
    Public Property Location As String
    Public Property StartTime As Date
    Public Property EndTime As Date
    Public Property Status As Integer
    Public Property Tipo As TipoAgenda
    Public Property Modificable As Boolean
    Public Property Profesor As String
End Class
