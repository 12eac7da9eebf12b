' Maintains the cajas table in a WPF grid, plugged into an ApCabLin host through IApCabLin. The
' host hands over its ApCabLin, then calls ObtieneContexto, which creates the entity context kept
' in bd. The permission, lookup and data methods all query bd, so they must run after that call.
' After loading, new grid rows are attached to the context, deletions are refused for cajas with
' recibos, and the list reloads when the checkbox changes.
Imports System
Imports System.Windows
Imports tsWPF
Imports System.ComponentModel
Imports System.Linq
Imports bdGarlaVan
Imports System.Data.Objects
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Mvvm
Imports tsl5.Datos
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.LayoutControl

Partial Public Class ucCajas
  Implements IApCabLin
  ''' <summary>
  ''' Set only by ObtieneContexto and left Nothing until the host calls it.
  ''' </summary>
  Dim bd As calnoriaEntities
  Private WithEvents apCL As ApCabLin
  ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
    Get
      ' Empty index field; ObtieneDataContext ignores the value it receives.
      Return ""
    End Get
  End Property

  Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
    apCL = ApCabLin
  End Sub

  ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
    Get
      Return "cajas"
    End Get
  End Property

  Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
    ' Opens the first database listed in the connection data.
    bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
    Return bd
  End Function

  Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
    ' Needs both bd and apCL, so the host must call EstableceApCabLin and ObtieneContexto first.
    Return Comun.ObtienePermisos(bd, "AP.CAJAS", apCL.dsc.idUsuario)
  End Function

  Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
    Return "Cajas"
  End Function

  ReadOnly Property Titulo As String Implements IApCabLin.Titulo
    Get
      Return "Cajas"
    End Get
  End Property

  Private Sub apCL_Cargado() Handles apCL.Cargado
    apCL.ContenedorCL.btNuevo.IsVisible = False
    apCL.ContenedorCL.siEstado.IsVisible = False
  End Sub

  Private Sub tvCajas_InitNewRow(sender As Object, e As InitNewRowEventArgs)
    ' Adds the grid's fresh row object to the cajas set so the context tracks it as a new caja.
    bd.cajas.AddObject(gc.GetRow(e.RowHandle))

  End Sub

  Private Sub gc_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gc.AntesEliminar
    Dim c = TryCast(gc.CurrentItem, cajas)
    ' A caja with any recibos keeps its row: Cancelar stops the grid deletion.
    If c.recibos.Count > 0 Then
      Cancelar = True
      DXMessageBox.Show("No se pueden eliminar cajas si ya hay recibos cobrados en la misma.", "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
    End If
  End Sub

  Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
    ' Lookups are filtered by enumeration group code, "TIPPER" for permissions and "TIPCAJ" for
    ' types; centres and series are unfiltered.
    cbPermiso.ItemsSource = (From p In bd.permisos
                             Where p.enumeraciones.gruposenumeraciones.Grupo = "TIPPER").ToList
    cbTipo.ItemsSource = (From en In bd.enumeraciones
                         Where en.gruposenumeraciones.Grupo = "TIPCAJ").ToList

    cbCentroAcademico.ItemsSource = (From c In bd.centrosacademicos
                                      Select c).ToList
    cbSerieFactura.ItemsSource = (From s In bd.seriesfacturas
                                        Select s).ToList
  End Sub

  Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
    Dim lcajas = ObtieneCajas()
    apCL.Estado = EstadosCablin.Navegando
    Return lcajas
  End Function

  Function ObtieneCajas() As List(Of cajas)
    Dim cajas As List(Of cajas)
    ' A null checkbox state counts as unchecked, so only cajas without FechaBaja are shown; both
    ' branches sort by Descripcion.
    If cbIncluirTodas.IsChecked.GetValueOrDefault Then
      cajas = (From c In bd.cajas
      Order By c.Descripcion).ToList
    Else
      cajas = (From c In bd.cajas
      Where c.FechaBaja Is Nothing
      Order By c.Descripcion).ToList
    End If

    ' Binds the grid directly, so cbIncluirTodas_Cambiado can refresh it without the host.
    gc.ItemsSource = cajas
    Return cajas
  End Function

  Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
    ObtieneCajas()
  End Sub

End Class
