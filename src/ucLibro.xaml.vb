' A user control that plugs into the tsWPF header-and-lines host to edit one book and its units.
' The host passes itself in through EstableceApCabLin and gets an Entity Framework context from
' ObtieneContexto. That call sets the bd field, which ObtienePermisos,
' EstableceOrigenDatosAuxiliares, ObtieneDataContext and the event handlers all query, so it has
' to run before them. ObtieneDataContext loads or creates the book and binds its units to the
' grid. The host's events then drive the rest: opening a unit editor, copying units and objectives
' to another book, opening a clicked unit, and printing a template report.
Imports System.Data.Objects
Imports System.Windows
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Core
Imports tsWPF
Imports bd = bdGarlaVan.calnoriaEntities

Public Class ucLibro
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Shared context for every query in this control; it stays Nothing until ObtieneContexto runs.
    ''' </summary>
    Dim bd As bd
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the host's EjecutarAccion, Enlazar
    ''' and ImprimirPlantilla events.
    ''' </summary>
    WithEvents apCL As ApCabLin
    ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Libros"
        End Get
    End Property
    ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idLibro"
        End Get
    End Property
    ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "libros"
        End Get
    End Property
    Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Builds a new context on the first database listed in the connection data, and each call
        ' replaces the previous bd.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function
    Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions are looked up under the "AP.LIBROS" key for the host's current user.
        Return Comun.ObtienePermisos(bd, "AP.LIBROS", apCL.dsc.idUsuario)
    End Function
    Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The host's DataContext is the book returned by ObtieneDataContext, so the tab shows that
        ' book's title.
        Dim x As bdGarlaVan.libros = apCL.DataContext
        Return x.Titulo
    End Function
    Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        ' These ids must match the Case branches in apCL_EjecutarAccion, and id 1 starts out
        ' selected.
        Dim _Acciones As New List(Of Accion)
        _Acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "AÑADIR UNIDADES AL LIBRO"})
        _Acciones.Add(New Accion With {.idAccion = 2, .Descripcion = "COPIAR UNIDADES Y OBJETIVOS A OTRO LIBRO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = _Acciones
        apCL.ContenedorCL.beAcciones.EditValue = _Acciones.First.idAccion

        Dim plantillas As List(Of tsWPF.Plantilla) = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-LIBROS"})
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = plantillas
        ' A template is preselected only when one exists, because First would throw on an empty
        ' list.
        If plantillas.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = plantillas.First.idPlantilla


        ' Book types are the enumerations in group "TIPLIB", and ToList runs the query
        ' immediately.
        cbTipo.ItemsSource = (From x As bdGarlaVan.enumeraciones In bd.enumeraciones Where x.gruposenumeraciones.Grupo = "TIPLIB").ToList

    End Sub

    Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim x As bdGarlaVan.libros
        ' Nothing means a new, unsaved book with no units; otherwise the id is converted to
        ' Integer, and First throws if no book has it.
        If ValorCampoIndice Is Nothing Then
            x = New bdGarlaVan.libros
        Else
            Dim id As Integer = ValorCampoIndice
            x = (From l As bdGarlaVan.libros In bd.libros Where l.idLibro = id).First
        End If
        ' The grid is bound to the entity's own units collection, so it follows that book's units.
        Me.gcUnidades.ItemsSource = x.unidades
        Return x
    End Function

    Private Sub apCL_EjecutarAccion(sender As Object, e As Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            Dim x As bdGarlaVan.libros = apCL.DataContext
            Select Case idAccion
                Case 1 'Añadir unidades al libro
                    ' Pending edits go through apCL.Guardar first, and a True result stops the
                    ' action.
                    If apCL.Guardar = True Then Exit Select
                    Dim ucU As New ucUnidad(x.idLibro, Nothing)

                    ' The cast requires the hosting window to be a dxwInicio, whose grupodoc
                    ' receives the new editor.
                    Dim ventanaInicio As dxwInicio = Window.GetWindow(Me)

                    Comun.AbrirUcCL(ucU, ventanaInicio.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, Nothing)

                Case 2 'Copiar unidades y objetivos a otro libro
                    If apCL.Guardar = True Then Exit Select
                    Dim dxwC As New dxwLibros(apCL.dcn)
                    If dxwC.ShowDialog Then
                        If dxwC IsNot Nothing Then
                            ' The chosen book is reloaded through bd so it belongs to the same
                            ' context as the units inserted below.
                            Dim libroDestino As bdGarlaVan.libros = (From l As bdGarlaVan.libros In bd.libros Where l.idLibro = dxwC.Libro.idLibro).First

                            ' Copying a book onto itself is rejected, and the Catch below shows
                            ' the message.
                            If libroDestino.idLibro = x.idLibro Then Throw New Exception("El libro destino no puede ser el mismo que el de origen")
                            Dim r = DXMessageBox.Show("Atención. Se van a copiar las unidades del libro " & x.Titulo & " en el Libro " & libroDestino.Titulo & ". Las unidades anteriores se eliminarán. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo)
                            If r = MessageBoxResult.Yes Then
                                'Borro todas las unidades del libro de destino
                                bd.ExecuteStoreCommand("delete from unidades where idlibro={0}", libroDestino.idLibro)
                                'Insertamos las unidades del libro de origen al de Destino
                                For Each u As bdGarlaVan.unidades In x.unidades
                                    ' Each copy takes the destination book's id and the source
                                    ' unit's description, order and level.
                                    Dim _U As New bdGarlaVan.unidades
                                    With _U
                                        .idLibro = libroDestino.idLibro
                                        .Descripcion = u.Descripcion
                                        .Orden = u.Orden
                                        .idNivelTrinity = u.idNivelTrinity
                                    End With
                                    bd.unidades.AddObject(_U)
                                    'Añadimos sus objetivos
                                    For Each o As bdGarlaVan.objetivosunidades In u.objetivosunidades
                                        ' Adding the objective to the new unit's collection links
                                        ' it to that parent; only the description is copied.
                                        Dim _O As New bdGarlaVan.objetivosunidades
                                        _U.objetivosunidades.Add(_O)
                                        With _O
                                            .Descripcion = o.Descripcion
                                        End With
                                    Next

                                Next
                                ' One SaveChanges inserts all copied units and objectives, while
                                ' the delete above already ran directly against the database
                                ' outside this save.
                                bd.SaveChanges()
                            End If
                        End If
                    End If

                Case Else
                    Exit Sub
            End Select
        Catch ex As Exception
            ' Any exception, including the same-book check, ends up as a message box and is not
            ' rethrown.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim x As bdGarlaVan.libros = apCL.DataContext
        ' The field name is compared in lower case, and only the idunidad and descripcion columns
        ' open the unit.
        Select Case Celda.Column.FieldName.ToLower
            Case "idunidad", "descripcion" 'Grid de unidades, vamos al detalle de Unidades
                ' The book is saved through apCL.Guardar with these arguments first, and a True
                ' result cancels opening the unit.
                If apCL.Guardar(Nothing, Nothing, False, False) = True Then Exit Sub
                Dim u As bdGarlaVan.unidades = Celda.RowData.Row

                Dim ucU As New ucUnidad(x.idLibro, Nothing)

                Dim ventanaInicio As dxwInicio = Window.GetWindow(Me)

                ' Unlike action 1, this call passes the clicked unit's id and True, so the editor
                ' opens on that unit.
                Comun.AbrirUcCL(ucU, ventanaInicio.grupodoc, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, u.idUnidad, True)

        End Select
    End Sub

    Private Sub apCL_ImprimirPlantilla(sender As Object, e As Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        ' The report receives a one-item list holding the book being edited.
        Dim _plantillas As List(Of bdGarlaVan.libros) = New List(Of bdGarlaVan.libros)
        _plantillas.Add(apCL.DataContext)

        ' OverwriteChanges makes this query refresh the template from the database instead of
        ' keeping values the context already holds.
        bd.plantillas.MergeOption = MergeOption.OverwriteChanges
        Dim p As bdGarlaVan.plantillas = (From x As bdGarlaVan.plantillas In bd.plantillas Where x.idPlantilla = idPlantilla).First


        ' Only templates whose enumeration code is "GRUPLA.AV-LIBROS" print; any other code does
        ' nothing.
        Select Case p.enumeraciones.Codigo
            Case "GRUPLA.AV-LIBROS"
                Informes.ImprimeInforme(p, _plantillas)
        End Select

    End Sub

End Class
