' Adds no members to the ucAlumno user control; Convocatoria simply pairs an integer id with a
' text description.
Imports bd = bdGarlaVan.Service
Imports Dashboard = bdGarlaVan.Service.Dashboard
Imports tsWPF
Imports System.Data.Entity
Imports bdGarlaVan
Imports System.Timers



Partial Public Class ucAlumno
    Inherits System.Windows.Controls.UserControl

End Class

Public Class Convocatoria
    Property idConvocatoria As Integer
    Property Descripcion As String
End Class
