''' <summary>
''' Route sheets that ucGruposTransportes prints with PlantillaTransporte.
''' </summary>
Public Class ucTransportes

    Private Shared ReadOnly Dias() As String = {"Lunes", "Martes", "Miercoles", "Jueves", "Viernes"}

    ''' <summary>
    ''' One row per student, weekday and stop for the pick-ups and drop-offs assigned to students
    ''' still in their class (alumnosclases without FechaBaja). Only stops in force today count:
    ''' not dropped, and today within FechaInicio-FechaFin (an empty date leaves that side open).
    ''' Dia 0 gives the whole week, 1 to 5 Monday to Friday. Rows are ordered by day, time, stop
    ''' and student.
    ''' </summary>
    Public Shared Function ObtieneAlumnosTransportes(bd As calnoriaEntities, Dia As Integer) As List(Of AlumnoTransporte)
        Dim hoy As Date = Comun.AhoraMysql(bd).Date
        Dim paradas = bd.transportes.Include("grupostransportes").Include("enumeraciones").Include("enumeraciones1").
            Where(Function(t) t.FechaBaja Is Nothing AndAlso (t.FechaInicio Is Nothing OrElse t.FechaInicio <= hoy) AndAlso (t.FechaFin Is Nothing OrElse t.FechaFin >= hoy)).
            ToDictionary(Function(t) t.idTransporte)
        Dim lista As New List(Of AlumnoTransporte)
        For Each ac In bd.alumnosclases.Include("alumnos").Include("clases").Where(Function(x) x.FechaBaja Is Nothing).ToList
            For d = 1 To 5
                If Dia <> 0 AndAlso Dia <> d Then Continue For
                For Each campo In {"idTransporteRecogida", "idTransporteEntrega"}
                    Dim id As Integer? = CallByName(ac, campo & Dias(d - 1), CallType.Get)
                    Dim t As transportes = Nothing
                    If id Is Nothing OrElse Not paradas.TryGetValue(id.Value, t) Then Continue For
                    Dim fila As New AlumnoTransporte With {
                        .Hora = t.Hora,
                        .NumeroDiaSemana = d,
                        .DiaSemana = Dias(d - 1).ToUpper,
                        .Descripcion = If(t.grupostransportes Is Nothing, "", t.grupostransportes.Descripcion & " - ") &
                                       t.enumeraciones.Descripcion & If(t.enumeraciones1 Is Nothing, "", " - " & t.enumeraciones1.Descripcion),
                        .Alumno = ac.alumnos.NombreCompleto,
                        .Clase = ac.clases.Descripcion
                    }
                    fila.DiaSemanaHora = fila.DiaSemana & " " & fila.HoraString
                    lista.Add(fila)
                Next
            Next
        Next
        Return lista.OrderBy(Function(f) f.NumeroDiaSemana).ThenBy(Function(f) f.Hora).ThenBy(Function(f) f.Descripcion).ThenBy(Function(f) f.Alumno).ToList
    End Function

End Class
