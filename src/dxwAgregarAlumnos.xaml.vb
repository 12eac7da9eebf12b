Imports bdGarlaVan
Imports System.Data.Entity
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports GarlaVan.tsWPF
Imports tsl5.Datos
Imports DevExpress.Mvvm.Native
Imports DevExpress.Xpf.Core
Imports GarlaVan.F
Imports DevExpress.Mvvm.Selectors
Imports DevExpress.Office.History
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.Xpf.Editors

Partial Public Class dxwAgregarAlumnos
    Inherits DXWindow

#Region "Declaraciones"

    Private _AlumnosActuales As List(Of Integer)

    Private _idCurso As Integer
    Private _idCentroAcademico As Integer
    ''' <summary>
    ''' Nullable, so it may hold Nothing; check HasValue before reading Value.
    ''' </summary>
    Private _idCentroEscolar As Integer?
    Private _CursoEscolar As String
    Private _LetraCursoEscolar As String
    Private _dcn As DatosConexionCliente
    Private bd As calnoriaEntities
    ''' <summary>
    ''' Nullable like _idCentroEscolar, so it may hold Nothing.
    ''' </summary>
    Private _FechaReferencia As Date?
    Private _FuerzaMostrarFiltros As Boolean

#End Region

End Class
