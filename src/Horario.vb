''' <summary>
''' Carries a single mutable Descripcion string, which stays Nothing until a caller assigns it.
''' </summary>
Public Class Horario
    Public Property Descripcion As String

End Class
