' Lets the shared header-and-lines editor (ApCabLin) edit nivelestrinity records by implementing
' IApCabLin. ObtieneContexto must run first, because it creates the bd context that
' ObtienePermisos and ObtieneDataContext read. ObtieneDataContext loads or creates the level and
' fills the classes and units grids. The Enlazar and EjecutarAccion handlers then open ucClase or
' ucUnidad editors in the main window's document group.
Imports bdGarlaVan
Imports System.Data.Objects
Imports tsWPF

Partial Public Class ucNivelTrinity
    Implements IApCabLin

    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Nivel Trinity"
        End Get
    End Property

    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idNivel"
        End Get
    End Property

    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "nivelestrinity"
        End Get
    End Property

    Private WithEvents apCL As ApCabLin

    Dim bd As calnoriaEntities
    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin

        apCL = ApCabLin

    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto

        ' The context is built from the first database of the connection, and the field keeps it
        ' for later queries.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)

        Return bd

    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements IApCabLin.ObtienePermisos

        ' Uses bd, so it needs ObtieneContexto to have run, and it checks the "AP.NIVELES" key for
        ' the session user.
        Return Comun.ObtienePermisos(bd, "AP.NIVELES", apCL.dsc.idUsuario)

    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña

        ' DataContext holds the object returned by ObtieneDataContext, so the tab shows the
        ' level's description.
        Dim aniv As nivelestrinity = apCL.DataContext
        Return aniv.Descripcion

    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares

        Dim lAc As New List(Of tsWPF.Accion)

        lAc.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "AÑADIR UNIDADES AL NIVEL TRINITY"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = lAc
        apCL.ContenedorCL.beAcciones.EditValue = lAc.First.idAccion

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        Dim aNiv As nivelestrinity

        ' Converting Nothing to Integer gives 0, so this assignment is harmless before the Nothing
        ' check.
        Dim idNiv As Integer = ValorCampoIndice
        If ValorCampoIndice Is Nothing Then
            aNiv = New nivelestrinity

        Else
            ' First throws if no level has that id.
            aNiv = (From c In bd.nivelestrinity Where c.idNivel = idNiv).First
        End If

        ' Classes are listed from the highest CursoAcademico down, and units are listed by Orden.
        gcClases.ItemsSource = aNiv.clases.OrderByDescending(Function(x) x.cursos.CursoAcademico)
        gcUnidades.ItemsSource = aNiv.unidades.OrderBy(Function(x) x.Orden).ToList

        Return aNiv

    End Function

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar

        Dim idClase As Integer
        ' idClase stays 0 when no class row is selected.
        If gcClases.SelectedItems.Count > 0 Then idClase = gcClases.SelectedItems(0).idClase
        Dim dxw As dxwInicio = Window.GetWindow(Me)
        Dim aniv As nivelestrinity = apCL.DataContext
        ' Only the "tvclases" view is matched by name, and every other view is treated as the
        ' units grid.
        Select Case Celda.View.Name.ToLower

            Case "tvclases"

                Select Case Celda.Column.FieldName.ToLower

                    Case "descripcion"

                        Dim uc As New ucClase
                        Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, idClase, True)

                End Select

            Case Else

                Select Case Celda.Column.FieldName.ToLower

                    Case "idunidad", "descripcion" '---> Edición de la Unidad

                        ' When Guardar returns True, the unit editor is not opened.
                        If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Select 'Si es la primera vez, guardamos el NivelTrinity

                        Dim au As unidades = Celda.RowData.Row
                        ' The editor receives the level id, which ties the unit to this level.
                        Dim auc As New ucUnidad(Nothing, aniv.idNivel)

                        Comun.AbrirUcCL(auc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, au.idUnidad, True)

                End Select

        End Select

    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion

        Select Case idAccion

            Case 1  '---> Añadir Unidades al Nivel

                If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Select 'Si es la primera vez, guardamos el NivelTrinity

                Dim aniv As nivelestrinity = apCL.DataContext
                Dim auc As New ucUnidad(Nothing, aniv.idNivel)
                Dim dxw As dxwInicio = Window.GetWindow(Me)

                Comun.AbrirUcCL(auc, dxw.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing, True)

        End Select

    End Sub

End Class
