' Dialog for choosing students: the constructor stores the course, centre, school-year,
' reference-date and current-student filters in fields that the window's Loaded handler uses. The
' toolbar button closes the window with a True DialogResult, and toggling the include-all checkbox
' reruns the Loaded handler.
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports tsl5.Datos

Partial Public Class dxwAgregarAlumnos
    Inherits DevExpress.Xpf.Core.DXWindow

    Friend NuevosAlumnos As New List(Of AlumnosUltimaClase)
    ''' <summary>
    ''' Stays False until the constructor has stored every parameter, so the checkbox handler cannot
    ''' reload with half-set filters.
    ''' </summary>
    Private Cargado As Boolean = False

    Private Sub AgregarSeleccionados(sender As Object, e As ItemClickEventArgs) Handles btNuevaFactura.ItemClick
        ' A True DialogResult tells the ShowDialog caller to accept the selection.
        Me.DialogResult = True
        Me.Close()
    End Sub
    Public Sub New(dcn As DatosConexionCliente, AlumnosActuales As List(Of Integer), idCurso As Integer, Optional idCentroAcademico As Integer = 0, Optional idCentroEscolar As Integer? = Nothing, Optional CursoEscolar As String = "", Optional LetraCursoEscolar As String = "", Optional fechaReferencia As Date? = Nothing, Optional FuerzaMostrarFiltros As Boolean = False, Optional SeleccionarTodos As Boolean = False)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _idCentroAcademico = idCentroAcademico
        _idCurso = idCurso
        _idCentroEscolar = idCentroEscolar
        _CursoEscolar = CursoEscolar
        _LetraCursoEscolar = LetraCursoEscolar
        _AlumnosActuales = AlumnosActuales
        _FechaReferencia = fechaReferencia
        _FuerzaMostrarFiltros = FuerzaMostrarFiltros
        cbIncluirTodos.IsChecked = SeleccionarTodos
        _dcn = dcn
        ' Set last, so setting IsChecked above does not trigger a reload.
        Cargado = True

    End Sub

    Private Sub cbIncluirTodos_Checked(sender As Object, e As RoutedEventArgs)
        ' Passes Nothing for sender and arguments, so the Loaded handler must not use them.
        If Cargado Then dxwAgregarAlumnos_Loaded(Nothing, Nothing)
    End Sub
End Class
