''' <summary>
''' Reglas de las listas de alumnos, familias, viajes y transportes que corren sin WPF ni contexto.
''' </summary>
Public Class ListasAlumnosTests

    ''' <summary>La hora de una hoja de ruta se escribe en reloj de 12 horas con AM/PM.</summary>
    <Theory>
    <InlineData(0, 30, "12:30 AM")>
    <InlineData(9, 7, "09:07 AM")>
    <InlineData(12, 15, "12:15 PM")>
    <InlineData(13, 5, "01:05 PM")>
    Public Sub HoraStringEnRelojDe12Horas(h As Integer, m As Integer, esperado As String)
        Dim fila As New GarlaVan.AlumnoTransporte With {.Hora = New TimeSpan(h, m, 0)}
        Assert.Equal(esperado, fila.HoraString)
    End Sub

End Class
