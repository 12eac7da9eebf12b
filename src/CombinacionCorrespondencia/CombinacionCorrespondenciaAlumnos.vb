' Holds one student's data as flat string properties covering identity, dates, current class,
' weekday schedule, centre, contact and payment details. There is no logic, so every value,
' including dates and amounts, is text, and any formatting or parsing happens in the code that
' fills or reads it.
Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaAlumnos
    Public Property NumeroAlumno As String
    Public Property DocumentoIdentidad As String
    Public Property Apellidos As String
    Public Property Nombre As String
    Public Property NombreCompleto As String

    ''' <summary>
    ''' Dates are plain strings, so no date validation or ordering applies here.
    ''' </summary>
    Public Property FechaHoy As String
    Public Property FechaAlta As String
    Public Property FechaBaja As String

    Public Property ClaseActual As String
    Public Property ProfesorActual As String
    Public Property LibroActual As String

    Public Property HorarioLunes As String
    Public Property HorarioMartes As String
    Public Property HorarioMiercoles As String
    Public Property HorarioJueves As String
    Public Property HorarioViernes As String

    Public Property CentroAcademico As String

    Public Property CodigoPostal As String
    Public Property Direccion As String
    Public Property Poblacion As String
    Public Property Provincia As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String

    Public Property email1 As String
    Public Property email2 As String

    Public Property IBAN As String
    Public Property FechaMandato As String
    Public Property FormaPago As String
    Public Property ImporteFacturasPendiente As String
    Public Property TitularCuenta As String

End Class

End Namespace
