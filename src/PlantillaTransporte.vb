Imports DevExpress.XtraReports.UI

''' <summary>
''' Route sheet report that ucGruposTransportes prints: its DataSource is the list of
''' AlumnoTransporte rows from ucTransportes.ObtieneAlumnosTransportes (already ordered by day,
''' time, stop and student). One line per row: day and time, stop, student and class.
''' </summary>
Public Class PlantillaTransporte
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private ReadOnly Cabecera As New PageHeaderBand With {.HeightF = 50}
    Private ReadOnly Detalle As New DetailBand With {.HeightF = 20}
    Private Izquierda As Single

    Public Sub New()
        Name = "PlantillaTransporte"
        DisplayName = "Rutas de transporte"
        Cabecera.Controls.Add(New XRLabel With {.Text = DisplayName, .WidthF = 650, .HeightF = 25})
        AñadeColumna("Día y hora", "DiaSemanaHora", 130)
        AñadeColumna("Parada", "Descripcion", 220)
        AñadeColumna("Alumno", "Alumno", 180)
        AñadeColumna("Clase", "Clase", 120)
        Bands.Add(Cabecera)
        Bands.Add(Detalle)
    End Sub

    ''' <summary>Título de la columna en la cabecera y el campo de la fila debajo, a continuación de la anterior.</summary>
    Private Sub AñadeColumna(Titulo As String, Campo As String, Ancho As Single)
        Cabecera.Controls.Add(New XRLabel With {.Text = Titulo, .LeftF = Izquierda, .TopF = 25, .WidthF = Ancho, .HeightF = 25})
        Dim dato As New XRLabel With {.LeftF = Izquierda, .WidthF = Ancho, .HeightF = 20}
        dato.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & Campo & "]"))
        Detalle.Controls.Add(dato)
        Izquierda += Ancho
    End Sub
End Class
