' Shows academic classes in a grid inside an ApLineas container, loads them through one Entity
' Framework context and opens related class or teacher screens from the rows. The context bd is
' null until ObtieneContexto assigns it, and the handlers and loading all read it.
' ObtieneDataSource turns either the ticked rows or the visible grid rows into class entities.
' Those entities feed the copy action, the per-teacher Excel mailings and template printing. The
' save button added in ApLineas_Cargado commits grid edits and saves every pending change in bd.
Imports System.Data.Objects
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Bars
Imports bdGarlaVan
Imports tsWPF
Imports tsl5

Public Class ucClases
    Implements tsWPF.IApLineas

    ''' <summary>
    ''' Single context shared by loading, copying, mailing, printing and saving; it is assigned only
    ''' in ObtieneContexto, so each call there replaces it.
    ''' </summary>
    Dim bd As bdGarlaVan.calnoriaEntities
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the container's events; they fire only
    ''' after EstableceApLin sets it.
    ''' </summary>
    Private WithEvents ApLineas As ApLineas
    ''' <summary>
    ''' Last loaded list, used both as the grid's ItemsSource and as the DataContext, so grid edits
    ''' change these tracked entities and Guardar saves them.
    ''' </summary>
    Dim cls As List(Of clases)

    ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Titulo = "Clases"
        End Get
    End Property

    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        'GESTION DE BOTONES DEL CONTENEDOR

        Dim NuevoBoton As BarButtonItem

        'Nuevo boton en el grupo de botones
        NuevoBoton = New BarButtonItem

        ' The link built below finds this button through this name in its BarItemName, so the two
        ' must match.
        NuevoBoton.Name = "btGuardar"
        NuevoBoton.Glyph = New Imaging.BitmapImage(New Uri("pack://application:,,,/DevExpress.Images.v22.1;component/GrayScaleImages/Save/Save_16x16.png"))
        NuevoBoton.Hint = "Guardar"
        NuevoBoton.IsEnabled = True
        ' The item is registered in the manager's Items, but it only appears once a link to it is
        ' placed in a bar.
        ApLineas.ContenedorL.BarraBotones.Items.Add(NuevoBoton)

        ' Nuevo boton en la barra de menu
        Dim ilGuardar As New DevExpress.Xpf.Bars.BarButtonItemLink()
        ilGuardar.Name = "ilGuardar"
        ilGuardar.BarItemName = NuevoBoton.Name

        ' Inserting at index 0 puts the save button first in the first bar; Bars(0) requires the
        ' container to have at least one bar.
        ApLineas.ContenedorL.BarraBotones.Bars(0).ItemLinks.Insert(0, ilGuardar)

        AddHandler NuevoBoton.ItemClick, AddressOf Guardar_ItemClick

        '
        'GESTION DE COLUMNAS DE LA REJILLA
        '
        Me.gcRevisada.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        ' Opening this column to edits only matters together with the save button, which commits
        ' and saves them.
        Me.gcRevisada.ReadOnly = False


    End Sub

    'Acciones
    '1 COPIAR CLASES AL CURSO ACTUAL
    '2 ENVIA EXCEL CALIFICACIONES PRIMER TRIMESTRE A PROFESORES
    '3 ENVIA EXCEL CALIFICACIONES SEGUNDO TRIMESTRE A PROFESORES
    '4 ENVIA EXCEL CALIFICACIONES TERCER TRIMESTRE A PROFESORES
    '5 ENVIA EXCEL CLASE A PROFESORES
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    Try
                        Dim cel As String
                        Dim cursoactual As String

                        ' The academic year is taken to start in July. In March 2024 this gives
                        ' cursoactual "2023-2024" and cel "2022-2023"; in September 2024 it gives
                        ' "2024-2025" and "2023-2024".
                        Dim anho As String = Now.Year
                        If Now.Month < 7 Then
                            cursoactual = (CType(anho, Double) - 1).ToString & "-" & anho.ToString
                            cel = (CType(anho, Double) - 2).ToString & "-" & (CType(anho, Double) - 1).ToString
                        Else
                            cursoactual = anho.ToString & "-" & (CType(anho, Double) + 1).ToString
                            cel = (CType(anho, Double) - 1).ToString & "-" & anho.ToString
                        End If

                        Dim listaclases = ObtieneDataSource()
                        Dim seguir As Boolean = True
                        ' Only classes whose course belongs to the previous year cel are copied;
                        ' answering No stops the whole action.
                        If listaclases.Any(Function(c) c.cursos.CursoAcademico <> cel) Then
                            seguir = (DevExpress.Xpf.Core.DXMessageBox.Show("Ha seleccionado clases que no son del año académico " + cel + ". Esas clases no se copiarán. ¿Desea Continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes)
                        End If

                        If seguir Then
                            listaclases = listaclases.Where(Function(c) c.cursos.CursoAcademico = cel).ToList

                            ' This exception is caught below and shown in an error box.
                            If listaclases.Count = 0 Then Throw New System.Exception("No ha seleccionad ninguna clase del año académico " + cel)

                            DevExpress.Xpf.Core.DXSplashScreen.Show(Of SplashScreenJalberen)()
                            Dim alumnosCopiados As Integer = 0
                            For Each c As clases In listaclases
                                DevExpress.Xpf.Core.DXSplashScreen.SetState("Copiado clase " + c.Descripcion + " , por favor espere ...")
                                ' The returned counts are added up and reported as the number of
                                ' students copied.
                                alumnosCopiados += CopiarClasesCursoAnterior(c.idClase, cursoactual, cel, bd)

                            Next
                            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()

                            DevExpress.Xpf.Core.DXMessageBox.Show("Se han copiado " + alumnosCopiados.ToString + " alumnos a sus nuevas clases.", "Atención")

                            ' Reloads the grid so the classes created by the copy show up.
                            EstableceDataContext(Nothing)
                        End If

                    Catch ex As Exception
                        ' The splash is closed before the error box so it does not stay open after
                        ' a failure.
                        If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then DevExpress.Xpf.Core.DXSplashScreen.Close()
                        DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

                    End Try
                ' The quarter number is idAccion - 1, so action 2 sends quarter 1, action 3 sends
                ' quarter 2 and action 4 sends quarter 3.
                Case 2, 3, 4
                    Dim lclasesTr = ObtieneDataSource()
                    Dim lanzar As Boolean = True


                    ' OrElse keeps profesores from being read for classes without a teacher. The
                    ' filter below keeps exactly the classes this test rejects.
                    If lclasesTr.Any(Function(x) Not x.idProfesor.HasValue OrElse (x.profesores.email1 = "" And x.profesores.email2 = "")) Then
                        lanzar = DevExpress.Xpf.Core.DXMessageBox.Show("Atención existen clases sin profesor o cuyo profesor no tiene correo electrónico asignado. ¿Desea continuar con el resto?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes

                    End If

                    If lanzar Then
                        lclasesTr = lclasesTr.Where(Function(x) x.idProfesor.HasValue AndAlso (x.profesores.email1 <> "" Or x.profesores.email2 <> "")).ToList

                        Dim EnviosCorreos As Integer = 0
                        ' Grouping by teacher sends each teacher one mail with a single zip that
                        ' holds one workbook per class.
                        Dim lclasesTrGroup = lclasesTr.GroupBy(Function(x) x.idProfesor)
                        For Each profesor In lclasesTrGroup
                            Dim listCLASES As New Dictionary(Of String, Byte())
                            For Each Clase In profesor
                                ' The characters ':', '\' and '/' become spaces; for example,
                                ' action 3 on class "1A: Eng/Lit" gives "Quarter 2 1A  Eng
                                ' Lit.xlsx". Substring(…, Length - 5) below strips the
                                ' five-character ".xlsx".
                                Dim NombreFicheroClase As String = ("Quarter " + (idAccion - 1).ToString + " " + Clase.Descripcion.Replace(":", " ").Replace("\", " ").Replace("/", " ") + ".xlsx")
                                ' Two classes of one teacher whose cleaned descriptions match would
                                ' give the same key, so the later one also takes its class id.
                                If listCLASES.ContainsKey(NombreFicheroClase) Then NombreFicheroClase = NombreFicheroClase.Substring(0, NombreFicheroClase.Length - 5) + " " + Clase.idClase.ToString + ".xlsx"
                                listCLASES.Add(NombreFicheroClase, GeneraExcelNotasTrimestre(idAccion - 1, Clase))
                            Next

                            ' The dictionary of file names and workbook bytes goes to tsZIP, and
                            ' the bytes it returns become the single attachment.
                            Dim zipClase As Byte() = tsZIP.zip.ComprimirArchivos(listCLASES)
                            Dim nombreZipClase As String = ("Quarter " + (idAccion - 1).ToString)
                            Dim listamailsto As New List(Of String)
                            ' Every class in the group has the same idProfesor, so the first
                            ' class's teacher supplies the addresses; an empty address is skipped.
                            If profesor.First.profesores.email1 <> "" Then
                                listamailsto.Add(profesor.First.profesores.email1)
                            End If
                            If profesor.First.profesores.email2 <> "" Then
                                listamailsto.Add(profesor.First.profesores.email2)
                            End If

                            ' The zip name is used for both arguments before the bytes and, with
                            ' ".zip" added, as the attachment name. The returned values are summed
                            ' into the count shown below.
                            EnviosCorreos += EnviaCorreos4(bd, nombreZipClase, nombreZipClase, Nothing, zipClase, nombreZipClase + ".zip", listamailsto, Utilidades.idUsuario, "PROFESORES", profesor.First.profesores.idProfesor, False)
                        Next

                        DevExpress.Xpf.Core.DXMessageBox.Show("Correos Generados: " + EnviosCorreos.ToString, "Envio de excel de calificaciones")
                    End If


                Case 5
                    Dim lclases = ObtieneDataSource()
                    Dim lanzar As Boolean = True
                    If lclases.Any(Function(x) Not x.idProfesor.HasValue OrElse (x.profesores.email1 = "" And x.profesores.email2 = "")) Then
                        lanzar = DevExpress.Xpf.Core.DXMessageBox.Show("Atención existen clases sin profesor o cuyo profesor no tiene correo electrónico asignado. ¿Desea continuar con el resto?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes

                    End If

                    If lanzar Then
                        lclases = lclases.Where(Function(x) x.idProfesor.HasValue AndAlso (x.profesores.email1 <> "" Or x.profesores.email2 <> "")).ToList

                        Dim EnviosCorreos As Integer = 0
                        Dim lclasesGroup = lclases.GroupBy(Function(x) x.idProfesor)
                        For Each profesor In lclasesGroup
                            Dim Clase As New Dictionary(Of String, Byte())

                            For Each Grupo In profesor
                                ' Action 5 names each workbook after the cleaned class description
                                ' plus today's date in yyyy-MM-dd format. Clashing names get the
                                ' class id, just as in the quarter actions.
                                Dim NombreFicheroClase As String = (Grupo.Descripcion.Replace(":", " ").Replace("\", " ").Replace("/", " ") + " Day " + Now.ToString("yyyy-MM-dd") + ".xlsx")
                                If Clase.ContainsKey(NombreFicheroClase) Then NombreFicheroClase = NombreFicheroClase.Substring(0, NombreFicheroClase.Length - 5) + " " + Grupo.idClase.ToString + ".xlsx"
                                Clase.Add(NombreFicheroClase, GeneraExcelClase(Grupo))
                            Next


                            Dim zipClase As Byte() = tsZIP.zip.ComprimirArchivos(Clase)
                            Dim nombreZipClase As String = ("Classes Day " + (Now.ToString("yyyy-MM-dd")).ToString)

                            Dim listamailsto As New List(Of String)
                            If profesor.First.profesores.email1 <> "" Then
                                listamailsto.Add(profesor.First.profesores.email1)
                            End If
                            If profesor.First.profesores.email2 <> "" Then
                                listamailsto.Add(profesor.First.profesores.email2)
                            End If

                            EnviosCorreos += EnviaCorreos4(bd, nombreZipClase, nombreZipClase, Nothing, zipClase, nombreZipClase + ".zip", listamailsto, Utilidades.idUsuario, "PROFESORES", profesor.First.profesores.idProfesor, False)
                        Next

                        DevExpress.Xpf.Core.DXMessageBox.Show("Correos Generados: " + EnviosCorreos.ToString, "Envio de excel de calificaciones")

                    End If
            End Select

        Catch ex As Exception
            ' Catches what the branches above do not, such as ObtieneDataSource throwing when
            ' nothing is ticked or visible.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try



    End Sub

    Private Sub ApLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar

        ' The field name is compared in lower case. The "profesor" column opens the row's teacher,
        ' and any other column opens the class itself.
        Select Case Celda.Column.FieldName.ToLower
            Case "profesor"
                ' Opens the teacher of the clicked row.
                Dim idProfesor As Integer = CType(Celda.RowData.Row, clases).idProfesor.Value

                Dim ctrl As New ucProfesor
                ' The cast needs the hosting window to be a dxwInicio, whose grupodoc receives the
                ' new document.
                Dim wori As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(ctrl, wori.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idProfesor, True)

            Case Else
                Dim idClase As Integer = CType(Celda.RowData.Row, clases).idClase
                Dim ctrl As New ucClase
                Dim wori As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(ctrl, wori.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idClase, True)
        End Select

    End Sub


    ''' <summary>
    ''' Builds the class query from the filter mode and the include-all checkbox, eager-loads its
    ''' related data, and binds the result to the grid. It also fills the template and action lists
    ''' of the container.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' This timestamp is the cutoff that a course's FechaFin is compared against when old
            ' classes are hidden.
            Dim ahora As DateTime = AhoraMysql(bd)

            'Cargar data source
            Dim consulta As IQueryable(Of clases)

            ' Without a filter, every class is eligible. With FILTRAR_POR_SUS_CLASES, only classes
            ' whose idProfesor equals the idProfesor member are eligible. Any other mode also adds
            ' the classes of the centres in idCentros. With cbIncluirTodas unchecked, dropped
            ' classes and classes of ended courses are removed.
            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO
                    If cbIncluirTodas.IsChecked Then
                        consulta = From c In bd.clases Order By c.Descripcion
                    Else
                        consulta = From c In bd.clases Where c.cursos.FechaFin >= ahora And c.FechaBaja.HasValue = False Order By c.Descripcion
                    End If

                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES

                    If cbIncluirTodas.IsChecked Then
                        consulta = From c In bd.clases Where c.idProfesor = idProfesor Select c Order By c.Descripcion
                    Else
                        consulta = From c In bd.clases Where c.idProfesor = idProfesor And c.cursos.FechaFin >= ahora And c.FechaBaja.HasValue = False Select c Order By c.Descripcion
                    End If

                Case Else
                    If cbIncluirTodas.IsChecked Then
                        consulta = From c In bd.clases Where idCentros.Contains(c.idCentroAcademico) Or c.idProfesor = idProfesor Select c Order By c.Descripcion
                    Else
                        ' Classes of the user's centres and the teacher's own classes are listed
                        ' when they have no drop date and their course has not ended.
                        consulta = From c In bd.clases Where (idCentros.Contains(c.idCentroAcademico) Or c.idProfesor = idProfesor) And c.FechaBaja.HasValue = False And c.cursos.FechaFin >= ahora Select c Order By c.Descripcion
                    End If


            End Select

            ' The Include paths load students, enrolments, teacher, books, clases1, clases2 and
            ' attendance along with the classes, all in the same query.
            cls = consulta.Include("alumnosclases.alumnos").Include("alumnosclases.matriculas").Include("profesores").Include("libros").Include("clases1").Include("clases2").Include("alumnosclases.faltasasistencias").ToList
            bdGarlaVan.clases.RellenaPropiedadesSL(cls)

            ' Both template codes are offered; the first one found is preselected, and
            ' ApLineas_ImprimirPlantilla chooses the printing path by its code.
            Dim Plantillas = ObtienePlantillas(bd, {"GRUPLA.CLASES", "GRUPLA.AV-CLASES"}, False)

            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = Plantillas
            If Plantillas.Count > 0 Then ApLineas.ContenedorL.bePlantilla.EditValue = Plantillas.First.idPlantilla


            ' These ids must match the Select Case in ApLineas_EjecutarAccion, which decides what
            ' each entry does.
            Dim lAcciones As New List(Of Accion)
            lAcciones.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "COPIAR CLASES AL CURSO ACTUAL"})
            lAcciones.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "ENVIA EXCEL CALIFICACIONES PRIMER TRIMESTRE A PROFESORES"})
            lAcciones.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "ENVIA EXCEL CALIFICACIONES SEGUNDO TRIMESTRE A PROFESORES"})
            lAcciones.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "ENVIA EXCEL CALIFICACIONES TERCER TRIMESTRE A PROFESORES"})
            lAcciones.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "ENVIA EXCEL CLASE A PROFESORES"})


            ApLineas.ContenedorL.cbAcciones.ItemsSource = lAcciones
            ApLineas.ContenedorL.beAcciones.EditValue = lAcciones.First.idAccion


            ' DataContext is ByRef, so the caller's variable receives the loaded list.
            DataContext = cls
            gc.ItemsSource = cls

        Catch ex As Exception
            ' On failure the grid keeps whatever source it had before.
            MsgBox(ex.Message)
        End Try

    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            NombreTablaBase = "clases"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim ctrl As New ucClase
        Dim wori As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
        AbrirUcCL(ctrl, wori.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        'Indico a la interface del contenedor quien es mi rejilla principal
        ObtieneRejilla = gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        'Establezco la propiedad de nuestra application lines con la que nos pasan por parametro
        ApLineas = ApLin
    End Sub


    ''' <summary>
    ''' Each call creates a new context and replaces bd, so entities loaded through the earlier
    ''' context are not tracked by the new one.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        ObtieneContexto = bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are looked up under the key "AP.CLASES" for the container's current user.
        ObtienePermisos = Comun.ObtienePermisos(bd, "AP.CLASES", ApLineas.dsc.idUsuario)
    End Function

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        'Enlazar el evento del DoubleClick de las filas con el comando del cd
        gc.View.Tag = New DelegateCommand(Of Object)(AddressOf Seleccionar)

    End Sub

    ''' <summary>
    ''' The "profesor" column opens the row's teacher, passing the nullable idProfesor as it is. The
    ''' "descripcion" column does nothing, and other columns return at once.
    ''' </summary>
    Private Sub Seleccionar(Celda As DevExpress.Xpf.Grid.EditGridCellData)
        Select Case Celda.Column.FieldName.ToLower
            Case "profesor"
                Dim ctrl As New ucProfesor
                Dim c As clases = Celda.RowData.Row
                Dim wori As dxwInicio = CType(Window.GetWindow(Me), dxwInicio)
                AbrirUcCL(ctrl, wori.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, c.idProfesor, True)
            Case "descripcion"

            Case Else
                Exit Sub
        End Select

    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        ObtieneCampoIndice = "idClase"
    End Function

    Private Sub cbIncluirTodas_Cambiado(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Passing the DataContext property ByRef makes VB write the newly loaded list back into
        ' Me.DataContext.
        EstableceDataContext(Me.DataContext)
    End Sub


    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As ItemClickEventArgs, idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Dim idp As Integer = idPlantilla
        ' OverwriteChanges makes the query below replace cached template values with the stored
        ' ones. First throws when no template has that id.
        bd.plantillas.MergeOption = MergeOption.OverwriteChanges
        Dim plantilla = bd.plantillas.Where(Function(x) x.idPlantilla = idp).First

        Dim codigo = plantilla.enumeraciones.Codigo

        Dim lClases = ObtieneDataSource()

        ' The template code picks the printing path: "GRUPLA.AV-CLASES" prints a report and
        ' "GRUPLA.CLASES" runs a mail merge. Any other code prints nothing.
        Select Case codigo
            Case "GRUPLA.AV-CLASES"
                ImprimeInforme(plantilla, lClases)
            Case "GRUPLA.CLASES"
                CombinacionCorrespondencia.Utilidades.ImprimePlantillaFusionada(plantilla, CombinacionCorrespondencia.Utilidades.ObtieneCCClases(lClases), False)
        End Select


    End Sub

    ''' <summary>
    ''' Returns freshly queried class entities for either the ticked rows or the rows visible in the
    ''' grid. Their order comes from the database, not from the grid.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of bdGarlaVan.clases)

        ' In selection mode only the rows ticked in the Seleccionar column are used. It throws
        ' when no row is ticked.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            ' In selection mode the candidate rows come from the grid's DataContext, and
            ' ElementosSeleccionados says which ids are ticked.
            Dim lSel = CType(gc.DataContext, List(Of bdGarlaVan.clases))
            If Not lSel.Any(Function(clase) ApLineas.ElementosSeleccionados.GetIsSelected(clase.idClase)) Then Throw New System.Exception("Marque primero las clases que quiere imprimir (Columna Seleccionar)")

            Dim ids = (From clase In lSel.ToList Where ApLineas.ElementosSeleccionados.GetIsSelected(clase.idClase)).Select(Function(t) t.idClase).ToList

            Return bd.clases.Where(Function(c) ids.Contains(c.idClase)).ToList
        Else
            Dim idsIMPRESION As New List(Of Integer)
            ' Walking visible indexes skips filtered-out rows and rows inside collapsed groups;
            ' group header rows carry no class and are skipped.
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim rowHandle As Integer = gc.GetRowHandleByVisibleIndex(i)
                If gc.IsGroupRowHandle(rowHandle) Then Continue For
                Dim m As clases = gc.GetRow(rowHandle)
                idsIMPRESION.Add(m.idClase)
            Next

            If idsIMPRESION.Count = 0 Then Throw New System.Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")

            ' The ids are queried again so callers get entities from bd, with an IN-style filter
            ' built from the id list.
            Return bd.clases.Where(Function(c) idsIMPRESION.Contains(c.idClase)).ToList
        End If
    End Function

    ''' <summary>
    ''' CommitEditing first pushes a cell still being edited into its entity, so SaveChanges
    ''' includes it. SaveChanges writes every pending change tracked by bd.
    ''' </summary>
    Private Sub Guardar_ItemClick(sender As Object, e As ItemClickEventArgs)
        gc.View.CommitEditing()
        bd.SaveChanges()

    End Sub

End Class
