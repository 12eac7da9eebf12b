Imports System.Data.Objects
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Mvvm
Imports tsWPF
Imports tsl5.Datos
Imports bd = bdGarlaVan
Imports c = bdGarlaVan.Utilidades
Imports ent = bdGarlaVan

Partial Public Class ucCursos
	Implements tsWPF.IApLineas

	Dim bd As ent.m3academiaEntities

#Region "REGION OBLIGATORIA EN WORKSPACES"

	WithEvents ApLineas As tsWPF.ApLineas
	Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
		Get
			Return "Cursos"
		End Get
	End Property
	Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
		' The billing columns are only hidden. Facturado and Pendiente are still computed and kept
		' in every row.
		If Not Comun.ObtienePermisos(bd, "DATECOGLOB", ApLineas.dsc.idUsuario).Otros Then
			gcFacturado.Visible = False
			gcPendiente.Visible = False
		End If
	End Sub

	Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar
		Select Case Celda.Column.FieldName.ToLower
		End Select

		' This opens the course of the focused row whatever cell was edited, because the empty
		' Select leaves no column-specific case.
		Dim idCurso As Integer = gc.CurrentItem.Curso.idCurso
		Dim uc As New ucCurso
		Dim wi As dxwInicio = Window.GetWindow(Me)
		Comun.AbrirUcCL(uc, wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idCurso, True)
	End Sub

#End Region

	'suponemos que sólo se asignará un objeto a Datacontext en lugar de una lista de objetos.
	'PRECAUCION: Cuando se pasa el datacontext del UserControl a ApLineas sólo hay que pasar 1 objeto.
	'No utilizar listas de objetos porque si se produce alguna actualización de BD entonces el
	'evento Actualizando envia a la BD todos los objetos que haya en el DataContext del UserControl
	'asociado a Aplineas.datacontext.
	Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) _
		Implements tsWPF.IApLineas.EstableceDataContext
		'NOTA: Esta rutina no debe asignar valor a la propiedad DataContext del control porque
		'el control asociado a ApLineas.Datacontext debe ser el que se asigne en UserControl.DataContext

		'NOTA: Todos los objetos que se pasen a Datacontext con el método "pisarif" deben estar
		'obligatoriamente vinculados a la conexión de Aplineas.dcn. Es la conexion transaccional
		'NOTA: Los objectos que se pasen a BD_A_El USUARIO en el datacontext DEBEN ESTAR VINCULADOS
		'CON LA CONEXION PRINCIPAL bd. NUNCA JAMAS CON bdBackground.
		Try
			Dim Ahora As DateTime = Comun.AhoraMysql(bd)
			' Each total checks the invoice count before summing because a LINQ to Entities Sum
			' over no rows comes back null, which cannot fill a Double. A course with no invoices
			' shows 0.0 in both columns instead of failing.
			Dim cursos = From c In bd.cursos Select Curso = c, _
				Pendiente = If(c.matriculas.SelectMany(Function(x) x.facturas).Count = 0, 0.0, c.matriculas.SelectMany(Function(x) x.facturas).Sum(Function(X) X.ImportePendiente)), _
				Facturado = If(c.matriculas.SelectMany(Function(x) x.facturas).Count = 0, 0.0, c.matriculas.SelectMany(Function(x) x.facturas).Sum(Function(X) X.Importe)), _
				NumeroAlumnos = c.matriculas.Where(Function(x) x.FechaBaja.HasValue = False).Count
			' Only running courses are kept, those whose FechaFin is strictly later than Ahora,
			' latest end first. With "Incluir todas" checked, no ordering is applied.
			If Not cbIncluirTodas.IsChecked Then cursos = cursos.Where(Function(x) x.Curso.FechaFin > Ahora).OrderByDescending(Function(x) x.Curso.FechaFin)

			' The query runs here, and again on every checkbox change, so totals always reflect
			' the database at that moment.
			DataContext = cursos.ToList
			gc.ItemsSource = DataContext

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub

	Public ReadOnly Property NombreTablaBase As String _
		Implements tsWPF.IApLineas.NombreTablaBase
		Get
			Return "cursos"
		End Get
	End Property
	Public Sub Nuevo() Implements IApLineas.Nuevo

		Dim uc As New ucCurso
		Dim wi As dxwInicio = Window.GetWindow(Me)
		' Passing Nothing instead of an idCurso opens ucCurso for a new course.
		Comun.AbrirUcCL(uc, wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

	End Sub
	Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
		Return gc
	End Function

	Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) _
			Implements tsWPF.IApLineas.EstableceApLin
		ApLineas = ApLin
	End Sub
	Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
		' bd is assigned only here, and every other query on this screen assumes this has already
		' run.
		bd = c.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
		Return bd
	End Function
	Public Function ObtienePermisos() As Permisos Implements tsWPF.IApLineas.ObtienePermisos
		'NOTA: Tenga en cuenta quye la API de tsWPF se ha modificado en Noviembre 2015
		'para que se ANULEN los accesos a las pantallas que tengan con nivel D
		Return Comun.ObtienePermisos(bd, "AP.CURSOS", ApLineas.dsc.idUsuario)
	End Function

	Public Sub New()
		InitializeComponent()

		'vinculamos el evento de dobleclic de la rejilla con el método Seleccionar.
		gc.View.Tag = New DelegateCommand(Of Object)(AddressOf Seleccionar)
	End Sub

	Private Sub Seleccionar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData)
		Select Case Celda.Column.FieldName.ToLower
			Case "profesor"
				Dim uc As New ucProfesor
				Dim cls As ent.clases = Celda.RowData.Row
				Dim wi As dxwInicio = Window.GetWindow(Me)
				Comun.AbrirUcCL(uc, wi.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, cls.idProfesor, True)
			Case "descripcion"

			Case Else
				Exit Sub
		End Select

	End Sub
	Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
		Return "idClase"
	End Function

	Private Sub cbIncluirTodas_Cambiado(ByVal sender As Object, ByVal e As RoutedEventArgs)
		EstableceDataContext(DataContext)
	End Sub

End Class
