' Lets the user view and edit classrooms in a grid inside an ApCabLin host through the IApCabLin
' members. EstableceApCabLin stores the host's ApCabLin, ObtieneContexto opens the entity context
' kept in bd, and ObtienePermisos needs both to be set first. ObtieneDataContext loads the
' classrooms and the academic centres, while the include-all checkbox reloads only the classroom
' list.
Imports System.Windows
Imports bd = bdGarlaVan.Utilidades
Imports tsWPF

Partial Public Class ucAulas
    Implements IApCabLin


    Dim bd As bdGarlaVan.m3academiaEntities

    Private WithEvents apCL As ApCabLin
    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub
    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "aulas"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Each call replaces bd with a new context on the first database of dcn, and every other
        ' method reads this field.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.AULAS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Return "Aulas"
    End Function

    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Aulas"
        End Get
    End Property

    Private Sub apCL_Cargado() Handles apCL.Cargado
        apCL.ContenedorCL.btNuevo.IsVisible = False
        apCL.ContenedorCL.siEstado.IsVisible = False

    End Sub

    Private Sub tvPlantillas_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs)
        ' The new grid row is added to the context first so that it is tracked as a new aulas
        ' entity. The defaults then set the three equipment flags to False and the seat count to
        ' 0.
        bd.aulas.AddObject(gc.GetRow(e.RowHandle))
        gc.SetCellValue(e.RowHandle, "Proyector", False)
        gc.SetCellValue(e.RowHandle, "Ordenador", False)
        gc.SetCellValue(e.RowHandle, "PantallaElectronica", False)
        gc.SetCellValue(e.RowHandle, "NumeroPlazas", 0)

    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim lst = ObtieneAulas()
        Dim centros = bd.centrosacademicos.Select(Function(e) e).ToList

        cbCentroAcademico.ItemsSource = centros
        apCL.Estado = EstadosCablin.Correcto
        Return lst
    End Function

    Function ObtieneAulas() As List(Of bdGarlaVan.aulas)
        Dim lst As List(Of bdGarlaVan.aulas)
        If cbIncluirTodas.IsChecked Then
            lst = bd.aulas.Select(Function(x) x).ToList
        Else
            ' Without the checkbox, classrooms whose academic centre has a FechaBaja value are
            ' dropped, and those whose FechaBaja is null stay.
            lst = bd.aulas.Where(Function(x) x.centrosacademicos.FechaBaja.HasValue = False).ToList
        End If
        ' Setting the grid source here lets the checkbox refresh the grid without going through
        ' ObtieneDataContext.
        gc.ItemsSource = lst
        Return lst
    End Function

    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        ObtieneAulas()
    End Sub

End Class
