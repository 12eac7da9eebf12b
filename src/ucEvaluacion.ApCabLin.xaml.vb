' Supplies the evaluation screen's title, key field, base table, data context, permissions and tab
' title to the ApCabLin header/lines framework, and reacts to its events. EstableceApCabLin stores
' the framework object, which turns on the Handles clauses below. ObtieneContexto opens the data
' context into a field that the permission checks and every handler query, so it must run before
' them. Choosing a class rebuilds the grade rows and grid headers. Entering edit mode sets which
' subject columns show and fills in missing grade dates.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraScheduler.Native
Imports System.Data.Objects
Imports bdGarlaVan
Imports tsWPF
Imports tsl5.Datos
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Windows.Markup
Imports tsl5

Partial Public Class ucEvaluacion
	Inherits System.Windows.Controls.UserControl
	Implements IApCabLin

	''' <summary>
	''' Declared WithEvents so the Handles clauses bind; no handler runs until EstableceApCabLin
	''' assigns it.
	''' </summary>
	Private WithEvents apCL As ApCabLin

	''' <example>
	''' Título
	''' </example>
	Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
		Get
			Return "Evaluación"
		End Get
	End Property

	''' <example>
	''' Código
	''' </example>
	Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
		Get
			Return "idEvaluacion"
		End Get
	End Property

	''' <example>
	''' evaluaciones
	''' </example>
	Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
		Get
			Return "evaluaciones"
		End Get
	End Property

	Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
		apCL = ApCabLin
	End Sub

	Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
		' Only the first database in dcn.BasesDatos is opened, and the context is kept in the
		' field as well as returned because the handlers query it.
		bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)

		Return bd
	End Function

	Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
		Return Comun.ObtienePermisos(bd, "AP.EVALUACIONES", apCL.dsc.idUsuario)
	End Function

	Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
		Dim ap = DirectCast(apCL.DataContext, evaluaciones)

		' Needs the current evaluation to have a class and a Fecha value, since Fecha.Value fails
		' on Nothing; the date uses the culture's short format.
		Return ap.clases.Descripcion & " " & ap.Fecha.Value.ToShortDateString
	End Function

	Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
		' Si el tipo es EVALUACIONES.EX,
		' No tiene cogido ya ese mes cargado.
		Dim evaluacion = DirectCast(apCL.DataContext, evaluaciones)

		' First throws if no enumeration row matches idTipo, so the type must be set before
		' saving.
		Dim ec = (From en In bd.enumeraciones Where en.idEnumeracion = evaluacion.idTipo Select en).First.ValorAlfabetico1

		' When ValorAlfabetico1 is "EVALUACIONES.EX" the duplicate check is skipped, so a class
		' may hold any number of these.
		If ec = "EVALUACIONES.EX" Then Exit Sub

		' Leaving out the record's own id keeps an existing evaluation from counting as its own
		' duplicate.
		Dim ev = From evs As evaluaciones In bd.evaluaciones Where
				 evs.idClase = evaluacion.idClase And
				 evs.idTipo = evaluacion.idTipo And
					 (evs.idEvaluacion <> evaluacion.idEvaluacion)

		' New records are compared against every evaluation with the same class and type.
		If apCL.Estado = EstadosCablin.Nuevo Then ev = From evs As evaluaciones In bd.evaluaciones Where
						 evs.idClase = evaluacion.idClase And
						 evs.idTipo = evaluacion.idTipo

		' For example, if class 7 already has one other evaluation of type 3, Count is 1, so the
		' save is cancelled and the error is tied to "almacenar-idtipo".
		If ev.Count > 0 Then
			Dim ve As New ErrorValidacion("almacenar-idtipo", sender, "Ya existe esa evaluación para esta clase.")
			Cancelar = True

			apCL.ErroresValidacion.AgregaError(ve)
		End If
	End Sub

	''' <summary>
	''' Actualización del control de clases
	''' </summary>
	Private Sub apCL_CampoActualizado(sender As Object, e As DataTransferEventArgs) Handles apCL.CampoActualizado
		Try
			' Resolved late-bound from the sender's parent; without these properties nothing
			' happens, and any exception in this block is shown in a message box.
			Dim ps As PropiedadesTS = sender.parent.propiedadests

			If ps Is Nothing Then Exit Try

			With DirectCast(apCL.DataContext, evaluaciones)
				Select Case ps.NombreCampo.ToLower
					Case "idclase"
						' Primero borramos todas las calificaciones
						If .calificaciones.Count > 0 Then
							' Going from the last index keeps the indexes valid while each deleted
							' grade drops out of the collection.
							For n As Integer = .calificaciones.Count - 1 To 0 Step -1
								bd.calificaciones.DeleteObject(.calificaciones(n))
							Next
						End If

						' Only students with no FechaBaja, meaning still enrolled, get a new grade
						' row.
						Dim ac = (From alucla In bd.alumnosclases Where
									  alucla.idClase = .idClase AndAlso
									  alucla.FechaBaja Is Nothing Select alucla).ToList
						Dim cl = (From clas In bd.clases Where clas.idClase = .idClase Select clas).First

						Me.teCentroAcademico.EditValue = cl.centrosacademicos.Descripcion
						Me.teCurso.EditValue = cl.cursos.Descripcion
						' The evaluation's teacher is copied from the chosen class.
						.idProfesor = cl.idProfesor
						Me.teProfesor.EditValue = cl.profesores.Nombre & " " & cl.profesores.Apellidos
						' With no textbook on the class, the box keeps whatever it showed before.
						If cl.idLibroTexto.HasValue Then Me.teLibroTexto.EditValue = cl.LibroTextoAño

						For Each ala As alumnosclases In ac
							Dim nac As New calificaciones With {.alumnosclases = ala, .Fecha = Comun.AhoraMysql(bd), .FechaEvaluacionAsistente = Comun.AhoraMysql(bd)}

							.calificaciones.Add(nac)
						Next

						Me.gcCalificaciones.RefreshData()

						' This mapping is repeated in apCL_EstadoCambiado and the two must change
						' together; any other TipoNota leaves the headers unchanged.
						Select Case CType(cl.TipoNota, Utilidades.TipoCalificacion)
							Case Utilidades.TipoCalificacion.InglesFrances
								Me.gcReading.Header = "Reading"
								Me.gcWriting.Header = "Writing"
								Me.gcGrammar.Visible = True
							Case Utilidades.TipoCalificacion.Oral
								Me.gcReading.Header = "Pronunciation"
								Me.gcWriting.Header = "Vocabulary"
								Me.gcGrammar.Visible = True
							Case Utilidades.TipoCalificacion.Vocabulary
								Me.gcReading.Header = "Pronunciation"
								Me.gcWriting.Header = "Vocabulary"
								Me.gcGrammar.Visible = False
						End Select
				End Select
			End With
		Catch ex As Exception
			DXMessageBox.Show(ex.Message, "Error")
		End Try
	End Sub

	Private Sub apCL_Cargado() Handles apCL.Cargado
		' The message and email tabs are hidden unless the user's Otros permission for them is
		' true.
		If Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros = False Then Me.tcPestañas.HideTabItem(Me.tiEnviosMensaje, True)
		If Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros = False Then Me.tcPestañas.HideTabItem(Me.tiEnviosCorreos, True)
	End Sub

	Private Sub apCL_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
		Select Case Celda.Column.FieldName.ToLower
			Case "alumnosclases.alumnos.nombrecompletomayusculas"
				' Opens the student record of the clicked grade row (either grid).
				Dim ida = DirectCast(Celda.RowData.Row, calificaciones).alumnosclases.idAlumno

				Dim ucA As New ucAlumno

				' The cast requires the control to sit in a dxwInicio window, whose grupodoc
				' receives the student control.
				Dim w = DirectCast(Window.GetWindow(Me), dxwInicio)

				Comun.AbrirUcCL(ucA, w.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, ida, True)
		End Select
	End Sub

	Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
		Select Case EstadoNuevo
			Case EstadosCablin.Nuevo
				Dim ev = DirectCast(apCL.DataContext, evaluaciones)

				' A new evaluation gets the current date from Comun.AhoraMysql as its default.
				ev.Fecha = Comun.AhoraMysql(bd)
			Case EstadosCablin.Modificado
				Dim ev = DirectCast(apCL.DataContext, evaluaciones)

				' Only the codes for TNO and EX differ; any other type shows the trimestral
				' subjects.
				Select Case ev.enumeraciones.Codigo
					Case "EVALUACIONES.TNO"
						OcultaMuestraMaterias(TipoEvaluacion.TRINITY_NO_OFICIAL)
					Case "EVALUACIONES.EX"
						OcultaMuestraMaterias(TipoEvaluacion.EXTRAORDINARIA)
					Case Else
						OcultaMuestraMaterias(TipoEvaluacion.TRIMESTRAL)
				End Select

				' ToList takes a snapshot before the grades are edited, and each missing date is
				' filled with the current time.
				For Each ca In ev.calificaciones.Where(Function(x) (x.FechaEvaluacionAsistente Is Nothing) Or (x.Fecha Is Nothing)).ToList
					With ca
						If .Fecha Is Nothing Then .Fecha = Comun.AhoraMysql(bd)
						If .FechaEvaluacionAsistente Is Nothing Then .FechaEvaluacionAsistente = Comun.AhoraMysql(bd)
					End With
				Next

				Select Case CType(ev.clases.TipoNota, Utilidades.TipoCalificacion)
					Case Utilidades.TipoCalificacion.InglesFrances
						Me.gcReading.Header = "Reading"
						Me.gcWriting.Header = "Writing"
						Me.gcGrammar.Visible = True
					Case Utilidades.TipoCalificacion.Oral
						Me.gcReading.Header = "Pronunciation"
						Me.gcWriting.Header = "Vocabulary"
						Me.gcGrammar.Visible = True
					Case Utilidades.TipoCalificacion.Vocabulary
						Me.gcReading.Header = "Pronunciation"
						Me.gcWriting.Header = "Vocabulary"
						Me.gcGrammar.Visible = False
				End Select
		End Select
	End Sub
End Class
