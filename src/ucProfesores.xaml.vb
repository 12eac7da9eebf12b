' Shows teachers in a grid alongside a scheduler of their agenda, and plugs into the tsWPF
' ApLineas host through IApLineas. The host must call EstableceApLin and ObtieneContexto, which
' set ApLineas and bd, before EstableceDataContext, because that method reads both to fill the
' grid, the template list and the scheduler. Clicking a row or calling Nuevo opens ucProfesor in
' the host window's document group, either with the teacher's id or with Nothing. Printing finds
' the chosen template and builds the teacher list either from rows marked in the Seleccionar
' column or from every visible grid row.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports tsWPF
Imports bd = bdGarlaVan.Utilidades
''' <summary>
''' Lógica de interacción para ucProfesores.xaml
''' </summary>
Public Class ucProfesores
    Inherits UserControl
    Implements IApLineas
    ''' <summary>
    ''' Replaced by a new list on every reload in EstableceDataContext, and the scheduler's
    ''' appointment storage is then bound to the new instance.
    ''' </summary>
    Dim RegistrosAgenda As New BindingList(Of CustomEvent)

    ''' <summary>
    ''' Assigned only in ObtieneContexto, and every query in this control reads from it.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities
    Private WithEvents ApLineas As tsWPF.ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Profesores"
        End Get
    End Property

    ''' <summary>
    ''' The row is cast to profesores and its idProfesor is passed to AbrirUcCL so the editor opens
    ''' that record, whereas Nuevo passes Nothing.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Opens the clicked row.
        Dim idProf As Integer = CType(Celda.RowData.Row, bdGarlaVan.profesores).idProfesor
        Dim uc = New ucProfesor()
        ' CType throws if the hosting window is not a dxwInicio.
        Dim vtn = CType(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, vtn.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idProf, True)

    End Sub
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            Dim dc As List(Of bdGarlaVan.profesores)
            ' IsChecked is a nullable Boolean, so both the unchecked and the indeterminate state
            ' take the Else branch and hide teachers that have a FechaBaja.
            If Me.cbIncluirBajas.IsChecked Then
                dc = (From a As bdGarlaVan.profesores In bd.profesores
                      Order By a.Nombre, a.Apellidos).ToList()
            Else
                dc = (From a As bdGarlaVan.profesores In bd.profesores
                      Where a.FechaBaja = Nothing
                      Order By a.Nombre, a.Apellidos).ToList()
            End If
            ' Offers only templates with the code that ApLineas_ImprimirPlantilla prints, and
            ' preselects the first one when any exist.
            Dim ListaPlantillas = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-PROFESORES"}, False)
            ApLineas.ContenedorL.cbPlantillaAImprimir.ItemsSource = ListaPlantillas
            If ListaPlantillas.Count > 0 Then
                ApLineas.ContenedorL.bePlantilla.EditValue = ListaPlantillas.First().idPlantilla
            End If

            RegistrosAgenda = New BindingList(Of CustomEvent)()

            ' Scheduler resources always come from active teachers only, whatever the check box
            ' says.
            Dim Lista2 = (From x As bdGarlaVan.profesores In bd.profesores
                          Where x.FechaBaja Is Nothing).ToList()

            AgendaAcademia.ObtieneAgendaProfesor(bd, Nothing,
                                  RegistrosAgenda,
                                  schctrl,
                                  Nothing, Nothing)
            schctrl.Storage.AppointmentStorage.DataSource = RegistrosAgenda
            Dim rec As List(Of w(Of String)) = (From x As bdGarlaVan.profesores In Lista2
                                                 Select New w(Of String)(x.NombreCompleto)).ToList()
            ' Adds one extra resource after the names, so three active teachers give four
            ' resources.
            rec.Add(New w(Of String)("** SIN DEFINIR **"))
            schctrl.Storage.ResourceStorage.DataSource = rec
            ' DataContext is ByRef, so when the check box handlers pass the control's DataContext
            ' property, VB copies the new list back into that property.
            DataContext = dc
            Me.gc.ItemsSource = dc
        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so a failure partway through
            ' leaves some of the earlier assignments already in place.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "profesores"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim uc = New ucProfesor()
        Dim vtn = CType(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, vtn.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return Me.gc
    End Function

    Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin

    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) _
        As System.Data.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Uses the first database in the connection data and replaces any context held before.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.PROFESORES", ApLineas.dsc.idUsuario)
        ' Deleting is always turned off, whatever the stored permissions allow.
        p.Eliminar = False
        Return p
    End Function


    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        ' Both check box handlers simply reload the whole control.
        EstableceDataContext(DataContext)
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "idProfesor"
    End Function

    Private Sub ApLineas_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs,
                                           idPlantilla As Integer) Handles ApLineas.ImprimirPlantilla
        Dim ConsultaPlantillas = bd.plantillas
        ' OverwriteChanges makes the template query take database values over entities already
        ' cached in the context.
        ConsultaPlantillas.MergeOption = System.Data.Objects.MergeOption.OverwriteChanges
        Dim Plantilla = (From x In ConsultaPlantillas
                         Where x.idPlantilla = idPlantilla).First()
        Dim CodigoPlantilla = Plantilla.enumeraciones.Codigo
        Dim ListadoProfesores = ObtieneDataSource()
        ' Any other template code prints nothing, but ObtieneDataSource has already run by then
        ' and may already have thrown.
        Select Case CodigoPlantilla
            Case "GRUPLA.AV-PROFESORES"
                Informes.ImprimeInforme(Plantilla, ListadoProfesores)
        End Select
    End Sub

    Private Function ObtieneDataSource() As List(Of bdGarlaVan.profesores)
        ' There are two modes: rows marked in the Seleccionar column when btSeleccionar is on,
        ' otherwise every visible grid row.
        If Me.ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            Dim ListaDevuelta = CType(gc.DataContext, List(Of bdGarlaVan.profesores))
            ' The error fires when no row of the grid list is marked.
            If Not ListaDevuelta.Any(Function(c) ApLineas.ElementosSeleccionados.GetIsSelected(c.idProfesor)) Then
                Throw New Exception("Marque primero los profesores que quiere imprimir (Columna Seleccionar)")
            End If
            Dim listaId = (From c As bdGarlaVan.profesores In ListaDevuelta.ToList()
                  Where ApLineas.ElementosSeleccionados.GetIsSelected(c.idProfesor)
                           Select c.idProfesor).ToList()
            ' Reloads the teachers from bd by id, so the result follows the query's order and not
            ' the grid's sort.
            Dim ds As List(Of bdGarlaVan.profesores) = (From a In bd.profesores
                                                         Where listaId.Contains(a.idProfesor)
                                                         ).ToList()
            Return ds
        Else
            Dim listaId = New List(Of Integer)
            Dim alumno As bdGarlaVan.profesores
            Dim rh As Integer
            ' Visible indexes include group rows, which are skipped, and exclude rows inside
            ' collapsed groups, so a fully collapsed grid leaves listaId empty.
            For i = 0 To gc.VisibleRowCount - 1
                rh = gc.GetRowHandleByVisibleIndex(i)
                If Not gc.IsGroupRowHandle(rh) Then
                    alumno = CType(gc.GetRow(rh), bdGarlaVan.profesores)
                    listaId.Add(alumno.idProfesor)
                End If
            Next
            If listaId.Count = 0 Then
                Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            End If
            Dim ds As List(Of bdGarlaVan.profesores) = (From a In bd.profesores
                                                         Where listaId.Contains(a.idProfesor)
                                                         ).ToList()
            Return ds


        End If
    End Function

    Private Sub schctrl_AllowAppointmentDrag(sender As Object, e As DevExpress.XtraScheduler.AppointmentOperationEventArgs) Handles schctrl.AllowAppointmentDrag
        ' Dragging appointments is always refused.
        e.Allow = False
    End Sub

    Private Sub schctrl_EditAppointmentFormShowing(sender As Object, e As DevExpress.Xpf.Scheduler.EditAppointmentFormEventArgs)
        ' Only appointments that already have an Id get ucRegistroAgenda, while new ones keep the
        ' scheduler's default form.
        If e.Appointment.Id IsNot Nothing Then
            e.Form = New ucRegistroAgenda(schctrl, e.Appointment, Nothing)
        End If
    End Sub
End Class
