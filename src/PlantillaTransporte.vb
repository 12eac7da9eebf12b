''' <summary>
''' Route sheet report that ucGruposTransportes prints: its DataSource is the list of
''' AlumnoTransporte rows from ucTransportes.ObtieneAlumnosTransportes.
''' </summary>
Public Class PlantillaTransporte
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Sub New()
        Name = "PlantillaTransporte"
        DisplayName = "Rutas de transporte"
    End Sub
End Class
