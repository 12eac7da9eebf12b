Imports System.Data.Entity.Core.EntityClient
Imports System.Net.Configuration
Imports AutoUpdaterDotNET
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.XtraReports.UI
Imports tsWPF

Partial Public Class ucMatriculas
    Inherits System.Windows.Controls.UserControl
    Implements tsWPF.IApLineas

    Private sCurso As String
    Private bd As m3academiaEntities

    Public Class CursoAcademico
        Public Property Descripcion As String

    End Class


    Private Sub Guardar_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        ' Pushes the value still open in the grid's active cell editor into the bound row first.
        ' Without this, the last cell the user typed in before pressing Save would be left out of
        ' the save.
        tv.CommitEditing()
        ' Writes every change tracked by this context, not only the focused row, so edits made to
        ' earlier rows are saved together here.
        bd.SaveChanges()
    End Sub


#Region "Controles"


#End Region


    ''' <summary>
    ''' This fires on every change of the selected academic year, so the student list is reloaded
    ''' each time a different year is chosen.
    ''' </summary>
    Private Sub cbCurso_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbCurso.EditValueChanged
        ObtieneAlumnos()
    End Sub


#Region " INTERFAZ IApLineas "

    Private Property ApLineas As tsWPF.ApLineas

#End Region


End Class
