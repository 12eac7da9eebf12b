''' <summary>
''' Informe del movimiento de cierre de caja (ucMovimientosCaja): recibe como DataSource la lista
''' de movimientoscaja del cierre a imprimir.
''' </summary>
Public Class PlantillaMovimientosCaja
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        Name = "PlantillaMovimientosCaja"
        DisplayName = "Cierre de caja"
    End Sub
End Class
