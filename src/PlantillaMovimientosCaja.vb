Imports DevExpress.XtraReports.UI

''' <summary>
''' Informe del movimiento de cierre de caja (ucMovimientosCaja): recibe como DataSource la lista
''' de movimientoscaja del cierre a imprimir. Una línea por movimiento con sus columnas: fecha,
''' descripción e importes de entrada y salida (el cierre recién creado no trae cargadas la caja
''' ni el usuario).
''' </summary>
Public Class PlantillaMovimientosCaja
    Inherits DevExpress.XtraReports.UI.XtraReport

    Private ReadOnly Cabecera As New PageHeaderBand With {.HeightF = 50}
    Private ReadOnly Detalle As New DetailBand With {.HeightF = 20}
    Private Izquierda As Single

    Public Sub New()
        Name = "PlantillaMovimientosCaja"
        DisplayName = "Cierre de caja"
        Cabecera.Controls.Add(New XRLabel With {.Text = DisplayName, .WidthF = 650, .HeightF = 25})
        AñadeColumna("Fecha", "Fecha", 110, "{0:dd/MM/yyyy HH:mm}")
        AñadeColumna("Descripción", "Descripcion", 140)
        AñadeColumna("Entrada", "ImporteEntrada", 80, "{0:n2}")
        AñadeColumna("Salida", "ImporteSalida", 80, "{0:n2}")
        Bands.Add(Cabecera)
        Bands.Add(Detalle)
    End Sub

    ''' <summary>Título de la columna en la cabecera y el campo de la fila debajo, a continuación de la anterior.</summary>
    Private Sub AñadeColumna(Titulo As String, Campo As String, Ancho As Single, Optional Formato As String = Nothing)
        Cabecera.Controls.Add(New XRLabel With {.Text = Titulo, .LeftF = Izquierda, .TopF = 25, .WidthF = Ancho, .HeightF = 25})
        Dim dato As New XRLabel With {.LeftF = Izquierda, .WidthF = Ancho, .HeightF = 20, .TextFormatString = Formato}
        dato.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & Campo & "]"))
        Detalle.Controls.Add(dato)
        Izquierda += Ancho
    End Sub
End Class
