' Blocks deletion of a class through apCL's pre-delete event when that class already has students
' assigned, and tells the user to set a leaving date instead.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Windows.Documents
Imports DevExpress.Utils
Imports bd = bdGarlaVan
Imports tsU = tsWPF.Utils
Imports DevExpress.Xpf.Grid

Partial Public Class ucClase
	Inherits System.Windows.Controls.UserControl
	Implements tsWPF.IApCabLin

	Private CursoAcademicoAnt As String

	Private bd As bdGarlaVan.m3academiaEntities

	Private WithEvents apCL As tsWPF.ApCabLin


	Private AgregarNuevoProfesorClase As Boolean
	Private exp As bdGarlaVan.expedientesclases
	Private ListAlumnos As List(Of bdGarlaVan.alumnosclases)
	Private WithEvents blexp As BindingList(Of bdGarlaVan.expedientesclases)

	''' <summary>
	''' The ByRef Cancelar flag carries the decision back to apCL.
	''' </summary>
	Private Sub apCL_AntesEliminar(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesEliminar

		' The class being deleted is taken from apCL's DataContext.
		Dim claseActual As bdGarlaVan.clases = apCL.DataContext

		' Even one assigned student is enough to cancel the deletion.
		If (claseActual.alumnosclases.Count > 0) Then
			Cancelar = True
			DevExpress.Xpf.Core.DXMessageBox.Show("No se pueden eliminar una clase que ya tiene alumnos asignados. Póngale fecha de baja.")
		End If

	End Sub

End Class
