Imports bdGarlaVan

''' <summary>
''' Reglas de permisos de Comun.ObtienePermisos sobre listas ya cargadas: el supervisor lo puede
''' todo, la autorización del usuario manda sobre la de su grupo, y sin ninguna no hay permiso.
''' </summary>
Public Class PermisosTests

    <Fact>
    Public Sub UsuarioMandaSobreGrupoYSinAutorizacionNoHayPermiso()
        Dim permiso As New permiso With {.idPermiso = 7, .CodigoPermiso = "AP.ALUMNOS"}
        Dim usuario As New usuarios With {.idUsuario = 2, .Usuario = "ana", .idGrupo = 5}
        Dim grupo As New List(Of autorizacionesgrupos) From {
            New autorizacionesgrupos With {.idGrupo = 5, .idPermiso = 7, .permisos = permiso, .PermitirConsultas = True, .PermitirEliminaciones = True,
                .PermitirNuevos = True, .PermitirModificaciones = True, .PermitirImpresiones = True, .PermitirExportar = True, .OtrosPermisos = True}}
        Dim propias As New List(Of autorizacionesusuarios) From {
            New autorizacionesusuarios With {.idUsuario = 2, .idPermiso = 7, .permisos = permiso, .PermitirConsultas = True, .PermitirEliminaciones = False,
                .PermitirNuevos = False, .PermitirModificaciones = False, .PermitirImpresiones = False, .PermitirExportar = False, .OtrosPermisos = False}}

        ' The user has its own row for permission 7 allowing only queries, so it overrides the
        ' group's all-true row: Consultar true, Eliminar false.
        Dim p = GarlaVan.Comun.ObtienePermisos(usuario, propias, grupo, 7, 2)
        Assert.True(p.Consultar)
        Assert.False(p.Eliminar)

        ' With no row of its own, the group 5 row applies and everything, Eliminar included, is
        ' allowed.
        p = GarlaVan.Comun.ObtienePermisos(usuario, New List(Of autorizacionesusuarios), grupo, 7, 2)
        Assert.True(p.Eliminar)

        ' No permission id (Nothing) gives no permission even though both lists have rows for 7.
        p = GarlaVan.Comun.ObtienePermisos(usuario, propias, grupo, Nothing, 2)
        Assert.False(p.Consultar)

        ' User 3 has no row in propias and its idGrupo is not set to 5, so neither list applies
        ' and nothing is allowed.
        p = GarlaVan.Comun.ObtienePermisos(New usuarios With {.idUsuario = 3, .Usuario = "luis"}, propias, grupo, 7, 3)
        Assert.False(p.Consultar)

        ' The user named "Supervisor" gets every permission with empty lists and no permission id.
        p = GarlaVan.Comun.ObtienePermisos(New usuarios With {.Usuario = "Supervisor"}, New List(Of autorizacionesusuarios), New List(Of autorizacionesgrupos), Nothing, 1)
        Assert.True(p.Consultar AndAlso p.Exportar AndAlso p.Eliminar)
    End Sub

End Class
