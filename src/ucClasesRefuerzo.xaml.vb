' Lists reinforcement classes in a grid hosted by a tsWPF.ApLineas container and lets the user
' open, create, attach files to and send messages about them. The host first hands over the
' container through EstableceApLin and calls ObtieneContexto, which creates bd. Only then can
' EstableceDataContext run, because it fills the action combo and calls ObtieneClases, which needs
' both. ObtieneClases queries the classes, applies the date editors and rebuilds two hashtables.
' CustomUnboundColumnData reads those hashtables to fill the student-count and file-name columns.
' The file handlers save through bd and patch htNF so the grid updates without a reload, while
' ApLineas_EjecutarAccion passes the chosen classes to the static senders of ucClaseRefuerzo.
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Grid
Imports System.IO
Imports System.Windows
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors
Imports DevExpress.XtraRichEdit
Imports tsWPF

''' <summary>
''' Implements IApLineas so the generic container can drive it: title, base table, key field,
''' permissions, context, grid and new-record behaviour all come from the members below.
''' </summary>
Public Class ucClasesRefuerzo
    Implements IApLineas

    ''' <summary>
    ''' Maps idClaseRefuerzo to the number of alumnosrefuerzos rows of each loaded class; replaced
    ''' on every ObtieneClases and read by the "numeroalumnos" unbound column.
    ''' </summary>
    Private htA As New Hashtable
    ''' <summary>
    ''' Maps idClaseRefuerzo to the attached file name, holding entries just for classes whose
    ''' idFicheroAnotaciones has a value; the attach and delete handlers edit it so the
    ''' "nombrefichero" column changes without a reload.
    ''' </summary>
    Private htNF As New Hashtable

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Clases de Refuerzo"
        End Get
    End Property


    ''' <summary>
    ''' Set by ObtieneContexto and used for every query, save and send in this control, so it is
    ''' Nothing until the host has called that method.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities

    ''' <summary>
    ''' Declared WithEvents so that assigning it in EstableceApLin hooks the Enlazar, EjecutarAccion
    ''' and Cargado handlers.
    ''' </summary>
    Private WithEvents ApLineas As tsWPF.ApLineas

    ''' <summary>
    ''' Casts the clicked row to clasesrefuerzo, so a row of another type raises
    ''' InvalidCastException, and passes its idClaseRefuerzo as the record to load.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' The clicked row is opened.
        Dim idcr As Integer = CType(Celda.RowData.Row, bdGarlaVan.clasesrefuerzo).idClaseRefuerzo
        Dim ucp As New ucClaseRefuerzo

        ' The containing window must be a dxwInicio; its grupodoc is the document group the new
        ' control is opened in.
        Dim vt As dxwInicio = Window.GetWindow(Me), grxdoc As grDocumentoXtraReports = vt.grupodoc
        Comun.AbrirUcCL(ucp, grxdoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idcr, True)
    End Sub

    ''' <summary>
    ''' The idAccion values added here are the ones ApLineas_EjecutarAccion switches on, so adding
    ''' an action means adding a matching Case there.
    ''' </summary>
    Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Dim lst As New List(Of tsWPF.Accion)

        lst.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "ENVIAR MENSAJES PREDETERMINADOS A PROFESORES Y ALUMNOS Y SMS A ALUMNOS"})
        lst.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "ENVIAR EXCEL DEL REFUERZO AL PROFESOR"})
        lst.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "ENVIAR EXCEL DEL REFUERZO AL PROFESOR (SIN OBJETIVOS)"})
        lst.Add(New tsWPF.Accion With {.idAccion = 7, .Descripcion = "ENVIAR SMS PREDETERMINADO A ALUMNOS"})
        lst.Add(New tsWPF.Accion With {.idAccion = 8, .Descripcion = "ENVIAR CORREO PREDETERMINADO A ALUMNOS"})

        ' The first action is preselected, and the editor is widened so the long descriptions fit.
        ApLineas.ContenedorL.cbAcciones.ItemsSource = lst
        ApLineas.ContenedorL.beAcciones.EditValue = lst.First.idAccion
        ApLineas.ContenedorL.beAcciones.EditWidth = 530

        ' BackGround is passed through so a background load shows no splash screen.
        ObtieneClases(BackGround)
    End Sub

    ''' <summary>
    ''' Chooses one of six queries from Comun.TipoFiltrado and the include-all check box; each
    ''' eager-loads the related tables the grid and hashtables read, and sorts newest first by
    ''' Fecha, then HoraInicio.
    ''' </summary>
    Public Sub ObtieneClases(BackGround As Boolean)
        Try
            Dim bac As Date

            ' An already visible splash is reused and only its text changes.
            If Not BackGround Then
                If Not DXSplashScreen.IsActive Then
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                End If
                DXSplashScreen.SetState("Obteniendo clases de refuerzo, por favor espere ...")
            End If

            ' Cut-off for upcoming classes, taken as the date part of Comun.AhoraMysql(bd), so it
            ' follows the database server's clock rather than the local one.
            bac = Comun.AhoraMysql(bd).Date

            Dim lst As List(Of bdGarlaVan.clasesrefuerzo)

            Select Case Comun.TipoFiltrado
                Case Enumeraciones.TipoFiltroProfesor.SIN_FILTRO

                    ' Checked means every class with no date cut-off; unchecked keeps classes with
                    ' Fecha on or after bac.
                    If cbIncluirTodas.IsChecked Then
                        lst = bd.clasesrefuerzo.Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    Else
                        lst = bd.clasesrefuerzo.Where(Function(c) c.Fecha >= bac).Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    End If
                ' Restricts to classes whose idProfesor equals Comun.idProfesor.
                Case Enumeraciones.TipoFiltroProfesor.FILTRAR_POR_SUS_CLASES
                    If cbIncluirTodas.IsChecked Then
                        lst = bd.clasesrefuerzo.Where(Function(c) c.idProfesor = Comun.idProfesor).Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    Else
                        lst = bd.clasesrefuerzo.Where(Function(c) c.Fecha >= bac AndAlso c.idProfesor = Comun.idProfesor).Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    End If
                ' Every other filter type shows classes at any centre in Comun.idCentros plus
                ' those taught by Comun.idProfesor; the Or inside the query becomes a SQL OR.
                Case Else
                    If cbIncluirTodas.IsChecked Then
                        lst = bd.clasesrefuerzo.Where(Function(c) Comun.idCentros.Contains(c.idCentroAcademico) Or (c.idProfesor = Comun.idProfesor)).Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    Else
                        lst = bd.clasesrefuerzo.Where(Function(c) c.Fecha >= bac AndAlso (Comun.idCentros.Contains(c.idCentroAcademico) Or (c.idProfesor = Comun.idProfesor))).Include("gruporefuerzo").Include("enumeraciones").Include("alumnosrefuerzos.alumnos").Include("profesores").Include("centrosacademicos").Include("aulas").Include("libros").OrderByDescending(Function(c) c.Fecha).ThenByDescending(Function(c) c.HoraInicio).ToList
                    End If
            End Select
            ' The date editors are applied in memory after the query, and both bounds are
            ' inclusive. With the box unchecked, an initial date before bac changes nothing
            ' because those rows were never fetched.
            If TeFechaFinal.EditValue IsNot Nothing Then
                Dim fh As Date = CDate(TeFechaFinal.EditValue).Date

                lst = lst.Where(Function(x) x.Fecha <= fh).ToList
            End If

            If teFechaInicial.EditValue IsNot Nothing Then
                Dim fh As Date = CDate(teFechaInicial.EditValue).Date

                lst = lst.Where(Function(x) x.Fecha >= fh).ToList
            End If

            ' Hashtable.Add throws on a repeated key, which the Catch below would report as an
            ' error.
            htA = New Hashtable

            For Each g In lst
                ' Counted from the eager-loaded collection, so no extra query per class.
                Dim nHa As Integer = g.alumnosrefuerzos.Count

                htA.Add(g.idClaseRefuerzo, nHa)
            Next

            htNF = New Hashtable

            ' Classes without a file get no entry; the Hashtable indexer then returns Nothing and
            ' the cell stays blank.
            For Each clasesrefuerzo In lst.Where(Function(X) X.idFicheroAnotaciones.HasValue)
                htNF.Add(clasesrefuerzo.idClaseRefuerzo, clasesrefuerzo.ficheros.NombreFichero)
            Next


            ' The control's DataContext and the grid's ItemsSource get the same list:
            ' ObtieneDataSource reads it through gc.DataContext and ObtieneClasesSeleccionadas
            ' through gc.ItemsSource.
            DataContext = lst
            gc.ItemsSource = lst
        Catch ex As Exception
            ' Closes the splash before the error box so the message is not hidden; Finally closes
            ' it again if still shown.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message(), "Error")
        Finally
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Any change to either date editor reloads from the database with a splash.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        ObtieneClases(False)
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        ObtieneClases(False)
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "clasesrefuerzo"
        End Get

    End Property

    ''' <summary>
    ''' Opens ucClaseRefuerzo like Enlazar but passes Nothing as the record, so no existing class is
    ''' loaded.
    ''' </summary>
    Sub Nuevo() Implements IApLineas.Nuevo

        Dim ucp As New ucClaseRefuerzo
        Dim vt As dxwInicio = Window.GetWindow(Me), grxdoc As grDocumentoXtraReports = vt.grupodoc
        Comun.AbrirUcCL(ucp, grxdoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    ''' <summary>
    ''' Opens a new context on the first database of the connection data and keeps it in bd, which
    ''' ObtieneClases, ObtienePermisos and the action handlers depend on.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Function ObtienePermisos() As tsWPF.Permisos Implements IApLineas.ObtienePermisos
        ' Permissions are looked up under the key "AP.CLASESREFUERZO" for the current user's id.
        Return Comun.ObtienePermisos(bd, "AP.CLASESREFUERZO", ApLineas.dsc.idUsuario)
    End Function

    ''' <summary>
    ''' Fills the unbound columns from htA and htNF by row id; the field name is lowercased, so
    ''' column casing does not matter.
    ''' </summary>
    Private Sub gc_CustomUnboundColumnData(sender As Object, e As GridColumnDataEventArgs) Handles gc.CustomUnboundColumnData

        If e.IsGetData Then
            Select Case e.Column.FieldName.ToLower
                Case "numeroalumnos"
                    Try
                        ' A present Integer? is boxed as a plain Integer, so it matches the
                        ' Integer keys stored in ObtieneClases.
                        Dim idcr As Integer? = e.GetListSourceFieldValue("idClaseRefuerzo")
                        If idcr.HasValue Then
                            e.Value = htA(idcr)
                        End If

                    Catch ex As Exception
                        ' Any lookup failure shows 0 students rather than breaking the grid; the
                        ' name column falls back to "" the same way.
                        e.Value = 0
                        Debug.WriteLine(ex.Message)
                    End Try
                Case "nombrefichero"
                    Try
                        Dim idcr As Integer? = e.GetListSourceFieldValue("idClaseRefuerzo")
                        If idcr.HasValue Then
                            e.Value = htNF(idcr)
                        End If

                    Catch ex As Exception
                        e.Value = ""
                        Debug.WriteLine(ex.Message)
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Opens the stored annotation file of the focused class through Comun.IniciaFichero; nothing
    ''' happens when the class has no file bytes.
    ''' </summary>
    Private Sub VerDocumentoAnotaciones(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try

            Dim cl As bdGarlaVan.clasesrefuerzo
            ' On the new-item row the row object is read before committing the edit; otherwise the
            ' edit is committed first and the focused row is read afterwards.
            If gc.View.FocusedRowHandle = GridControl.NewItemRowHandle Then
                cl = gc.GetRow(GridControl.NewItemRowHandle)
                gc.View.CommitEditing(True, False)
            Else
                gc.View.CommitEditing(True, False)
                cl = gc.GetFocusedRow()
            End If

            If cl IsNot Nothing AndAlso cl.ficheros IsNot Nothing AndAlso cl.ficheros.Fichero IsNot Nothing Then
                Comun.IniciaFichero(cl.ficheros.Fichero, cl.ficheros.NombreFichero)

            End If

        Catch ex As Exception
            DXMessageBox.Show(ex.Message(), "Error")

        End Try
    End Sub


    ''' <summary>
    ''' After a Yes confirmation, deletes the class's file record, unlinks it, saves, and blanks the
    ''' name in htNF so the refreshed row shows no file.
    ''' </summary>
    Private Sub CancelarDocumentoAnotaciones(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim clref As bdGarlaVan.clasesrefuerzo = Nothing, fic As bdGarlaVan.ficheros = Nothing
        Try

            clref = CType(gc.GetFocusedRow(), bdGarlaVan.clasesrefuerzo)


            If clref IsNot Nothing AndAlso clref.ficheros IsNot Nothing AndAlso clref.ficheros.Fichero IsNot Nothing Then
                If DXMessageBox.Show("¿Desea Eliminar el documento asociado?", "Atención", MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then
                    Return

                End If
                ' Keeps a reference so the Catch can restore the record if saving fails.
                fic = clref.ficheros
                bd.ficheros.DeleteObject(clref.ficheros)
                clref.ficheros = Nothing
                bd.SaveChanges()
                htNF(clref.idClaseRefuerzo) = ""
                gc.View.CommitEditing()
                gc.RefreshRow(gc.View.FocusedRowHandle)


            End If

        Catch ex As Exception
            ' A file left in the Deleted state would be deleted by the next SaveChanges on bd, so
            ' a failed save sets it back to Unchanged and relinks it to the class.
            Dim ose As System.Data.Objects.ObjectStateEntry = Nothing
            If fic IsNot Nothing AndAlso bd.ObjectStateManager.TryGetObjectStateEntry(fic, ose) AndAlso ose.State = System.Data.EntityState.Deleted Then
                bd.ObjectStateManager.ChangeObjectState(fic, System.Data.EntityState.Unchanged)
                clref.ficheros = fic
            End If
            DXMessageBox.Show(ex.Message(), "Error")
        End Try
    End Sub


    ''' <summary>
    ''' Lets the user pick a file and stores it on the focused class, either creating a new file
    ''' record or overwriting the existing one's name, bytes and Fecha.
    ''' </summary>
    Private Sub Examinarexpediente(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btFicheroAnotaciones.DefaultButtonClick
        Dim cls As bdGarlaVan.clasesrefuerzo = Nothing, fch As bdGarlaVan.ficheros = Nothing
        Try
            If gc.View.FocusedRowHandle = GridControl.NewItemRowHandle Then

                cls = gc.GetRow(GridControl.NewItemRowHandle)
                gc.View.CommitEditing(True, False)
            Else
                gc.View.CommitEditing(True, False)
                cls = gc.GetFocusedRow()

            End If

            Dim dlg As New Microsoft.Win32.OpenFileDialog
            ' ShowDialog returns Boolean?; a Nothing or False result skips the whole update.
            If cls IsNot Nothing AndAlso dlg.ShowDialog Then
                If cls.ficheros Is Nothing Then
                    'Guardamos un fichero nuevo

                    'Enumeraciones
                    Dim idc = (From x In bd.enumeraciones Where x.Codigo = "TIPFIC.ANOREF").First.idEnumeracion

                    fch = New bdGarlaVan.ficheros
                    fch.idTipo = idc
                    cls.ficheros = fch
                Else
                    fch = cls.ficheros

                End If
                fch.NombreFichero = Path.GetFileName(dlg.FileName)
                ' The whole file is read into memory and stored as the record's bytes.
                Dim con As Byte() = File.ReadAllBytes(dlg.FileName)
                fch.Fichero = con
                fch.Fecha = Now()
                bd.SaveChanges()

                ' A class that had no file when loaded has no htNF entry, so one is added here.
                If htNF.ContainsKey(cls.idClaseRefuerzo) Then
                    htNF(cls.idClaseRefuerzo) = fch.NombreFichero
                Else
                    htNF.Add(cls.idClaseRefuerzo, fch.NombreFichero)

                End If

                gc.View.CommitEditing()
                gc.RefreshRow(gc.View.FocusedRowHandle)

            End If


        Catch ex As Exception
            DXMessageBox.Show(ex.Message(), "Error")
            Try
                Dim ose As System.Data.Objects.ObjectStateEntry = Nothing
                If fch IsNot Nothing AndAlso bd.ObjectStateManager.TryGetObjectStateEntry(fch, ose) Then
                    If ose.State = System.Data.EntityState.Added Then
                        cls.ficheros = Nothing
                        bd.DeleteObject(fch)
                    Else
                        bd.Refresh(System.Data.Objects.RefreshMode.StoreWins, fch)
                    End If
                End If
            Catch
            End Try
        End Try
    End Sub


    Public Sub New()


        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' The view's Tag carries a command that calls Seleccionar; its parameter must be an
        ' EditGridCellData or the call fails.
        gc.View.Tag = New DelegateCommand(Of Object)(AddressOf Seleccionar)
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Only the "profesor" column reacts, opening ucProfesor for the row's idProfesor; clicks on
    ''' other columns do nothing.
    ''' </summary>
    Private Sub Seleccionar(Celda As EditGridCellData)
        Dim columnName As String = Celda.Column.FieldName.ToLower()
        Select Case columnName
            Case "profesor"
                Dim ucp As New ucProfesor
                Dim cla As bdGarlaVan.clasesrefuerzo = Celda.RowData.Row
                Dim vt As dxwInicio = Window.GetWindow(Me), grxdoc As grDocumentoXtraReports = vt.grupodoc
                Comun.AbrirUcCL(ucp, grxdoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, cla.idProfesor, True)

        End Select


    End Sub

    Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idClaseRefuerzo"
    End Function

    ''' <summary>
    ''' Returns the classes to work on, re-read from bd. They are either the rows ticked in the
    ''' selection column or every visible data row.
    ''' </summary>
    Private Function ObtieneDataSource() As List(Of bdGarlaVan.clasesrefuerzo)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            'Si está marcada columna selccionar, se devuelve la de esa columna
            Dim lista As List(Of bdGarlaVan.clasesrefuerzo) = CType(gc.DataContext, List(Of bdGarlaVan.clasesrefuerzo))
            ' The ticked rows are read from the loaded list, but only their ids are kept; the
            ' return re-queries those ids so the result comes straight from the database.
            Dim lst As List(Of bdGarlaVan.clasesrefuerzo) = lista.ToList().Where(Function(c) ApLineas.ElementosSeleccionados.GetIsSelected(c.idClaseRefuerzo)).ToList()
            If lst.Count = 0 Then
                Throw New Exception("Marque primero las clases (Columna Seleccionar)")

            End If


            Dim ids As List(Of Integer) = lst.Select(Function(c) c.idClaseRefuerzo).ToList()
            Return bd.clasesrefuerzo.Where(Function(c) ids.Contains(c.idClaseRefuerzo)).ToList()

        Else
            ' Si no está marcada columna seleccionar, se devuelve directamente 
            Dim indices As New List(Of Integer)
            ' Walks visible rows and skips group headers; rows inside collapsed groups are not
            ' visible, which is why the message below mentions expanding groups.
            For i As Integer = 0 To gc.VisibleRowCount - 1
                Dim r As Integer = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(r) Then

                    Dim cl As bdGarlaVan.clasesrefuerzo = gc.GetRow(r)
                    indices.Add(cl.idClaseRefuerzo)
                End If
            Next


            If indices.Count = 0 Then
                Throw New Exception("No hay nada seleccionado. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If

            Return bd.clasesrefuerzo.Where(Function(c) indices.Contains(c.idClaseRefuerzo)).ToList()

        End If

    End Function


    ''' <summary>
    ''' Toggling the include-all box rebuilds the action list and reloads the classes with the new
    ''' date rule.
    ''' </summary>
    Private Sub cbIncluirTodas_Cambiado(sender As Object, e As Windows.RoutedEventArgs)
        Dim DtC As Object = DataContext
        EstableceDataContext(DtC)
        DataContext = DtC
    End Sub

    ''' <summary>
    ''' Every action gets its classes from ObtieneClasesSeleccionadas and sends nothing if any of
    ''' them is dated before today by the local clock. For example, with three classes selected and
    ''' one from yesterday, no message goes out.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1 'Enviar mensajes y SMS a alumnos y profesores

                    ' Each sender returns how many messages it sent, and these are summed per kind
                    ' for the final report.
                    Dim lst = ObtieneClasesSeleccionadas(), NumeroMensajesProfesores As Integer = 0, NumeroCorreosAlumnos As Integer = 0, NumeroMensajesAlumnos As Integer = 0
                    Dim fhDesde = Now().Date

                    If lst.Any(Function(x) x.Fecha < fhDesde) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState($"Enviado Mensajes y SMS ...")

                    For Each rf In lst
                        ' Passes False for the flag that the code below sets to True only for
                        ' action 5.
                        NumeroMensajesProfesores += ucClaseRefuerzo.EnviaExcelAProfesor(bd, rf, False, False)


                        NumeroCorreosAlumnos += ucClaseRefuerzo.EnviaCorreosRefuerzoAAlumnos(bd, rf, False)
                        NumeroMensajesAlumnos += ucClaseRefuerzo.EnviaMensajesRefuerzoAAlumnos(bd, rf, False)
                    Next

                    DXSplashScreen.Close()
                    DXMessageBox.Show($"Se han enviado {NumeroCorreosAlumnos.ToString} correos y {NumeroMensajesAlumnos.ToString} SMS a Alumnos y {NumeroMensajesProfesores.ToString()} correos as profesores.", "Atención")

                ' Actions 5 and 6 share this code and differ only in the flag passed per class.
                Case 5, 6 'ENVIA EXCEL AL PROFESOR
                    Dim lst = ObtieneClasesSeleccionadas()
                    Dim fhDesde = Now().Date

                    If lst.Any(Function(x) x.Fecha < fhDesde) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    If lst.Any(Function(x) x.Fecha < Now().Date) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If
                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState($"Enviado Mensajes ")
                    Dim NumeroCorreosProfesor As Integer = 0
                    For Each rf In lst
                        ' Objectives are included only for action 5; the count is shown once below.
                        NumeroCorreosProfesor += ucClaseRefuerzo.EnviaExcelAProfesor(bd, rf, idAccion = 5, False)
                    Next

                    DXSplashScreen.Close()
                    DXMessageBox.Show($"Se han enviado {NumeroCorreosProfesor.ToString} correos as profesores.", "Atención")

                ' Sends only the students' SMS for each class.
                Case 7 'Enviar mensaje predeterminado a alumnos
                    Dim lst = ObtieneClasesSeleccionadas(), NumeroMensajesAlumnos As Integer = 0
                    Dim fhDesde = Now().Date

                    If lst.Any(Function(x) x.Fecha < fhDesde) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    If lst.Any(Function(x) x.Fecha < Now().Date) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState($"Enviado Mensajes ")

                    For Each rf In lst
                        NumeroMensajesAlumnos += ucClaseRefuerzo.EnviaMensajesRefuerzoAAlumnos(bd, rf, False)
                    Next

                    DXSplashScreen.Close()
                    DXMessageBox.Show($"Se han enviado {NumeroMensajesAlumnos.ToString} SMS a Alumnos.", "Atención")
                ' Sends only the students' emails for each class, reusing the same counter name.
                Case 8 'Enviar mensaje predeterminado a alumnos
                    Dim lst = ObtieneClasesSeleccionadas(), NumeroMensajesAlumnos As Integer = 0
                    Dim fhDesde = Now().Date

                    If lst.Any(Function(x) x.Fecha < fhDesde) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    If lst.Any(Function(x) x.Fecha < Now().Date) Then
                        DXMessageBox.Show("No se puede enviar mensajes de clases cuya fecha de preparación ya ha pasado", "Atención")
                        Exit Sub
                    End If

                    DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                    DXSplashScreen.SetState($"Enviado Mensajes ")

                    For Each rf In lst
                        ' This total adds up the email counts for each class.
                        NumeroMensajesAlumnos += ucClaseRefuerzo.EnviaCorreosRefuerzoAAlumnos(bd, rf, False)
                    Next

                    DXSplashScreen.Close()
                    DXMessageBox.Show($"Se han enviado {NumeroMensajesAlumnos.ToString} correos a Alumnos.", "Atención")

            End Select
        Catch apl As Exception
            ' A failure mid-loop closes the splash and shows the error; messages already sent stay
            ' sent and no totals are shown.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(apl.Message(), "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Differs from ObtieneDataSource: ticked rows come straight from the in-memory ItemsSource
    ''' without a new query, and with no ticks mode just the grid's current item is returned.
    ''' </summary>
    Private Function ObtieneClasesSeleccionadas() As List(Of bdGarlaVan.clasesrefuerzo)
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then

            'Si está marcada columna selccionar, se devuelve la de esa columna
            Dim lista = CType(gc.ItemsSource, List(Of bdGarlaVan.clasesrefuerzo))
            Dim lst As List(Of bdGarlaVan.clasesrefuerzo) = lista.Where(Function(c) ApLineas.ElementosSeleccionados.GetIsSelected(c.idClaseRefuerzo)).ToList()
            If lst.Count = 0 Then
                Throw New Exception("Marque primero las clases (Columna Seleccionar)")
            End If
            Return lst

        Else
            Dim bb = CType(gc.CurrentItem, bdGarlaVan.clasesrefuerzo)
            Dim lst As New List(Of bdGarlaVan.clasesrefuerzo)
            lst.Add(bb)
            Return lst
        End If
    End Function

    ''' <summary>
    ''' Once the host signals it has loaded, the file column is made editable so its button can be
    ''' used.
    ''' </summary>
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
        gcFichero.AllowEditing = DevExpress.Utils.DefaultBoolean.True
        gcFichero.ReadOnly = False
    End Sub
End Class
