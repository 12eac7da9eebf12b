' Validates and completes fields of the student form, and fills derived values in its grids. Each
' edited field reaches the ValidarControl handler with its field name. Depending on the field, the
' handler reloads the centre combo, enforces the withdrawal-date rules, corrects identity
' documents, derives the municipality from a postal code and the province from a municipality, or
' rejects an IBAN. Separate handlers set the date of a new record row, build the tab title and
' resolve teacher names for the grades grid.
#Region "Imports"

Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports System.Windows.Media.Animation
Imports bdGarlaVan
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraSpreadsheet.Model
Imports tsl5
Imports tsWPF

#End Region

Partial Public Class ucAlumno
	Inherits System.Windows.Controls.UserControl
	Implements IApCabLin

	''' <summary>
	''' Works on the field named in the sender parent's PropiedadesTS. It rejects a value by setting
	''' e.IsValid and ev. It reports a rewritten value back through ValorOriginalCambiado.
	''' </summary>
	Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
		Dim pts As PropiedadesTS = sender.parent.propiedadests
		If pts Is Nothing Then Exit Sub
		Dim acl As alumnos = apCL.DataContext
		Select Case pts.NombreCampo.ToLower
			Case "idcentroacademico"
				Dim cds As List(Of centrosescolares)
				' With no centre selected, the combo lists every school centre; otherwise it lists
				' only those with the chosen id.
				If e.Value Is Nothing Then
					cds = (From c In bd.centrosescolares Select c).ToList
				Else
					Dim idCE As Integer = DirectCast(e.Value, Integer)
					cds = (From c In bd.centrosescolares Where c.idCentroAcademico = idCE).ToList
				End If
				cbCentroEstudios.ItemsSource = cds
			Case "fechabaja"
				' Any earlier fecha-de-baja error is removed first, so a value that now passes
				' does not keep a stale error.
				apCL.ErroresValidacion.EliminaError("fechabaja")
				Dim FB As Date? = acl.FechaBaja
				Dim FBomo As Date? = e.Value
				' A stored withdrawal date cannot change, and a new one must equal today's date
				' from Comun.AhoraMysql. Clearing the date raises no error.
				If FB.HasValue And FBomo.HasValue Then
					If Not FB.Value = FBomo.Value Then
						e.IsValid = False
						ev = New tsWPF.ErrorValidacion("fechabaja", sender, "No se puede modificar la fecha de baja.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
					End If
				ElseIf Not FB.HasValue And FBomo.HasValue Then
					Dim ahora As Date = Comun.AhoraMysql(bd).Date
					If Not ahora = FBomo.Value.Date Then
						e.IsValid = False
						ev = New tsWPF.ErrorValidacion("fechabaja", sender, "Si se pone fecha de baja tiene que ser la del día.", Nothing, DevExpress.XtraEditors.DXErrorProvider.ErrorType.Critical)
					End If
				End If
			Case "documentoidentidad"
				If Not e.Value Is Nothing Then
					Dim dc As String = Utilidades.CalculoLetraCif(e.Value)
					' If CalculoLetraCif's result differs from the upper-cased input, the result
					' replaces the entered value in the record and the editor.
					If dc <> e.Value.ToString.ToUpper Then
						acl.DocumentoIdentidad = dc
						ValorOriginalCambiado = dc
					End If
				End If
			Case "documentoidentidadfacturacion"
				If Not e.Value Is Nothing Then
					Dim dc As String = Utilidades.CalculoLetraCif(e.Value)
					If dc <> e.Value.ToString.ToUpper Then
						acl.DocumentoIdentidadFacturacion = dc
						ValorOriginalCambiado = dc
					End If
				End If
			Case "codigopostal", "codigopostalfacturacion"
				If Not e.Value Is Nothing Then
					Dim cd As String = e.Value.ToString
					Dim Mun = From c In bd.codigospostales Where c.CodigoPostal = cd Select c.municipios
					' If the exact code has no match, the search retries with the province prefix
					' plus "000", e.g. "28999" becomes "28000". Codes of two characters or fewer
					' are queried again unchanged.
					If Mun.Count = 0 Then
						If cd.Length > 2 Then
							cd = cd.Substring(0, 2) & "000"
						End If
						Mun = From c In bd.codigospostales Where c.CodigoPostal = cd Select c.municipios
					End If
					If Mun.Count > 0 Then
						If pts.NombreCampo.ToLower = "codigopostal" Then
							acl.CodigoMunicipio = Mun.First.CodigoMunicipio
						Else
							acl.CodigoMunicipioFacturacion = Mun.First.CodigoMunicipio
						End If
					End If
				End If
			Case "codigomunicipio", "codigomunicipiofacturacion"
				Dim cdf As String = TryCast(e.Value, String)
				' TryCast yields Nothing for non-string values, and Nothing compares equal to "",
				' so those values are skipped. First throws if no municipality has the code.
				If Not cdf = "" Then
					Dim provincia As String = bd.municipios.Where(Function(m) m.CodigoMunicipio = cdf).First.provincias.Nombre
					If pts.NombreCampo.ToLower = "codigomunicipio" Then
						ProvinciaPersona.EditValue = provincia
					Else
						ProvinciaFacturacion.EditValue = provincia
					End If

				End If
			Case "iban"
				apCL.ErroresValidacion.EliminaError("iban")
				' An empty IBAN is allowed; an invalid one aborts validation with an exception.
				If Not e.Value Is Nothing AndAlso Not e.Value.ToString = "" Then
					If Not Bancos.Genericas.IBANCorrecto(e.Value.ToString) Then
						Throw New Exception("IBAN Incorrecto")
					End If
				End If
		End Select
	End Sub

#Region "Expediente"

	Private Sub tvExpediente_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvExpediente.InitNewRow
		' New record rows start dated with the current time from Comun.AhoraMysql.
		gcExpediente.SetCellValue(e.RowHandle, "Fecha", Comun.AhoraMysql(bd))
	End Sub

#End Region

	Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
		Dim al As alumnos = apCL.DataContext
		Return al.Apellidos & " " & al.Nombre
	End Function

	''' <summary>
	''' Fills the unbound teacher columns by loading the row's evaluation, one query per cell. The
	''' assistant's name comes from the profesores1 navigation. Any failure is only written to debug
	''' output, leaving the cell empty.
	''' </summary>
	Private Sub gcCalificaciones_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs) Handles gcCalificaciones.CustomUnboundColumnData
		If e.IsGetData Then
			Try
				Dim MetodoDatos As String = e.Column.FieldName.ToLower
				Select Case MetodoDatos
					Case "profesor"
						Dim idEv As Integer = CInt(e.GetListSourceFieldValue("idEvaluacion"))
						Dim ev As evaluaciones = (From x In bd.evaluaciones Where x.idEvaluacion = idEv).First
						If Not ev.idProfesor Is Nothing Then
							e.Value = ev.profesores.Nombre & " " & ev.profesores.Apellidos
						End If
					Case "profesorasistente"
						Dim idEv As Integer = CInt(e.GetListSourceFieldValue("idEvaluacion"))
						Dim ev As evaluaciones = (From x In bd.evaluaciones Where x.idEvaluacion = idEv).First
						If Not ev.idProfesorAsistente Is Nothing Then
							e.Value = ev.profesores1.Nombre & " " & ev.profesores1.Apellidos
						End If
				End Select
			Catch ex As Exception
				System.Diagnostics.Debug.Write(ex.Message)
			End Try

		End If
	End Sub

End Class
