' Lists receipts for a chosen cash box and date range in a grid, opens the related invoice in a
' ucFactura document, and prints receipts through templates. The host ApLineas drives the control
' through IApLineas: EstableceApLin and ObtieneContexto must run before EstableceDataContext,
' because that method reads ApLineas.dsc and queries through bd. EstableceDataContext fills the
' cash-box combo, sets both dates, loads the print templates and only then sets DatosCargados, so
' ObtieneRecibos starts querying. Each later change to a date or the box re-runs the query and
' replaces the grid source. Printing gathers marked or visible receipts and sends them to the
' mail-merge or report printer, depending on the template's group code.
Imports System.Windows
Imports System.Windows.Controls
Imports bdGarlaVan
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports tsl5.Datos
Imports System.Data.Objects
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
''' <summary>
''' Lógica de interacción para ucRecibos.xaml
''' </summary>
Partial Public Class ucRecibos
	Inherits UserControl
	Implements IApLineas

	Dim bd As calnoriaEntities

	Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
		Get
			Return "Recibos"
		End Get
	End Property

	Private WithEvents ApLineas As ApLineas

	''' <summary>
	''' Defecto opens the invoice of the clicked row. Otherwise only the link columns
	''' below open one.
	''' </summary>
	Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
		If Defecto = True Then
			Dim idFactura As Integer = Celda.RowData.Row.idFactura
			' Uses the invoice id of the clicked row. Nuevo passes Nothing in this same argument
			' position.
			Comun.AbrirUcCL(New ucFactura, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idFactura, True)

		Else ' Desde los enlaces
			' The field name is lower-cased, so the match ignores case. The three names share the
			' empty first branch and go on to open the invoice; any other column returns.
			Select Case Celda.Column.FieldName.ToLower
				Case "facturas.numerofactura", "idrecibo", "facturas.idfactura"
				Case Else
					Return
			End Select
			Dim rec As recibos = Celda.RowData.Row
			Comun.AbrirUcCL(New ucFactura, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, rec.idFactura, True)
		End If


	End Sub

	Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
		Try
			' Only boxes with no FechaBaja, ordered by description. The list below keeps only
			' those whose permission grants Otros to the current user.
			Dim Listado = (From c In bd.cajas Where c.FechaBaja Is Nothing Order By c.Descripcion).ToList
			Dim Permisos As Permisos
			' Walks backwards so that removing an item never shifts the ones still to be checked.
			For i As Integer = Listado.Count - 1 To 0 Step -1
				Permisos = Comun.ObtienePermisos(bd, Listado(i).idPermiso, ApLineas.dsc.idUsuario)
				If Not Permisos.Otros Then
					Listado.Remove(Listado(i))
				End If
			Next
			If Listado.Count > 0 Then
				' With no stored default, one is chosen only when exactly one box is allowed. If a
				' stored default is no longer in the allowed list, it falls back to the first box
				' by description.
				If Comun.idCajaPredeterminada Is Nothing Then
					If Listado.Count = 1 Then
						Comun.idCajaPredeterminada = Listado.First.idCaja
					End If
				Else
					If Listado.Where(Function(c) c.idCaja = Comun.idCajaPredeterminada).Count = 0 Then
						Comun.idCajaPredeterminada = Listado.First.idCaja
					End If
				End If
				Dim co As cajas = (From c In bd.cajas Select c Where c.idCaja = Comun.idCajaPredeterminada).FirstOrDefault
			End If
			' The all-boxes entry uses id 0, which ObtieneRecibos reads as "no box filter". It is
			' added after the default is chosen, so the fallback above never picks it.
			If Comun.ObtienePermisos(bd, "AP.RECIBOS", Me.ApLineas.dsc.idUsuario).Otros Then
				Listado.Add(New cajas With {.Descripcion = "* TODAS *", .idCaja = 0})
			End If
			Me.cbCaja.ItemsSource = Listado
			ListadoCajas = Listado.Select(Function(c) c.idCaja).ToList

			If Not Comun.idCajaPredeterminada Is Nothing Then
				Me.cbCaja.EditValue = Comun.idCajaPredeterminada
			Else
				' Reached only with no default. If no box survived and the all-boxes entry was not
				' added, First throws and the outer Catch shows the message.
				Me.cbCaja.EditValue = Listado.First.idCaja
			End If

			' Both editors start at the current time from Comun.AhoraMysql, so the first range is
			' that single day. Each assignment raises its change handler.
			Dim FechaActualMysql As DateTime = Comun.AhoraMysql(bd)
			Me.teFechaFinal.EditValue = FechaActualMysql
			Me.teFechaInicial.EditValue = FechaActualMysql

			Try
				' Cargamos el listado de Plantillas de la combinación de correspondencia del recibo
				Dim Plantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.RECIBOS", "GRUPLA.AV-RECIBOS"}, True)
				Me.ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = Plantillas
				' If there are no templates, First throws. The empty Catch keeps that from
				' stopping the rest of the load.
				Me.ApLineas.ContenedorL.bePlantilla.EditValue = Plantillas.First.idPlantilla
			Catch ex As Exception

			End Try

			'Cargando datos

			DatosCargados = True
			' Set only after the editors and combo were filled, so the change handlers they raised
			' returned Nothing instead of querying a half-set filter.
			Me.gc.ItemsSource = ObtieneRecibos()
			' Here DataContext is the ByRef parameter, so the caller gets the same list. In the
			' change handlers the name refers to the control's own property.
			DataContext = Me.gc.ItemsSource

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub


	Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
		Get
			Return "recibos"
		End Get
	End Property

	Public Sub Nuevo() Implements IApLineas.Nuevo
		Comun.AbrirUcCL(New ucFactura, DirectCast(Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
	End Sub

	Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
		Return Me.gc
	End Function

	Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
		ApLineas = ApLin
	End Sub

	Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
		' Opens a new context on the first database of the connection data and keeps it in bd for
		' every query in this control.
		bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
		Return bd
	End Function

	Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
		Return Comun.ObtienePermisos(bd, "AP.RECIBOS", ApLineas.dsc.idUsuario)
	End Function


	Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
		' Matches the receipt key used with ElementosSeleccionados.GetIsSelected.
		Return "idrecibo"
	End Function

	Private Function ObtieneDataSource() As Object
		' Returns marked invoices when the select toggle is on, otherwise the visible data rows.
		' It throws with a user message when the result is empty.
		If ApLineas.ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault Then
			' Devolver las facturas que estén marcadas para imprimir
			Dim df = DirectCast(gc.DataContext, IQueryable(Of facturas))
			Dim Elementos = From f In df.ToList Where Me.ApLineas.ElementosSeleccionados.GetIsSelected(f.idFactura)
			If Elementos.Count = 0 Then
				Throw New Exception("Marque primero las Facturas que quiere imprimir (Columna Seleccionar)")
			Else
				Return Elementos
			End If
		Else
			' Devolver las facturas visibles
			Dim ElementosAImprimir As New List(Of facturas)
			For i As Integer = 0 To gc.VisibleRowCount - 1
				Dim handle As Integer = gc.GetRowHandleByVisibleIndex(i)
				If Not gc.IsGroupRowHandle(handle) Then
					Dim row As facturas = gc.GetRow(handle)
					ElementosAImprimir.Add(row)
				End If
			Next
			If ElementosAImprimir.Count = 0 Then
				Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
			Else
				Return ElementosAImprimir
			End If
		End If

	End Function

	Private Function ObtieneRecibos() As Object
		Try
			If DatosCargados Then
				' Both bounds are cut to midnight with .Date.
				Dim Fi = DirectCast(Me.teFechaInicial.EditValue, Date).Date
				Dim Ff = DirectCast(Me.teFechaFinal.EditValue, Date).Date
				If DirectCast(Me.cbCaja.EditValue, Integer) = 0 Then
					' A receipt matches if it was paid or returned within the range. For example,
					' with the range set to days 5 to 7, a receipt paid on day 2 and returned on
					' day 6 is included.
					Return bd.recibos.Where(Function(r) (r.FechaPago >= Fi And r.FechaPago <= Ff) Or (r.FechaDevolucion >= Fi And r.FechaDevolucion <= Ff)).ToList
				Else
					Return bd.recibos.Where(Function(r) r.idCaja = DirectCast(Me.cbCaja.EditValue, Integer) And ((r.FechaPago >= Fi And r.FechaPago <= Ff) Or (r.FechaDevolucion >= Fi And r.FechaDevolucion <= Ff))).ToList
				End If
			Else
				Return Nothing
			End If
		Catch ex As Exception
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' False until EstableceDataContext has set every filter; while false, ObtieneRecibos returns
	''' Nothing.
	''' </summary>
	Private DatosCargados As Boolean

	''' <summary>
	''' Ids of the cbCaja entries, including 0 when the all-boxes entry was added.
	''' </summary>
	Private ListadoCajas As List(Of Integer)

	Private TotalPagado As Double
	Private TotalDevuelto As Double
	Private TotalPagadoAgrupado As Double
	Private TotalDevueltoAgrupado As Double

	Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
		Me.gc.ItemsSource = ObtieneRecibos()
		DataContext = Me.gc.ItemsSource
	End Sub

	Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
		Me.gc.ItemsSource = ObtieneRecibos()
		DataContext = Me.gc.ItemsSource
	End Sub

	Private Sub cbCaja_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbCaja.EditValueChanged
		Me.gc.ItemsSource = ObtieneRecibos()
		DataContext = Me.gc.ItemsSource
	End Sub

	Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
		Try
			' Passing True means that, without marks, every visible receipt is printed rather than
			' just the current one.
			Dim rec = ObtieneRecibosSeleccionados(True)

			Dim quer As ObjectQuery(Of plantillas) = bd.plantillas
			' OverwriteChanges re-reads the template row from the database instead of reusing
			' values already cached in bd.
			quer.MergeOption = MergeOption.OverwriteChanges
			Dim p As plantillas = (From x In quer Where x.idPlantilla = idPlantilla).First
			' Any group code other than these two prints nothing. An unknown idPlantilla makes
			' First throw, and the Catch shows the error.
			Select Case p.enumeraciones.Codigo
				Case "GRUPLA.RECIBOS"
					CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(p, CombinacionCorrespondencia.Utilidades.ObtieneCCRecibos(rec), False)
				Case "GRUPLA.AV-RECIBOS"
					Informes.ImprimeInforme(p, rec)
			End Select

		Catch ex As Exception
			DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
		End Try

	End Sub

	Private Function ObtieneRecibosSeleccionados(Optional ByVal UsarAgrupamiento As Boolean = False) As List(Of recibos)
		If ApLineas.ContenedorL.btSeleccionar.IsChecked.GetValueOrDefault Then
			' Devolver los recibos que estén marcados
			Dim Listado As List(Of recibos) = gc.DataContext
			Dim Elementos = (From r In Listado.ToList Where Me.ApLineas.ElementosSeleccionados.GetIsSelected(r.idrecibo)).ToList
			If Elementos.Count = 0 Then
				Throw New Exception("Marque primero los recibos (Columna Seleccionar)")
			Else
				Return Elementos
			End If
		Else
			Dim rows As New List(Of recibos)
			If UsarAgrupamiento Then
				' Devolver los recibos visibles
				For i As Integer = 0 To gc.VisibleRowCount - 1
					Dim handle As Integer = gc.GetRowHandleByVisibleIndex(i)
					' Group rows are skipped, and rows inside collapsed groups are not visible, so
					' only expanded data rows are collected.
					If Not gc.IsGroupRowHandle(handle) Then
						Dim row As recibos = gc.GetRow(handle)
						rows.Add(row)
					End If
				Next
				If rows.Count = 0 Then
					Throw New Exception("No hay ningún recibo seleccionado. Si el listado está agrupado, debe expandir los grupos.")
				End If
			Else
				' Devolver el recibo seleccionado
				Dim row As recibos = gc.CurrentItem
				rows.Add(row)
			End If
			Return rows
		End If
	End Function


End Class
