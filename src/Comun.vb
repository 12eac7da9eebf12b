' Holds the client session's shared state (current teacher, centres, filter mode, default cash
' box, configuration, connection and session objects, temporary folder) and a few helpers built on
' it. AhoraMysql reads the clock from the first configured database and falls back to the local
' clock. ListaTipoFiltrado supplies the fixed filter choices. Both ObtienePermisos overloads
' resolve the same seven flags in the same order: a "supervisor" user gets everything, a missing
' permission id gets nothing, a user-specific authorization beats the group one, and otherwise
' everything is denied. One overload queries the database and the other works on lists the caller
' has already loaded.
Imports bdGarlaVan
Imports tsl5.Datos
Imports DevExpress.Entity.Model.Metadata
Imports DevExpress.Mvvm.Native
Imports bdGarlaVan.profesores

Partial Public Class Comun
    Friend Shared idProfesor As Integer
    Friend Shared idCentros As Integer()
    Friend Shared Property TipoFiltrado As Enumeraciones.TipoFiltroProfesor
    ''' <summary>
    ''' Nullable, so having no default cash box is represented by Nothing rather than by a sentinel
    ''' id.
    ''' </summary>
    Friend Shared idCajaPredeterminada As Integer?
    Public Shared dwi As GarlaVan.dxwInicio
    Friend Shared dcfg As New tsl5.Datos.DatosConfiguracionCliente
    Friend Shared dcn As New tsl5.Datos.DatosConexionCliente
    Friend Shared Property dsc As New tsl5.Datos.DatosSesionCliente
    Friend Shared OtrosParametros As String = ""
    Friend Shared Profesores As List(Of bdGarlaVan.profesores)
    ''' <summary>
    ''' GetTempPath ends in a separator, so a temp path of "C:\Temp\" gives "C:\Temp\garlaVan\".
    ''' Nothing here creates the folder.
    ''' </summary>
    Friend Shared RutaTemporal As String = System.IO.Path.GetTempPath + "garlaVan\"

    ''' <summary>
    ''' A context passed by the caller is used as is and left open. Without one, a context is opened
    ''' on the first entry of dcn.BasesDatos, so that list must not be empty, and it is closed in
    ''' Finally.
    ''' </summary>
    Friend Shared Function AhoraMysql(Optional bdm3a As bdGarlaVan.m3academiaEntities = Nothing) As DateTime
        Dim propia As Boolean = bdm3a Is Nothing
        Try
            If propia Then bdm3a = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
            Dim fecha As DateTime = bdm3a.ExecuteStoreQuery(Of DateTime)("select now() as Ahora").First
            Return fecha
        Catch ex As Exception
            ' Any failure, whether in the connection or the query, silently returns the local
            ' machine time, so callers cannot tell which clock they got.
            Return Now()
        Finally
            ' Only a context opened here is disposed. The Nothing check covers NuevaConexion
            ' throwing before the assignment.
            If propia AndAlso bdm3a IsNot Nothing Then bdm3a.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns a new list on each call, with values 1, 2 and 3 in that fixed order.
    ''' </summary>
    Friend Shared Function ListaTipoFiltrado() As List(Of TipoFiltrado)
        Dim res As List(Of TipoFiltrado) = New List(Of TipoFiltrado)
        res.Add(New TipoFiltrado With {.Descripcion = "FILTRAR POR CENTRO ACADEMICO", .Valor = 1})
        res.Add(New TipoFiltrado With {.Descripcion = "FILTRAR POR SUS CLASES", .Valor = 2})
        res.Add(New TipoFiltrado With {.Descripcion = "SIN FILTRO", .Valor = 3})

        Return res
    End Function

    Public Shared Function ObtienePermisos(bd As m3academiaEntities, idPermiso As Integer?, idUsuario As Integer) As tsWPF.Permisos
        Dim Permisos As New tsWPF.Permisos

        ' First throws if no user has this id. Comparing after ToLower makes "Supervisor" match as
        ' well.
        Dim Usuario As usuarios = (From u In bd.usuarios Where u.idUsuario = idUsuario).First
        'Primero comprobamos si tiene concedidos permisos para esta tarea específica
        If Usuario.Usuario.ToLower = "supervisor" Then
            Permisos.Consultar = True
            Permisos.Eliminar = True
            Permisos.Nuevos = True
            Permisos.Otros = True
            Permisos.Modificar = True
            Permisos.Impresion = True
            Permisos.Exportar = True
        Else
            If idPermiso Is Nothing Then
                Permisos.Consultar = False
                Permisos.Eliminar = False
                Permisos.Nuevos = False
                Permisos.Otros = False
                Permisos.Modificar = False
                Permisos.Impresion = False
                Permisos.Exportar = False
            Else
                ' The query is deferred, so Count and each of the seven First calls below run it
                ' again against the database.
                Dim ausu = From a In bd.autorizacionesusuarios Where (a.permisos.idPermiso = idPermiso) And (a.idUsuario = idUsuario)
                ' When several user rows match, only the first is used and its flags replace the
                ' group's completely.
                If ausu.Count = 0 Then
                    'Si no tiene concedidos permisos para esta tarea busco los permisos del grupo al que pertenece
                    Dim idGrupo As Integer? = (From u In bd.usuarios Where u.idUsuario = idUsuario).First.idGrupo
                    Dim ag = From g In bd.autorizacionesgrupos Where (g.permisos.idPermiso = idPermiso) And (g.idGrupo = idGrupo)
                    ' With no user row and no group row, every flag is false. That is the same
                    ' result as a missing permission id.
                    If ag.Count = 0 Then
                        Permisos.Consultar = False
                        Permisos.Eliminar = False
                        Permisos.Nuevos = False
                        Permisos.Otros = False
                        Permisos.Modificar = False
                        Permisos.Impresion = False
                        Permisos.Exportar = False
                    Else
                        Permisos.Consultar = ag.First.PermitirConsultas
                        Permisos.Eliminar = ag.First.PermitirEliminaciones
                        Permisos.Nuevos = ag.First.PermitirNuevos
                        Permisos.Otros = ag.First.OtrosPermisos
                        Permisos.Modificar = ag.First.PermitirModificaciones
                        Permisos.Impresion = ag.First.PermitirImpresiones
                        Permisos.Exportar = ag.First.PermitirExportar
                    End If
                Else
                    Permisos.Consultar = ausu.First.PermitirConsultas
                    Permisos.Eliminar = ausu.First.PermitirEliminaciones
                    Permisos.Nuevos = ausu.First.PermitirNuevos
                    Permisos.Otros = ausu.First.OtrosPermisos
                    Permisos.Modificar = ausu.First.PermitirModificaciones
                    Permisos.Impresion = ausu.First.PermitirImpresiones
                    Permisos.Exportar = ausu.First.PermitirExportar
                End If
            End If
        End If

        Return Permisos
    End Function
    ''' <summary>
    ''' Uses the same precedence as the database overload, but filters in memory over the given
    ''' lists. Those lists must hold the user's and group's rows, and every row needs its permisos
    ''' loaded, or reading idPermiso throws.
    ''' </summary>
    Public Shared Function ObtienePermisos(usuario As bdGarlaVan.usuarios, autorizacionesusuarios As List(Of bdGarlaVan.autorizacionesusuarios), autorizacionesgrupos As List(Of bdGarlaVan.autorizacionesgrupos), idPermiso As Integer?, idUsuario As Integer) As tsWPF.Permisos
        Dim Permisos As New tsWPF.Permisos
        'Primero comprobamos si tiene concedidos permisos para esta tarea específica

        If usuario.Usuario.ToLower = "supervisor" Then
            Permisos.Consultar = True
            Permisos.Eliminar = True
            Permisos.Nuevos = True
            Permisos.Otros = True
            Permisos.Modificar = True
            Permisos.Impresion = True
            Permisos.Exportar = True
        Else
            If idPermiso Is Nothing Then
                Permisos.Consultar = False
                Permisos.Eliminar = False
                Permisos.Nuevos = False
                Permisos.Otros = False
                Permisos.Modificar = False
                Permisos.Impresion = False
                Permisos.Exportar = False
            Else
                ' Filters on the idUsuario parameter, not on usuario.idUsuario, so the two should
                ' refer to the same user.
                Dim ausu = From a In autorizacionesusuarios Where (a.permisos.idPermiso = idPermiso) And (a.idUsuario = idUsuario)
                If ausu.Count = 0 Then
                    'Si no tiene concedidos permisos para esta tarea busco los permisos del grupo al que pertenece
                    Dim idGrupo As Integer? = usuario.idGrupo
                    ' With in-memory LINQ, a Nothing idGrupo makes the nullable comparison
                    ' Nothing, which Where treats as false. No group row then matches and all
                    ' flags end up false.
                    Dim ag = From g In autorizacionesgrupos Where (g.permisos.idPermiso = idPermiso) And (g.idGrupo = idGrupo)
                    If ag.Count = 0 Then
                        Permisos.Consultar = False
                        Permisos.Eliminar = False
                        Permisos.Nuevos = False
                        Permisos.Otros = False
                        Permisos.Modificar = False
                        Permisos.Impresion = False
                        Permisos.Exportar = False
                    Else
                        Permisos.Consultar = ag.First.PermitirConsultas
                        Permisos.Eliminar = ag.First.PermitirEliminaciones
                        Permisos.Nuevos = ag.First.PermitirNuevos
                        Permisos.Otros = ag.First.OtrosPermisos
                        Permisos.Modificar = ag.First.PermitirModificaciones
                        Permisos.Impresion = ag.First.PermitirImpresiones
                        Permisos.Exportar = ag.First.PermitirExportar
                    End If
                Else
                    Permisos.Consultar = ausu.First.PermitirConsultas
                    Permisos.Eliminar = ausu.First.PermitirEliminaciones
                    Permisos.Nuevos = ausu.First.PermitirNuevos
                    Permisos.Otros = ausu.First.OtrosPermisos
                    Permisos.Modificar = ausu.First.PermitirModificaciones
                    Permisos.Impresion = ausu.First.PermitirImpresiones
                    Permisos.Exportar = ausu.First.PermitirExportar
                End If
            End If
        End If

        ' A new Permisos object is built on every call, so changing the result does not affect
        ' later calls.
        Return Permisos
    End Function


End Class
