' A WPF user control that lists transport groups ("Rutas") in a grid and plugs into a host through
' IApLineas. bd is set only by ObtieneContexto and ApLineas only by EstableceApLin, so both must
' run before EstableceDataContext, ObtienePermisos or the event handlers use them.
' EstableceDataContext loads the rows and fills the print template list, and the checkbox handlers
' call it again to reload. Editing and creating both open a ucGrupoTransportes in the main
' window's document group and differ only in the id passed. Printing feeds a transport report with
' rows for the chosen template id.
Imports System.Windows
Imports tsWPF
Imports bdGarlaVan
Imports DevExpress.Xpf.Core

Public Class ucGruposTransportes
	Implements IApLineas

#Region "Propiedades"

	''' <summary>
	''' Stays Nothing until ObtieneContexto runs, and every query here reads it.
	''' </summary>
	Private bd As bdGarlaVan.calnoriaEntities 'El contexto
	WithEvents ApLineas As ApLineas

#End Region

#Region "Implementación Interface IApLineas"
	Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
		Get
			Return "Rutas"
		End Get
	End Property


	Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
		' If no row is current, DirectCast yields Nothing and reading idGrupo throws
		' NullReferenceException.
		Dim ido = DirectCast(gc.CurrentItem, grupostransportes).idGrupo
		Dim ucc = New ucGrupoTransportes()
		' Throws InvalidCastException if the hosting window is not a dxwInicio.
		Dim vt = CType(Window.GetWindow(Me), dxwInicio)
		' Passing the row id opens the existing group, while Nuevo passes Nothing in this
		' position.
		AbrirUcCL(ucc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, ido, True)
	End Sub

	Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
		Try
			Dim lis As List(Of grupostransportes)
			' GetValueOrDefault turns an indeterminate checkbox into False, so only current groups
			' are listed.
			If cbIncluirTodos.IsChecked.GetValueOrDefault = True Then
				lis = (From c In bd.grupostransportes
					   Order By c.HoraInicio).ToList
			Else
				' Keeps groups with no end date or one from today on, so a group that ended
				' yesterday is dropped.
				lis = (From c In bd.grupostransportes
					   Where (c.FechaFin Is Nothing) OrElse (c.FechaFin >= Date.Today)
					   Order By c.HoraInicio).ToList
			End If
			' DataContext is ByRef, so the caller's variable receives the new list.
			DataContext = lis
			gc.DataContext = lis
			gc.ItemsSource = lis

			'Estos son los datos que se enviarán a imprimir
			Dim Lplantillas As New List(Of Plantilla)
			' ImprimirPlantilla receives these ids, 0 to 5, and passes them to
			' ObtieneAlumnosTransportes.
			Dim pla1 = New Plantilla With {.Descripcion = "RUTAS TODOS LOS DIAS DE LA SEMANA", .idPlantilla = 0}
			Dim pla2 = New Plantilla With {.Descripcion = "RUTAS LUNES", .idPlantilla = 1}
			Dim pla3 = New Plantilla With {.Descripcion = "RUTAS MARTES", .idPlantilla = 2}
			Dim pla4 = New Plantilla With {.Descripcion = "RUTAS MIERCOLES", .idPlantilla = 3}
			Dim pla5 = New Plantilla With {.Descripcion = "RUTAS JUEVES", .idPlantilla = 4}
			Dim pla6 = New Plantilla With {.Descripcion = "RUTAS VIERNES", .idPlantilla = 5}
			Lplantillas.Add(pla1)
			Lplantillas.Add(pla2)
			Lplantillas.Add(pla3)
			Lplantillas.Add(pla4)
			Lplantillas.Add(pla5)
			Lplantillas.Add(pla6)

			ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = Lplantillas
			' Preselects template 0, the one covering every weekday.
			ApLineas.ContenedorL.bePlantilla.EditValue = Lplantillas.First.idPlantilla
		Catch ex As Exception
			' Errors, including a missing bd or ApLineas, are shown as a message and not rethrown.
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub


	Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
		' EstableceDataContext replaces the control's own DataContext with the reloaded list.
		EstableceDataContext(DataContext)
	End Sub

	Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
		Get
			Return "grupostransportes" 'La tabla/vista a la que hace referencia este docAcademia
		End Get

	End Property

	Public Sub Nuevo() Implements IApLineas.Nuevo
		Dim ucc = New ucGrupoTransportes()
		Dim vt = CType(Window.GetWindow(Me), dxwInicio)
		AbrirUcCL(ucc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
	End Sub


	Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
		Return gc
	End Function

	Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
		Me.ApLineas = ApLin
	End Sub

	Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
		' Only the first database listed in the connection data is used.
		bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
		Return bd
	End Function

	Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
		Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
		' Deletion is turned off whatever the stored permissions allow.
		p.Eliminar = False
		Return p
	End Function

	Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
		EstableceDataContext(DataContext)
	End Sub

	Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
		EstableceDataContext(DataContext)
	End Sub

	Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
		Return "idGrupo"
	End Function

	Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
		Dim q = ucTransportes.ObtieneAlumnosTransportes(bd, idPlantilla)
		Dim infTran As New PlantillaTransporte
		infTran.DataSource = q
		Informes.ImprimeInforme(infTran, False)
	End Sub

#End Region

End Class
