' Lists book records in a grid for the tsWPF.ApLineas host, which passes itself in through
' EstableceApLin and gets the Entity Framework context from ObtieneContexto. Loading, printing or
' opening a book all depend on both having run first, since bd and ApLineas are set only there.
' EstableceDataContext fills the grid with books sorted by title and then publisher, optionally
' including those with a FechaBaja, and offers the AV-LIBROS print templates. Opening a row or
' creating a book hands a ucLibro editor to Comun.AbrirUcCL. Printing collects either the ticked
' books or the rows now visible in the grid and passes them to Informes.ImprimeInforme.
Imports bdGarlaVan
Imports System.Data.Objects
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class ucLibros
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Set only by ObtieneContexto; every query, permission check and template lookup in this
    ''' control goes through it.
    ''' </summary>
    Private bd As calnoriaEntities

#Region "IApLineas"
    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Libros"
        End Get
    End Property

    Private WithEvents ApLineas As tsWPF.ApLineas

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The focused row's idLibro tells the editor which book to open; with no current row the
        ' cast yields Nothing and reading idLibro throws.
        Dim h As Integer = DirectCast(gc.CurrentItem, libros).idLibro
        Dim uc As New ucLibro
        Dim dxwInicio As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, h, True)
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            Dim f As List(Of libros)
            ' IsChecked is a nullable Boolean, so an unchecked or indeterminate box takes the Else
            ' branch and lists only books without FechaBaja.
            If cbIncluirTodos.IsChecked Then
                f = (From c In bd.libros Order By c.Titulo, c.Editorial).ToList
            Else
                f = (From c In bd.libros Where Not c.FechaBaja.HasValue Order By c.Titulo, c.Editorial).ToList
            End If
            ' Only templates under GRUPLA.AV-LIBROS are offered; the first one becomes the
            ' default, and with none the editor value is left unchanged.
            Dim lPlantillas As List(Of tsWPF.Plantilla) = Comun.ObtienePlantillas(bd, New String() {"GRUPLA.AV-LIBROS"}, False)
            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = lPlantillas
            If lPlantillas.Count > 0 Then
                ApLineas.ContenedorL.bePlantilla.EditValue = lPlantillas.First.idPlantilla
            End If
            ' Callers pass the control's own DataContext property, so VB's ByRef write-back makes
            ' this list the control's DataContext, which ObtieneLibros later reads.
            DataContext = f
            gc.DataContext = f
            gc.ItemsSource = f
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "libros"
        End Get
    End Property

    Public Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Dim uc As New ucLibro
        Dim dxwInicio As dxwInicio = Window.GetWindow(Me)
        ' Nothing is passed where ApLineas_Enlazar passes the focused row's idLibro.
        Comun.AbrirUcCL(uc, dxwInicio.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        ' Each call opens a new context on the connection's first database and replaces any
        ' earlier bd.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        ObtieneContexto = bd
    End Function

    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.LIBROS", ApLineas.dsc.idUsuario)
        ' Whatever Comun.ObtienePermisos grants, deleting books is always disabled here.
        ObtienePermisos.Eliminar = False
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "idLibro"
    End Function

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Dim aqr As Integer = idPlantilla
        Dim lLibro As List(Of libros) = ObtieneLibros()
        If lLibro Is Nothing Then Exit Sub
        If lLibro.Count = 0 Then
            DevExpress.Xpf.Core.DXMessageBox.Show("Seleccione primero los libros")
            Exit Sub
        End If
        ' OverwriteChanges makes the query reload the template from the database instead of
        ' reusing a cached entity that may have been edited.
        bd.plantillas.MergeOption = MergeOption.OverwriteChanges
        ' First throws if no template has this id.
        Dim p As plantillas = (From x In bd.plantillas Where x.idPlantilla = aqr).First
        ' Only AV-LIBROS templates print; any other code does nothing.
        Select Case p.enumeraciones.Codigo
            Case "GRUPLA.AV-LIBROS"
                Informes.ImprimeInforme(p, lLibro)
            Case Else
        End Select
    End Sub

    Private Function ObtieneLibros() As List(Of libros)
        Dim lLibros As List(Of libros)
        Try
            ' In selection mode the ticked books are printed in the order of the loaded list, not
            ' the grid's sort order.
            If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
                Dim l As List(Of libros) = DataContext
                lLibros = (From c As libros In l.ToList
                           Where ApLineas.ElementosSeleccionados.GetIsSelected(c.idLibro)).ToList
                If lLibros.Count = 0 Then Throw New Exception("Marque primero las libros que quiere imprimir (Columna Seleccionar)")
                Return lLibros
            End If
            Dim lVisibles As New List(Of libros)
            Dim r As libros
            Dim rowHandle As Integer
            ' Otherwise the grid's visible rows are printed, so the output follows the current
            ' filter, sort and group expansion; rows inside collapsed groups are not visible, and
            ' group header handles are skipped.
            For i As Integer = 0 To gc.VisibleRowCount - 1
                rowHandle = gc.GetRowHandleByVisibleIndex(i)
                If gc.IsGroupRowHandle(rowHandle) Then Continue For
                r = gc.GetRow(rowHandle)
                lVisibles.Add(r)
            Next
            If lVisibles.Count = 0 Then Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            Return lVisibles
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
            Exit Function
        End Try
    End Function
#End Region


End Class
