' Dialog for picking unit objectives: on load it gathers the objectives of the given books and
' then of the given Trinity level, and shows them in a grid. Objectives whose ids the caller
' passed in are preselected. Accepting replaces lous with the grid's selected rows and closes with
' DialogResult True, while cancelling closes with False.
Imports System.Windows
Imports bdGarlaVan
Imports DevExpress.Xpf.Core

Public Class dxwAñadirObjetivosLibros

    ''' <summary>
    ''' After loading this holds every listed objective; after Aceptar it holds only the selected
    ''' ones, so read it only when DialogResult is True.
    ''' </summary>
    Friend lous As List(Of objetivosunidades)
    Friend _lou As List(Of Integer)
    Friend _bd As calnoriaEntities
    Private _Libros As List(Of bdGarlaVan.libros)
    Private _idNivelTrinity As Integer?

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs) Handles btAceptar.Click
        lous = gc.ElementosSeleccionados.Cast(Of objetivosunidades).ToList
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs) Handles btCancelar.Click
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub dxwAñadirObjetivos_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            lous = New List(Of objetivosunidades)

            For Each l In _Libros
                ' Books are taken in the order given; within each book objectives follow unit
                ' order and then objective order.
                Dim _lous = _bd.objetivosunidades.Where(Function(x) x.unidades.idLibro = l.idLibro).OrderBy(Function(x) x.unidades.Orden).ThenBy(Function(x) x.Orden).ToList
                For Each lou In _lous
                    lous.Add(lou)
                Next
            Next

            If _idNivelTrinity IsNot Nothing Then
                ' Level objectives are appended after the book objectives, skipping any objective
                ' already listed.
                Dim _lous = _bd.objetivosunidades.Where(Function(x) x.unidades.idNivelTrinity = _idNivelTrinity).OrderBy(Function(x) x.unidades.Orden).ThenBy(Function(x) x.Orden).ToList
                For Each lou In _lous
                    If Not lous.Any(Function(x) x.idObjetivoUnidad = lou.idObjetivoUnidad) Then lous.Add(lou)
                Next
            End If

            gc.ItemsSource = lous
            Dim i = 0
            For Each lou In lous
                If _lou.Any(Function(x) x = lou.idObjetivoUnidad) Then
                    ' The list index is converted to a row handle because grouping can change row
                    ' positions in the grid.
                    Dim rh = gc.GetRowHandleByListIndex(i)
                    gc.SelectItem(rh)
                End If
                i += 1
            Next
            gc.ExpandAllGroups()

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Existentes holds the idObjetivoUnidad values to preselect; when idNivelTrinity is Nothing,
    ''' no level objectives are added.
    ''' </summary>
    Public Sub New(bd As calnoriaEntities, Existentes As List(Of Integer), Libros As List(Of bdGarlaVan.libros), idNivelTrinity As Integer?)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        _bd = bd
        _lou = Existentes
        _Libros = Libros
        _idNivelTrinity = idNivelTrinity


        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

End Class
