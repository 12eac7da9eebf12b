' The built-in reports that the designer of ucPlantillas starts from when a GRUPLA.AV- template has
' no stored layout yet (one per group). Each is an empty report named after its group; the user
' designs it and SaveCommandHandler stores the layout in the template.

''' <summary>GRUPLA.AV-ALUMNOS group.</summary>
Public Class PlantillaAlumnos
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaAlumnos"
    End Sub
End Class

''' <summary>GRUPLA.AV-FACTURAS group.</summary>
Public Class Plantillafacturas
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "Plantillafacturas"
    End Sub
End Class

''' <summary>GRUPLA.AV-RECIBOS group.</summary>
Public Class PlantillaRecibos
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaRecibos"
    End Sub
End Class

''' <summary>GRUPLA.AV-PROFESORES group.</summary>
Public Class PlantillaProfesores
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaProfesores"
    End Sub
End Class

''' <summary>GRUPLA.AV-CLASES group.</summary>
Public Class PlantillaClase
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaClase"
    End Sub
End Class

''' <summary>GRUPLA.AV-PREPARACIONEXAMEN group.</summary>
Public Class PlantillaPreparacionExamen
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaPreparacionExamen"
    End Sub
End Class

''' <summary>GRUPLA.AV-GRUPOALUMNOS group.</summary>
Public Class PlantillaGrupoAlumnos
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaGrupoAlumnos"
    End Sub
End Class

''' <summary>GRUPLA.AV-ALUMNOSDEGRUPOS group.</summary>
Public Class PlantillaAlumnosDeGrupos
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaAlumnosDeGrupos"
    End Sub
End Class

''' <summary>GRUPLA.AV-LIBROS group.</summary>
Public Class PlantillaLibro
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaLibro"
    End Sub
End Class

''' <summary>GRUPLA.AV-UNIDADES group.</summary>
Public Class PlantillaAlumnoUnidad
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaAlumnoUnidad"
    End Sub
End Class

''' <summary>GRUPLA.AV-CALIFICACIONESPER group.</summary>
Public Class PlantillaEvaluacionPersonalizada
    Inherits DevExpress.XtraReports.UI.XtraReport
    Public Sub New()
        Name = "PlantillaEvaluacionPersonalizada"
    End Sub
End Class
