Imports GarlaVan.bdGarlaVan
Imports System.Data.Common
Imports System.Data.Objects.SqlClient
Imports System.Xml.XPath
Imports System.Windows
Imports System.Data.Objects
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Browsing.Design
Imports System.Reflection.Emit
Imports System.Data.Entity.Core.Objects
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports System.Runtime.InteropServices.WindowsRuntime
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.NavBar.Native.AccessibilityExtensions
Imports System.Runtime.Versioning
Imports DevExpress.Xpo.Logger

Partial Public Class Comun

#Region "DECLARACIONES"
#End Region

#Region "CONSULTAS A LA DB"


    ''' <summary>
    ''' Devuelve la lista de profesores. 
    ''' Si hay un profesor anterior informado (puede ser activo o desactivado) lo añade
    ''' </summary>
    ''' <param name="bd"></param>
    ''' <param name="idProfesorAnterior"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ObtieneListaProfesores(bd As calnoriaEntities, Optional idProfesorAnterior? As Integer = Nothing)
        If idProfesorAnterior Is Nothing Then
            Return (From a In bd.profesores Where a.FechaBaja = Nothing Order By a.Nombre, a.Apellidos Select New With {.NombreCompleto = String.Concat(a.Nombre, " ", a.Apellidos), .idProfesor = a.idProfesor}).ToList
        Else
            ' The Or keeps the previously chosen teacher in the list even after a leave date has
            ' been set, so an existing record still shows its value.
            Return (From a In bd.profesores Where a.FechaBaja = Nothing Or (a.idProfesor = idProfesorAnterior) Order By a.Nombre, a.Apellidos Select New With {.NombreCompleto = String.Concat(a.Nombre, " ", a.Apellidos), .idProfesor = a.idProfesor}).ToList
        End If
    End Function

    ''' <summary>
    ''' Devuelbe los profesores que no se encuentran en la lista de idProfesorAnteriores[] 
    ''' </summary>
    ''' <param name="bd"></param>
    ''' <param name="idProfesorAnteriores"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ObtieneListaProfesores(bd As calnoriaEntities, idProfesorAnteriores?() As Integer)
        ' Active teachers are returned together with every teacher in the array, whether active or
        ' not.
        Return (From a In bd.profesores Where a.FechaBaja = Nothing Or (idProfesorAnteriores.Contains(a.idProfesor)) Order By a.Nombre, a.Apellidos Select New With {.NombreCompleto = String.Concat(a.Nombre, " ", a.Apellidos), .idProfesor = a.idProfesor}).ToList
    End Function

    ''' <summary>
    ''' Devuelve la lista de clientes.
    ''' Si hay un cliente anterior informado (puede ser activo o desactivado) lo añade
    ''' </summary>
    ''' <param name="bd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ObtieneListaClientes(bd As calnoriaEntities, Optional idClienteAnterior? As Integer = Nothing)
        If idClienteAnterior Is Nothing Then
            Return (From c In bd.clientes Where c.FechaBaja = Nothing Order By c.RazonSocial).ToList
        Else
            ' The previously chosen client is kept even if deactivated, as with teachers.
            Return (From c In bd.clientes Where c.FechaBaja = Nothing Or c.idCliente = idClienteAnterior Order By c.RazonSocial).ToList
        End If

    End Function

    ''' <summary>
    ''' Devuelve la lista de clases según los parámetros establecidos (actuales o todos)
    ''' </summary>
    ''' <param name="bd">Gestión Base de Datos</param>
    ''' <param name="Actuales">Verdadero (solo actuales)</param>
    ''' <param name="idClase">Si se informa, solo se obtiene esa clase</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ObtieneListaClases(bd As calnoriaEntities, Actuales As Boolean, Optional idClase? As Integer = Nothing) As List(Of clases)
        Dim _zDeLaClase As IQueryable(Of clases)
        Dim ahora As Date = Comun.AhoraMysql(bd) 'Fecha y hora actuales

        If idClase Is Nothing Then
            If Actuales Then
                ' A course ending exactly at the current moment is no longer treated as current.
                _zDeLaClase = (From c In bd.clases Where (c.cursos.FechaFin > ahora) Order By c.Descripcion)
            Else
                ' Newest course end dates come first, and classes that share one are sorted by
                ' description.
                _zDeLaClase = bd.clases.OrderByDescending(Function(c) c.cursos.FechaFin).ThenBy(Function(c) c.Descripcion)
            End If
        Else
            ' A specific class ignores Actuales, but the profile filter below still applies, so
            ' the result can be empty.
            _zDeLaClase = From x In bd.clases Where x.idClase = idClase
        End If

        'Filtrado en función del perfil
        Dim _zLista As New List(Of clases)
        ' A profile value that matches none of these cases leaves the list empty, so no classes
        ' are shown.
        Select Case TipoFiltrado
            Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO
                ' Classes outside the allowed centres are still included when they belong to the
                ' signed-in teacher.
                _zLista = (From c In _zDeLaClase.Select(Function(c) c) Where (idCentros.Contains(c.idCentroAcademico) Or c.idProfesor = idProfesor)).ToList
            Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                _zLista = (From c In _zDeLaClase.Select(Function(c) c) Where (c.idProfesor = idProfesor)).ToList
            Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                _zLista = _zDeLaClase.ToList
        End Select

        Return _zLista
    End Function

#End Region

End Class
