' Lists reinforcement groups in a grid and connects them to the tsWPF line-list framework through
' IApLineas. EstableceApLin stores the ApLineas instance and ObtieneContexto creates the bd
' context, so both must run before any member that reads them. Editing a row and adding a group
' both open a ucGrupoRefuerzo through Comun.AbrirUcCL; the only difference is whether a group id
' is passed. The checkbox handlers reload the list by calling EstableceDataContext again.
Imports System.Data.Entity
Imports bdGarlaVan
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports DevExpress.Mvvm
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Native
Imports tsWPF

''' <summary>
''' Lógica de interacción para ucGruposRefuerzo
''' </summary>
Partial Public Class ucGruposRefuerzo : Inherits System.Windows.Controls.UserControl : Implements IApLineas

  ''' <summary>
  ''' Stays Nothing until ObtieneContexto runs, so EstableceDataContext and ObtienePermisos depend
  ''' on that call having happened first.
  ''' </summary>
  Dim bd As m3academiaEntities

  Private WithEvents ApLineas As tsWPF.ApLineas

  ReadOnly Property Titulo As String Implements IApLineas.Titulo
    Get
      Return "Grupos de Refuerzo"
    End Get
  End Property

  ''' <summary>
  ''' Needs a current row, because with none the cast yields Nothing and reading idGrupo fails; the
  ''' host window must also be a dxwInicio.
  ''' </summary>
  Private Sub ApLineas_Enlazar(ByVal Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As System.Boolean) Handles ApLineas.Enlazar
    Dim Id As Integer = DirectCast(gc.CurrentItem, gruporefuerzo).idGrupo
    Dim uc As New ucGrupoRefuerzo
    Comun.AbrirUcCL(uc, DirectCast(System.Windows.Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Id, True)
  End Sub

  Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
    Try

      ' rellena la lista de grupos de refuerzo
      Dim lgr As List(Of gruporefuerzo)
      ' When ticked, groups with a FechaBaja are loaded too, together with their students;
      ' otherwise only active groups are loaded, with their reinforcement classes.
      If cbIncluirTodos.IsChecked.GetValueOrDefault Then
        lgr = bd.gruporefuerzo.Include("alumnosgruporefuerzo.alumnos").ToList
      Else
        lgr = bd.gruporefuerzo.Where(Function(x) x.FechaBaja.HasValue = False).Include(Function(x) x.clasesrefuerzo).ToList
      End If
      ' DataContext is ByRef, so a handler that passes the control's own DataContext property gets
      ' it replaced by this list when the call returns.
      DataContext = lgr
      gc.DataContext = lgr
      gc.ItemsSource = lgr

    Catch ex As Exception
      ' The error is shown and swallowed, so the grid keeps whatever it showed before.
      DXMessageBox.Show(ex.Message, "Error")
    End Try
  End Sub

  Private Sub cbIncluirTodos_Cambiado(sender As Object, e As Windows.RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
    Get
      Return "gruporefuerzo"
    End Get
  End Property

  Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
    Dim uc As New ucGrupoRefuerzo
    ' Same call as the edit path, but with Nothing as the id, so the editor opens without an
    ' existing group.
    Comun.AbrirUcCL(uc, DirectCast(System.Windows.Window.GetWindow(Me), dxwInicio).grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
  End Sub

  Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
    Return gc
  End Function

  Public Sub EstableceApLin(ByVal ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
    ApLineas = ApLin
  End Sub

  Function ObtieneContexto(ByVal dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
    bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
    Return bd
  End Function

  Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
    ' Rights come from the AP.ALUMNOS key for the current user, and deletion is then switched off
    ' regardless of those rights.
    Dim p As tsWPF.Permisos = Comun.ObtienePermisos(bd, "AP.ALUMNOS", ApLineas.dsc.idUsuario)
    p.Eliminar = False
    Return p
  End Function

  Private Sub cbIncluirBajas_Checked(sender As Object, e As Windows.RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  Private Sub cbIncluirBajas_Unchecked(sender As Object, e As Windows.RoutedEventArgs)
    EstableceDataContext(DataContext)
  End Sub

  Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
    Return "idGrupo"
  End Function

  Private Sub ApLineas_Cargado() Handles ApLineas.Cargado

    ' actualizar etiquetas de los Grupos de Refuerzo
    gruporefuerzo.RellenaDiasRefuerzo()
    For Each col As DevExpress.Xpf.Grid.GridColumn In gc.Columns.Where(Function(x) x.FieldName.StartsWith("ClaseRefuerzoDia")).ToList

      ' obtenemos el día del nombre
      Dim di As Integer = CInt(col.FieldName.Substring(16))
      ' The prefix ClaseRefuerzoDia is 16 characters long, so a column named ClaseRefuerzoDia3
      ' gives di = 3 and takes its header from DiasRefuerzo(3); a non-numeric suffix makes CInt
      ' throw.
      col.Header = gruporefuerzo.DiasRefuerzo(di).ToString("D")

    Next

  End Sub


End Class
