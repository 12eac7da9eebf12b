' Lists families from the entity model in a grid and serves as a page for the tsWPF.ApLineas host
' through IApLineas. The host passes itself in through EstableceApLin and must call
' ObtieneContexto before loading, because both the list query and the permission lookup use the
' context it creates. EstableceDataContext fills the grid and runs again whenever a checkbox
' changes. The host's Enlazar event opens the ucFamilia detail form for the selected row, and
' Nuevo opens that form empty.
Imports System.ComponentModel
Imports System.Data.Objects
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports System.Windows

Public Class ucFamilias
  Implements IApLineas
  ''' <summary>
  ''' Entity context created by ObtieneContexto from the first database of the connection data. It
  ''' stays Nothing until that call.
  ''' </summary>
  Dim bd As bdGarlaVan.calnoriaEntities

  Private WithEvents ApLineas As tsWPF.ApLineas

  ReadOnly Property Titulo As String Implements IApLineas.Titulo
    Get
      Return "Familias en el Extranjero"
    End Get
  End Property

  Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles ApLineas.Enlazar

    'Visualiza la ficha individual del registro seleccionado en el grid
    Dim IdDoc As Integer

    ' The current grid row's key is passed so the detail form opens that family. Nuevo passes
    ' Nothing instead.
    IdDoc = CType(gc.CurrentItem, bdGarlaVan.familias).idFamilia
    Dim ucDoc As New ucFamilia()
    Dim v As dxwInicio
    ' The hosting window must be a dxwInicio, because its grupodoc receives the opened form.
    v = System.Windows.Window.GetWindow(Me)

    AbrirUcCL(ucDoc, v.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, IdDoc, True)
  End Sub

  Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
    Try
      Dim l As List(Of bdGarlaVan.familias)
      ' When unchecked, families with a FechaBaja value are left out. Either way, rows are sorted
      ' by NombreFamilia.
      If cbIncluirTodos.IsChecked Then
        l = (From a In bd.familias Order By a.NombreFamilia).ToList
      Else
        l = (From a In bd.familias Where Not a.FechaBaja.HasValue Order By a.NombreFamilia).ToList
      End If

      ' The parameter is ByRef, so the checkbox handlers, which pass the control's own
      ' DataContext, get it replaced by the new list. On any error only a message is shown and the
      ' previous data stays.
      DataContext = l
      gc.DataContext = l
      gc.ItemsSource = l

    Catch ex As Exception
      DXMessageBox.Show(ex.Message, "Error")
    End Try
  End Sub

  Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
    Get
      Return "familias"
    End Get
  End Property

  Sub Nuevo() Implements IApLineas.Nuevo
    Dim ucDoc As New ucFamilia()
    Dim v As dxwInicio
    v = System.Windows.Window.GetWindow(Me)

    AbrirUcCL(ucDoc, v.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
  End Sub

  Function ObtieneRejilla() As tsWPF.tsGridControl Implements IApLineas.ObtieneRejilla
    Return gc
  End Function

  Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
    ApLineas = ApLin
  End Sub

  Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
    bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
    Return bd
  End Function

  Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
    Dim p = Comun.ObtienePermisos(bd, "AP.FAMILIAS", ApLineas.dsc.idUsuario)
    ' Deletion is always disabled here, whatever the stored permissions grant.
    p.Eliminar = False
    Return p
  End Function

  Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
    ' Key field name, matching the idFamilia read in the Enlazar handler.
    Return "idFamilia"
  End Function
End Class
