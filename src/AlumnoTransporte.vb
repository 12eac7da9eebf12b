''' <summary>
''' Holds one student's transport entry, whose Hora time HoraString renders as zero-padded 12-hour
''' text.
''' </summary>
Public Class AlumnoTransporte
    Public Property Hora As TimeSpan

    Public Property DiaSemanaHora As String

    Public Property DiaSemana As String

    Public Property NumeroDiaSemana As Integer

    Public Property Descripcion As String

    Public Property Alumno As String

    Public Property Clase As String

    Public ReadOnly Property HoraString As String
        Get
            Dim am As String = "PM"
            Dim hora As String = ""

            ' Hour 0 shows as 12 AM, while hour 12 keeps the default PM.
            If Me.Hora.Hours = 0 Then
                am = "AM"
                hora = "12"
            Else
                ' Afternoon hours drop 12, so 13:05 gives "01:05 PM".
                If Me.Hora.Hours > 12 Then
                    hora = (Me.Hora.Hours - 12).ToString().PadLeft(2, "0"c)
                ElseIf Me.Hora.Hours = 12 Then
                    hora = "12"
                Else
                    am = "AM"
                    hora = Me.Hora.Hours.ToString().PadLeft(2, "0"c)
                End If
            End If


            ' Only the Hours and Minutes parts are read, so any days or seconds never appear.
            Return $"{hora}:{Me.Hora.Minutes.ToString().PadLeft(2, "0"c)} {am}"
        End Get
    End Property
End Class
