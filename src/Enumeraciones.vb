''' <summary>
''' Holds two enumerations; teacher filter values are 1, 2 and 3.
''' </summary>
Friend Class Enumeraciones
    Friend Enum GrupoPlantillas
        RECIBOS
        facturas
        ALUMNOS
    End Enum
    Friend Enum TipoFiltroProfesor
        FILTRAR_POR_CENTRO_ACADEMICO = 1
        FILTRAR_POR_SUS_CLASES = &H2
        SIN_FILTRO = &H3
    End Enum

End Class
