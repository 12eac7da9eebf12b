Imports System.Data.Objects.DataClasses
Imports bdGarlaVan
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports tsWPF
Imports tsl5

''' <summary>
''' Customer form hosted by ApCabLin through IApCabLin. It loads the record, its delivery notes and
''' its invoices, and opens related forms from there.
''' </summary>
Public Class ucCliente
	Inherits System.Windows.Controls.UserControl

	Implements IApCabLin


	''' <summary>
	''' Contexto a nivel de UserControl para poder utilizar cuando haga falta a la hora de enlazar controles (es donde tiene que enlazar)
	''' </summary>
	Dim bd As calnoriaEntities

	''' <summary>
	''' Declared WithEvents, so the Handles apCL.* handlers attach only when EstableceApCabLin
	''' assigns the instance.
	''' </summary>
	WithEvents apCL As ApCabLin

	' ===========================================================================================
	'  
	'  Este evento ocurre antes de eliminar el registro de la clase y permite la posibilidad de que el UC pueda cancelar la operación
	'   
	' ===========================================================================================
	Private Sub apCL_AntesEliminar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesEliminar
		Dim by As clientes = Me.apCL.DataContext 'El referenciado (registro a eliminar)
		' Setting Cancelar stops the deletion of any customer that has at least one invoice.
		If by.facturas.Any Then
			DXMessageBox.Show("No se puede eliminar un cliente que ya tiene facturas. Ponga en su lugar una fecha de baja.", "Atención")
			Cancelar = True
		End If
	End Sub

	' ===========================================================================================
	'  
	'  Este evento ocurre antes de guardar cualquier registro
	'   
	' Se utiliza para poder poner alguna validación antes de guardar así como modificar algún valor introducido por el 
	' usuario que no deba ser obligatoriamente igual al del grid
	' ===========================================================================================
	Private Sub apCL_AntesGuardar(ByVal sender As Object, ByVal e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As System.Collections.Hashtable) Handles apCL.AntesGuardar
		Dim by As clientes = Me.apCL.DataContext 'El referenciado (registro a guardar)
		' The creator is set only on insert. Every later save records the modifier instead.
		If Me.apCL.Estado = EstadosCablin.Insertar Then
			by.idUsuarioCreador = Me.apCL.dsc.idUsuario
		Else
			by.idUsuarioModificador = Me.apCL.dsc.idUsuario
		End If

	End Sub

	Private Sub apCL_Cargado() Handles apCL.Cargado
		'  Los correos electrónicos se dejan tal como se escriben
		teEmail1.CharacterCasing = Windows.Controls.CharacterCasing.Normal
		teEmail2.CharacterCasing = Windows.Controls.CharacterCasing.Normal
	End Sub

	Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
		Dim by As clientes = Me.apCL.DataContext

		Select Case EstadoNuevo
			Case EstadosCablin.Insertar
			Case EstadosCablin.Modificar
		End Select
	End Sub

	' ===========================================================================================
	'  
	'  Esta función retorna el título de la clase, que será el que saldrá en el título de la ventana
	'   
	' ===========================================================================================
	Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
		Get
			Return "Cliente"
		End Get
	End Property

	' ===========================================================================================
	'  
	'  Esta función retorna el nombre del campo llave (Primary key) de la tabla en la que se basa el ApCabLin
	'   
	' ===========================================================================================
	Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
		Get
			' This must match the key that ObtieneDataContext filters on.
			Return "idCliente"
		End Get
	End Property

	' ===========================================================================================
	'  
	'  Esta función retorna el nombre de la tabla de base de datos de donde se obtiene el campo índice ( y el datacontext )
	'   
	' ===========================================================================================
	Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
		Get
			Return "clientes"
		End Get
	End Property

	' ===========================================================================================
	'  
	'  Esta función es llamada desde el contenedor para establecer la instancia del objeto ApCabLin en el UC
	'   
	' ===========================================================================================
	Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
		Me.apCL = ApCabLin
	End Sub

	' ===========================================================================================
	'  
	'  Esta función retorna el objeto de contexto del Entity
	'   
	'  Se crea a partir de la primera base de datos de la conexión:
	'  
	'		bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
	'   
	'		Return bd
	' 
	' ===========================================================================================
	Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
		' Every lookup and ObtienePermisos use bd, so the container must call this before any of
		' them.
		bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)

		Return bd
	End Function

	' ===========================================================================================
	'  
	'  Esta función retorna el objeto de Permisos para tratar los permisos de esta clase
	'   
	' ===========================================================================================
	Public Function ObtienePermisos() As tsWPF.Permisos Implements IApCabLin.ObtienePermisos
		' The permission key "AP.CLIENTES" is read through bd for the current user.
		Return Comun.ObtienePermisos(bd, "AP.CLIENTES", Me.apCL.dsc.idUsuario)
	End Function

	' ===========================================================================================
	'  
	'  Esta función recibe todos los controles que tiene informados la propiedad tag con un PropiedadesTs y el evento ValidarCambio es disparado
	'   
	' Se utiliza para poder poner alguna validación es el cambio del valor editado por parte del usuario
	' puede ocurrir por ejemplo con un campo clave de una ficha, un DNI con formato específico y poder comprobar que es correcto o no
	' ===========================================================================================
	Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
		Dim ctl As Object = sender
		' The editor's parent must expose propiedadests. When it is Nothing, no field rule runs.
		Dim p As PropiedadesTS = ctl.parent.propiedadests

		If p IsNot Nothing Then
			Dim by As clientes = Me.apCL.DataContext 'El referenciado

			' Field names are compared in lower case, so the Case labels must stay lower case.
			Select Case p.NombreCampo.ToLower
				Case "codigopostal"
					' ========================================================================================================================
					'  Cuando se cambia el Código postal, se busca el primer municipio que el inicia  y se establece como tal
					' ========================================================================================================================
					If e.Value IsNot Nothing Then
						Dim cpBuscado = e.Value.ToString

						Dim consulta = From m In bd.codigospostales Where m.CodigoPostal = cpBuscado
						Dim consulta1 As IQueryable(Of municipios) = From c In consulta Select c.municipios
						' If no postal code matches exactly, the code falls back to the province's
						' general code: the first two digits plus "000", so "28080" is retried as
						' "28000". Codes of two characters or fewer get no retry. If neither
						' lookup finds anything, CodigoMunicipio keeps its previous value.
						If consulta1.Count = 0 Then
							'  No hay un municipio que coincida al 100%, porque no existe el codigo postal o porque es un general
							If cpBuscado.Length > 2 Then
								'  No hay exacto, pero hay que buscar uno "general"
								cpBuscado = cpBuscado.Substring(0, 2) & "000" 'nos quedamos con los 2 primeros dígitos
								consulta = From m In bd.codigospostales Where m.CodigoPostal = cpBuscado
								consulta1 = From c In consulta Select c.municipios
							End If
						End If
						If consulta1.Count > 0 Then
							by.CodigoMunicipio = consulta1.First.CodigoMunicipio
						End If

					End If

				Case "codigomunicipio"
					' ========================================================================================================================
					'  Cuando se cambia de población, es necesario cambiar también la provincia donde pertenece esa población
					' ========================================================================================================================
					Dim codMunId As String = TryCast(e.Value, String)
					' TryCast gives Nothing for a value that is not a String, and Nothing equals
					' "" in Visual Basic. So a cleared or non-text value leaves the province
					' unchanged.
					If codMunId = "" Then Exit Sub

					' The municipality code must exist in municipios, because First throws when
					' nothing matches.
					Dim prov As String = (From m In bd.municipios Where m.CodigoMunicipio = codMunId).First.provincias.Nombre
					Me.ProvinciaPersona.EditValue = prov
			End Select
		End If
	End Sub

	' ===========================================================================================
	'  
	'  Esta función obtiene una cadena (única) que será la que se ponga en la tab donde está el UC
	'   
	' ===========================================================================================
	Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
		Dim by As clientes = Me.apCL.DataContext
		Return by.RazonSocial
	End Function

	' ===========================================================================================
	'  
	'  Esta función rellena los origenes de datos auxiliares en el UC
	'   
	' ===========================================================================================
	Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
		Me.cbPoblacion.ItemsSource = poblaciones.ObtieneListaPoblaciones(bd)

		Dim lc = (From e In bd.centrosacademicos Select e).ToList
		Me.cbCentroAcademico.ItemsSource = lc

		Dim lsf = bd.seriesfacturas.ToList
		Me.cbSerieFactura.ItemsSource = lsf
	End Sub

	' ===========================================================================================
	'  
	'  Esta función recibe el valor del campo índice y debe devolver la instancia en el contexto del ApcabLin
	'   
	' 
	' ===========================================================================================
	Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
		Try

			Dim by As clientes
			If ValorCampoIndice Is Nothing Then
				' FechaAlta comes from Comun.AhoraMysql(bd), so bd must already exist when a new
				' customer is created.
				by = New clientes With {
					.FechaAlta = Comun.AhoraMysql(bd)
				}
			Else
				' The key must convert to Integer, and a customer with that id must exist.
				' Otherwise CInt or First throws.
				Dim idBy As Integer = CInt(ValorCampoIndice)
				by = (From c In bd.clientes Where c.idCliente = idBy).First

				' The centre check runs only for existing customers and only under these two
				' filter types. Any other filter type loads the customer without checking its
				' centre.
				Select Case Comun.TipoFiltrado
					Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_CENTRO_ACADEMICO, Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
						'  Filtra los registros sólo a centros académicos autorizados
						If Not by.idCentroAcademico.HasValue OrElse Not Comun.idCentros.Contains(by.idCentroAcademico.Value) Then
							Throw New Exception("El cliente no pertenece actualmente a sus centros académicos autorizados. Permiso Denegado")
						End If
				End Select
			End If

			' A note counts as invoiced when it has exactly one invoice detail and as pending when
			' it has none. Invoiced notes are listed newest first and pending notes oldest first.
			Me.gcAlbaranesFacturados.ItemsSource = From d In by.albaranestrabajo Where d.detallesfacturas.Count = 1 Order By d.FechaTrabajo Descending
			Me.gcAlbaranesPendientes.ItemsSource = From d In by.albaranestrabajo Where d.detallesfacturas.Count = 0 Order By d.FechaTrabajo

			Me.gcfacturas.ItemsSource = by.facturas.OrderByDescending(Function(x) x.FechaEmision)

			Return by

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Private Sub apCL_CampoActualizado(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado

	End Sub

	''' <summary>
	''' Agregar factura al cliente
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub btNuevaFactura_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btNuevaFactura.ItemClick
		' When Guardar returns True, nothing else runs. The invoice form therefore opens only for
		' a customer that already has a stored idCliente.
		If apCL.Guardar(Nothing, Nothing, True, True) Then Exit Sub
		Dim cliente As clientes = Me.DataContext

		' No key is passed, so the invoice opens as a new record with only idCliente preset.
		Dim ucf As New ucFactura With
		{
			.idCliente = cliente.idCliente
		}
		Dim dxw As dxwInicio = Window.GetWindow(Me)
		Comun.AbrirUcCL(ucf, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
	End Sub

	Private Sub btFacturarAlbaranes_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btFacturarAlbaranes.ItemClick
		Try

			If apCL.Guardar(Nothing, Nothing, True, False) Then Exit Sub

			' An empty selection is reported through the same message box as any other failure in
			' this handler.
			If Me.gcAlbaranesPendientes.SelectedItems.Count = 0 Then Throw New Exception("No hay ningún albarán seleccionado")

			Dim cliente As clientes = Me.apCL.DataContext
			' The invoice is built and saved in its own context, not in bd. The save must finish
			' before the form opens, because the form is opened by f.idFactura. RefrescaUC then
			' reloads this screen so the invoiced notes leave the pending grid.
			Using bdt = Utilidades.NuevaConexion(Me.apCL.dcn.BasesDatos(0), False, False)

			Dim lab As New List(Of albaranestrabajo)
			' The selected rows are copied into a plain list before they are handed to
			' GenerarFacturaAlbaranes.
			For Each ar As albaranestrabajo In Me.gcAlbaranesPendientes.SelectedItems
				lab.Add(ar)
			Next

			Dim f = Comun.GenerarFacturaAlbaranes(bdt, cliente, lab)
			bdt.AddTofacturas(f)
			bdt.SaveChanges()


			' Unlike a new invoice, this form opens on the invoice just saved.
			Dim ucf As New ucFactura
			Dim dxw As dxwInicio = Window.GetWindow(Me)
			Comun.AbrirUcCL(ucf, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, f.idFactura, True)
			apCL.RefrescaUC(True, False)
			End Using

		Catch ex As Exception
			DXMessageBox.Show(ex.Message, "Atención")
		End Try
	End Sub

	''' <summary>
	''' Cuando se hace clic en la celda de idAlbaran o de IdFacturaen el grid de albaranes, se abre el albaran o la Factura
	''' </summary>
	''' <param name="Celda"></param>
	Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
		Dim columna As String = Celda.Column.FieldName.ToLower

		Select Case columna
			Case "idalbaran"
				Dim by As albaranestrabajo = Celda.RowData.Row
				Dim ua As New ucAlbaranTrabajo
				Dim dxw As dxwInicio = Window.GetWindow(Me)
				Comun.AbrirUcCL(ua, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, by.idAlbaran, True)

			Case "idfactura"
				' The cell can be Nothing when the note has no invoice, and then nothing opens.
				Dim id As Integer? = Celda.Value
				If id.HasValue Then
					Dim f As New ucFactura
					Dim dxw As dxwInicio = Window.GetWindow(Me)
					Comun.AbrirUcCL(f, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, id, True)
				End If
		End Select
	End Sub

	Private Sub gcAlbaranesFacturados_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs) Handles gcAlbaranesFacturados.CustomUnboundColumnData
		If e.IsGetData Then
			Dim nombreCampo As String = e.Column.FieldName.ToLower

			Select Case nombreCampo
				Case "idfactura"
					' This unbound column shows the invoice of the first detail that references
					' the note. It is Nothing when no detail does.
					Dim id As Integer = e.GetListSourceFieldValue("idAlbaran")

					If Me.bd.detallesfacturas.Any(Function(x) x.idAlbaranTrabajo = id) Then
						e.Value = Me.bd.detallesfacturas.First(Function(x) x.idAlbaranTrabajo = id).idFactura
					Else
						e.Value = Nothing
					End If
			End Select
		End If
	End Sub

	''' <summary>
	''' Alta de nuevo albarán desde un cliente
	''' </summary>
	Private Sub btNuevoAlbaran_ItemClick(sender As Object, e As ItemClickEventArgs) Handles btNuevoAlbaran.ItemClick
		'  Antes de añadir un albarán, se debe guardar el registro
		If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub

		Dim cliente As clientes = Me.DataContext

		Dim ucf As New ucAlbaranTrabajo With
		{
			.idCliente = cliente.idCliente
		}
		Dim dxw As dxwInicio = Window.GetWindow(Me)
		Comun.AbrirUcCL(ucf, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)
	End Sub

End Class
