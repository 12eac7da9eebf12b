''' <summary>
''' Holds one settable Descripcion string with no validation; unassigned, it reads as Nothing.
''' </summary>
Public Class Modalidad
    Public Property Descripcion As String
End Class
