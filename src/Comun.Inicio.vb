''' <summary>
''' Session state that the start (dxwInicio) fills after the login, and w(Of T), a row that holds one value.
''' </summary>
Partial Public Class Comun
    ''' <summary>
    ''' Fills the shared state from the logged-in user. idCentros is never Nothing: a user with no
    ''' authorised centre sees every centre. A missing or unknown filter type gives teachers their
    ''' own classes and everyone else no filter.
    ''' </summary>
    Friend Shared Sub IniciaSesion(bd As calnoriaEntities, u As usuarios)
        dsc.idUsuario = u.idUsuario
        bdGarlaVan.Utilidades.idUsuario = u.idUsuario
        bdGarlaVan.Utilidades.NombreUsuario = u.Nombre
        Dim p As profesores = u.profesores.FirstOrDefault
        idProfesor = If(p Is Nothing, 0, p.idProfesor)
        idCentros = u.centrosacademicosautorizados.Select(Function(c) c.idCentroAcademico).ToArray
        If idCentros.Length = 0 Then idCentros = bd.centrosacademicos.Select(Function(c) c.idCentroAcademico).ToArray
        Dim tf As Integer = u.TipoFiltrado.GetValueOrDefault
        TipoFiltrado = If(tf >= 1 AndAlso tf <= 3, tf, If(idProfesor > 0, Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES, Enumeraciones.TipoFiltroProfesor.SIN_FILTRO))
        idCajaPredeterminada = u.idCajaPredeterminada
        idCuentaCorreo = u.idCuentaCorreo
        Convertidores.Configuracion.EsProfesor = idProfesor > 0
        CargaListaProfesores(bd)
    End Sub

    ''' <summary>One value as a row (ucProfesores gives the teachers' names to the scheduler as resources).</summary>
    Public Class w(Of T)
        Public Property Valor As T
        Public Sub New(Valor As T)
            Me.Valor = Valor
        End Sub
        Public Overrides Function ToString() As String
            Return If(Valor Is Nothing, "", Valor.ToString)
        End Function
    End Class
End Class
