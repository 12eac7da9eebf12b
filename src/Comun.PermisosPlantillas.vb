' Resolves a user's access rights for a permission code and builds the list of templates the
' session user may see. ObtienePermisos reads the rights from the user's own authorization row
' first, falls back to the user's group row, and otherwise denies everything. ObtienePlantillas
' picks templates in the requested groups that are not hidden, and keeps those with no permission
' or whose permission grants the Otros right. It loads the authorization tables once, before its
' loop.
Imports tsl5.Datos
Imports bdGarlaVan
Imports System.Data.SqlClient
Imports tsUtilsGarlaVan
Imports tsWPF

Partial Public Class Comun

    Public Shared Function ObtienePermisos(bd As m3academiaEntities, Codigo As String, idUsuario As Integer) As Permisos

        Dim Permisos As New Permisos

        ' The account named usuario_demo, compared case-insensitively, gets every right whatever
        ' the authorization rows say.
        If bd.usuarios.Select(Function(u) u).First(Function(u) u.idUsuario = idUsuario).Usuario.ToLower = "usuario_demo" Then
            Permisos.Consultar = True
            Permisos.Eliminar = True
            Permisos.Nuevos = True
            Permisos.Otros = True
            Permisos.Modificar = True
            Permisos.Impresion = True
            Permisos.Exportar = True
            Return Permisos
        End If

        ' A user-level authorization row for the code takes precedence; the group is consulted
        ' only when no such row exists.
        Dim P = From a In bd.autorizacionesusuarios Where (a.permisos.CodigoPermiso = Codigo And a.idUsuario = idUsuario)
        If P.Count = 0 Then
            Dim idGrupo As Integer?
            ' A user with no group matches no group row, so has no rights.
            idGrupo = bd.usuarios.Select(Function(u) u).First(Function(u) u.idUsuario = idUsuario).idGrupo
            Dim PG = From g In bd.autorizacionesgrupos Where (g.permisos.CodigoPermiso = Codigo And g.idGrupo = idGrupo)
            ' With neither a user row nor a group row, all seven rights are denied.
            If PG.Count = 0 Then
                Permisos.Consultar = False
                Permisos.Eliminar = False
                Permisos.Nuevos = False
                Permisos.Otros = False
                Permisos.Modificar = False
                Permisos.Impresion = False
                Permisos.Exportar = False
            Else
                Permisos.Consultar = PG.First.PermitirConsultas.Value
                Permisos.Eliminar = PG.First.PermitirEliminaciones.Value
                Permisos.Nuevos = PG.First.PermitirNuevos.Value
                Permisos.Otros = PG.First.OtrosPermisos.Value
                Permisos.Modificar = PG.First.PermitirModificaciones.Value
                Permisos.Impresion = PG.First.PermitirImpresiones.Value
                Permisos.Exportar = PG.First.PermitirExportar.Value
            End If
        Else
            ' If several user rows match, only the first is used, and each right copies that row's
            ' flag.
            Permisos.Consultar = P.First.PermitirConsultas.Value
            Permisos.Eliminar = P.First.PermitirEliminaciones.Value
            Permisos.Nuevos = P.First.PermitirNuevos.Value
            Permisos.Otros = P.First.OtrosPermisos.Value
            Permisos.Modificar = P.First.PermitirModificaciones.Value
            Permisos.Impresion = P.First.PermitirImpresiones.Value
            Permisos.Exportar = P.First.PermitirExportar.Value
        End If

        Return Permisos

    End Function

    Friend Shared Function ObtienePlantillas(bd As calnoriaEntities, Grupos() As String, Optional IncluirTipoListado As Boolean = True) As List(Of Plantilla)
        Try
            ' Only templates assigned to a group are considered; the group's enumeration code is
            ' projected so it can be matched against Grupos.
            Dim q = (From p In bd.plantillas Where p.idGrupo IsNot Nothing Select p.idPlantilla, p.Descripcion, grupo = p.enumeraciones.Codigo, p.TipoListado, p.idGrupo, p.idPermiso, p.Oculta)
            ' When IncluirTipoListado is False, templates flagged as listings are removed inside
            ' the database query.
            If IncluirTipoListado = False Then q = From p In q Where p.TipoListado = False

            ' Grupos.Contains runs after ToList, so the group filter is applied in memory.
            Dim qq = q.ToList.Where(Function(p) Grupos.Contains(p.grupo))

            Dim PlantillasGrupos As New List(Of Plantilla)
            Dim UsuarioSesion = bd.usuarios.Where(Function(x) x.idUsuario = dsc.idUsuario).First
            ' Both authorization tables are loaded once, so the permission check for each template
            ' in the loop needs no further queries.
            Dim ListaGrupos = bd.autorizacionesgrupos.ToList
            Dim ListaUsuarios = bd.autorizacionesusuarios.ToList
            For Each r In qq
                ' A template is kept when it is not hidden and either has no permission or grants
                ' the session user the Otros right; for example, a visible template with idPermiso
                ' 5 is dropped if that right is False.
                If (r.idPermiso Is Nothing OrElse ObtienePermisos(UsuarioSesion, ListaUsuarios, ListaGrupos, r.idPermiso, dsc.idUsuario).Otros = True) AndAlso r.Oculta = False Then
                    Dim P As New Plantilla
                    P.idPlantilla = r.idPlantilla
                    P.Descripcion = r.Descripcion
                    PlantillasGrupos.Add(P)
                End If
            Next
            ' Templates are returned sorted alphabetically by description.
            Return PlantillasGrupos.OrderBy(Function(X) X.Descripcion).ToList
        Catch ex As Exception
            ' Any failure returns an empty list, which the callers' Count checks handle.
            Return New List(Of Plantilla)
        End Try
    End Function


End Class
