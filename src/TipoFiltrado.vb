''' <summary>
''' Holds a description and a value, both untyped Object properties.
''' </summary>
Public Class TipoFiltrado
    Public Property Descripcion
    Public Property Valor
End Class
