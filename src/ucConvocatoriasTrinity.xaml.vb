' A WPF user control that lists Trinity exam calls in a grid and opens an editor control for the
' selected call or for a new one, under an iAPLineas host. The host hands over the ApLineas object
' through EstableceApLin. ObtieneContexto must run before EstableceDataContext or ObtienePermisos,
' because both use the bd context it creates. EstableceDataContext loads every call ordered by
' year, month and centre, and filters the list unless the include-all checkbox is checked.
Imports tsWPF
Imports bdGarlaVan

Public Class ucConvocatoriasTrinity
    Implements iAPLineas

    Dim bd As calnoriaEntities

    Private WithEvents ApLineas As ApLineas
    Dim mats As List(Of matriculas)

    Public ReadOnly Property Titulo As String Implements iAPLineas.Titulo
        Get
            Return "Convocatorias Trinity"
        End Get
    End Property

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The grid row must be a convocatoriastrinity, or the cast throws; its id makes the editor
        ' open that record, whereas Nuevo passes Nothing.
        Dim idConvocatoria As Integer = DirectCast(Celda.RowData.Row, convocatoriastrinity).idConvocatoria

        Dim vPanUserControl As New ucConvocatoriaTrinity

        Dim win = Window.GetWindow(Me)
        ' DirectCast throws if the control sits in a window that is not a dxwInicio, whose
        ' grupodoc receives the editor.
        Dim winInicio As dxwInicio = DirectCast(win, dxwInicio)

        AbrirUcCL(vPanUserControl, winInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idConvocatoria, True)

    End Sub


    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IAPLineas.EstableceDataContext
        Try
            Dim l = From x In bd.convocatoriastrinity Order By x.Anno Descending, x.Mes Descending, x.centrosacademicos.Descripcion
            ' Now is read once, so every record is compared against the same instant.
            Dim blf As DateTime = Now
            Dim dcvt As List(Of convocatoriastrinity) = l.ToList
            ' A call is kept when it has no FechaBaja and each exam date it has lies after blf; a
            ' call with no exam dates is kept. Example: a written exam yesterday and an oral next
            ' week is dropped.
            Dim lconv = From x In dcvt Where (Not x.FechaBaja.HasValue) AndAlso ((Not x.FechaExamenEscrito.HasValue And Not x.FechaExamenOral.HasValue) OrElse
                                                                            (Not x.FechaExamenEscrito.HasValue AndAlso x.FechaExamenOral.HasValue AndAlso x.FechaExamenOral.Value > blf) OrElse
                                                                            (x.FechaExamenEscrito.HasValue AndAlso Not x.FechaExamenOral.HasValue AndAlso x.FechaExamenEscrito.Value > blf) OrElse
                                                                            (x.FechaExamenEscrito.HasValue AndAlso x.FechaExamenOral.HasValue AndAlso
                                                                                 x.FechaExamenOral.Value > blf AndAlso x.FechaExamenEscrito.Value > blf))
            ' IsChecked is nullable, so an indeterminate state makes the comparison Nothing, and
            ' the unfiltered list stays.
            If cbIncluirTodas.IsChecked = False Then
                dcvt = lconv.ToList
            End If

            DataContext = dcvt

            gc.ItemsSource = dcvt


            mats = bd.matriculas.Where(Function(m) m.idConvocatoriaTrinity IsNot Nothing).ToList

        Catch ex As Exception
            ' Any query failure only shows its message, and the grid keeps its previous items.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements iAPLineas.NombreTablaBase
        Get
            Return "convocatoriastrinity"
        End Get
    End Property

    Public Sub Nuevo() Implements iAPLineas.Nuevo

        Dim vPanUserControl As New ucConvocatoriaTrinity

        Dim win = Window.GetWindow(Me)
        Dim winInicio As dxwInicio = DirectCast(win, dxwInicio)

        AbrirUcCL(vPanUserControl, winInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Function ObtieneRejilla() As tsGridControl Implements iAPLineas.ObtieneRejilla
        Return gc
    End Function

    Sub EstableceApLin(ApLin As ApLineas) Implements iAPLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As Objects.ObjectContext Implements iAPLineas.ObtieneContexto
        ' Uses the first database of the connection data and keeps the context in bd for later
        ' queries.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), False, False)
        ObtieneContexto = bd
    End Function

    Function ObtienePermisos() As Permisos Implements iAPLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.CONVOCATORIASTRINITY", ApLineas.dsc.idUsuario)
    End Function

    Function ObtieneCampoIndice() As String Implements iAPLineas.ObtieneCampoIndice
        Return "idConvocatoria"
    End Function

    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As RoutedEventArgs)
        ' The control's own DataContext is passed ByRef, so the reloaded list is written back to
        ' it.
        EstableceDataContext(DataContext)
    End Sub
End Class
