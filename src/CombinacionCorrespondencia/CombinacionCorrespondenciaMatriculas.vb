' Holds one student's enrollment record as String auto-properties with no logic, each Nothing
' until assigned. It covers identity, dates, class and weekly schedule, address, contacts, bank
' and payment data, school year and parents.
Namespace CombinacionCorrespondencia
Public Class CombinacionCorrespondenciaMatriculas
    Public Property NumeroAlumno As String
    Public Property DocumentoIdentidad As String
    Public Property Apellidos As String
    Public Property Nombre As String
    ''' <summary>
    ''' Stored separately rather than built from Apellidos and Nombre, so it agrees with them only
    ''' if the caller fills it that way.
    ''' </summary>
    Public Property NombreCompleto As String
    ''' <summary>
    ''' This date and the ones below are plain text, so their format is whatever the caller writes.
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
    Public Property TelefonoAlumno As String
    Public Property email1 As String
    Public Property email2 As String
    Public Property emailAlumno As String
    Public Property IBAN As String
    Public Property FechaMandato As String
    Public Property FormaPago As String
    ''' <summary>
    ''' An amount held as text, so no numeric type or rounding applies to it.
    ''' </summary>
    Public Property ImporteFacturasPendiente As String
    Public Property TitularCuenta As String
    Public Property Colegio As String
    Public Property CursoEscolar As String
    Public Property CursoAcademico As String
    Public Property FechaInicioCurso As String
    Public Property FechaFinCurso As String
    Public Property NombrePadre As String
    Public Property NombreMadre As String
    ''' <summary>
    ''' Like the other dates, this is kept as an unparsed String.
    ''' </summary>
    Public Property FechaNacimiento As String
End Class
End Namespace
