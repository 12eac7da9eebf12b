Imports bdGarlaVan
Imports System.Data.Entity
Imports GarlaVan.Enumeraciones
Imports System.ComponentModel
Imports DevExpress.Data.Linq
Imports DevExpress.XtraRichEdit.API.Native
Imports System.Net.Mail
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports tsl5.Extensiones
Imports Microsoft.Win32
Imports System.Windows
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraPrinting

Partial Public Class ucAlumnosListaEspera
    Implements tsWPF.IApLineas
    ''' <summary>
    ''' Entity context, assigned only by ObtieneContexto; it stays Nothing until the host calls
    ''' that.
    ''' </summary>
    Dim bd As calnoriaEntities
    Private WithEvents ApLineas As tsWPF.ApLineas
    Public ReadOnly Property Titulo As String Implements tsWPF.IApLineas.Titulo
        Get
            Return "Lista Espera"
        End Get
    End Property
    Private Sub ApLineas_Cargado() Handles ApLineas.Cargado
    End Sub
    ''' <summary>
    ''' When Defecto is set, the row's entry opens whatever cell was clicked. Otherwise only the
    ''' email1 and nombrecompleto columns react, and they are matched case-insensitively through
    ''' ToLower.
    ''' </summary>
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        If Defecto Then
            ' Opens the waiting-list entry of the clicked row (the row has no student).
            Dim idAlumno As Integer = Celda.RowData.Row.idAlumnoListaEspera
            Dim uc As New ucAlumnoListaEspera
            Dim dxw As dxwInicio = DirectCast(Window.GetWindow(Me), dxwInicio)
            AbrirUcCL(uc, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, OtrosParametros:=ApLineas.OtrosParametros, Id:=idAlumno)
        Else
            Select Case Celda.Column.FieldName.ToLower()
                Case "email1"
                    ' An empty cell does nothing. Otherwise the mailto URI is handed to the
                    ' system's default handler, and any failure is swallowed without a message.
                    If Celda.Value Is Nothing Then Exit Select
                    Dim mailto As String = "mailto:" & Celda.Value.ToString
                    Try
                        System.Diagnostics.Process.Start(mailto)
                    Catch
                    End Try
                Case "nombrecompleto"
                    ' DirectCast throws if the row is not an alumnoslistaespera.
                    Dim cl As alumnoslistaespera = DirectCast(Celda.RowData.Row, alumnoslistaespera)
                    Dim uc As New ucAlumnoListaEspera
                    Dim dxw As dxwInicio = DirectCast(Window.GetWindow(Me), dxwInicio)
                    AbrirUcCL(uc, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, OtrosParametros:=ApLineas.OtrosParametros, Id:=cl.idAlumnoListaEspera)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The DataContext argument is ignored because the list is always rebuilt from the database;
    ''' errors are shown in a message box rather than rethrown.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements tsWPF.IApLineas.EstableceDataContext
        Try
            ObtieneAlumnos()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub
    Sub ObtieneAlumnos()
        Dim qry As IQueryable(Of alumnoslistaespera)
        ' SIN_FILTRO keeps every entry, while any other filter type keeps only rows whose
        ' idCentroAcademico is in idCentros. In both branches the three Include calls load the
        ' related entities together with the rows.
        Select Case Comun.TipoFiltrado
            Case TipoFiltroProfesor.SIN_FILTRO
                qry = bd.alumnoslistaespera.OrderBy(Function(a) a.Apellidos).ThenBy(Function(a) a.Nombre).Include("centrosescolares").Include("centrosacademicos").Include("nivelestrinity")
            Case Else
                qry = bd.alumnoslistaespera.Where(Function(a) idCentros.Contains(a.idCentroAcademico)).OrderBy(Function(a) a.Apellidos).ThenBy(Function(a) a.Nombre).Include("centrosescolares").Include("centrosacademicos").Include("nivelestrinity")
        End Select
        ' IsChecked is Nullable(Of Boolean). When it is False, rows with a FechaBaja are dropped.
        ' When it is Nothing, Not Nothing stays Nothing, If treats that as False, and those rows
        ' remain.
        If Not cbIncluirBajas.IsChecked Then qry = qry.Where(Function(x) x.FechaBaja.HasValue = False)

        ' ToList runs the query. ObtieneDataSource later casts gc.DataContext back to this same
        ' list.
        Dim lista As List(Of alumnoslistaespera) = qry.ToList
        DataContext = lista
        gc.DataContext = lista
        gc.ItemsSource = lista
    End Sub
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApLineas.NombreTablaBase
        Get
            Return "alumnoslistaespera"
        End Get
    End Property
    Sub Nuevo() Implements tsWPF.IApLineas.Nuevo
        Dim uc As New ucAlumnoListaEspera
        Dim dxw As dxwInicio = DirectCast(Window.GetWindow(Me), dxwInicio)
        Comun.AbrirUcCL(uc, dxw.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, Nothing, ApLineas.dsc, OtrosParametros:=ApLineas.OtrosParametros)
    End Sub
    Public Function ObtieneRejilla() As tsWPF.tsGridControl Implements tsWPF.IApLineas.ObtieneRejilla
        Return gc
    End Function
    Public Sub EstableceApLin(ApLin As tsWPF.ApLineas) Implements tsWPF.IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub
    ''' <summary>
    ''' Each call builds a new context on the first database of the connection data and replaces bd,
    ''' so later loads and sends use it.
    ''' </summary>
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As Objects.ObjectContext Implements tsWPF.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function
    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.LISTAESPERA", ApLineas.dsc.idUsuario)
    End Function

    Private Sub cbIncluirBajas_Checked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Private Sub cbIncluirBajas_Unchecked(sender As Object, e As RoutedEventArgs)
        EstableceDataContext(DataContext)
    End Sub

    Public Function ObtieneCampoIndice() As String Implements tsWPF.IApLineas.ObtieneCampoIndice
        Return "idAlumnoListaEspera"
    End Function

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Dim alumnos As List(Of alumnoslistaespera) = ObtieneDataSource()
        ' Nothing texts become empty strings. If ObtieneDataSource throws because no rows qualify,
        ' the exception leaves this handler uncaught.
        Comun.EnviaCorreos(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, alumnos, ApLineas.dsc.idUsuario,, "ALUMNOS_LISTA_ESPERA")
    End Sub
    Private Function ObtieneDataSource() As List(Of alumnoslistaespera)
        ' In selection mode only ticked rows count; otherwise every visible data row counts.
        If ApLineas.ContenedorL.btSeleccionar.IsChecked Then
            ' For example, if the list holds ids 4, 7 and 9 and only 7 is ticked, idAlumnos is
            ' {7}.
            Dim idAlumnos As List(Of Integer) = DirectCast(gc.DataContext, List(Of alumnoslistaespera)).Where(Function(a) ApLineas.ElementosSeleccionados.GetIsSelected(a.idAlumnoListaEspera)).Select(Function(a) a.idAlumnoListaEspera).ToList
            If idAlumnos.Count = 0 Then
                Throw New Exception("Marque primero los alumnos que quiere imprimir (Columna Seleccionar)")
            End If
            ' The entries are reloaded from bd with a Contains query rather than taken from the
            ' grid list.
            Return bd.alumnoslistaespera.Where(Function(a) idAlumnos.Contains(a.idAlumnoListaEspera)).ToList
        Else
            Dim idAlumnos As New List(Of Integer)
            ' Group rows are skipped, and rows inside collapsed groups have no visible index. With
            ' two groups and only one expanded showing three rows, five visible indices yield
            ' three ids.
            For r As Integer = 0 To gc.VisibleRowCount - 1
                Dim rh As Integer = gc.GetRowHandleByVisibleIndex(r)
                If Not gc.IsGroupRowHandle(rh) Then
                    Dim cl As alumnoslistaespera = gc.GetRow(rh)
                    idAlumnos.Add(cl.idAlumnoListaEspera)
                End If
            Next
            If idAlumnos.Count = 0 Then Throw New Exception("No hay nada que imprimir. Si el listado está agrupado, debe expandir los grupos que desee imprimir")
            Return bd.alumnoslistaespera.Where(Function(a) idAlumnos.Contains(a.idAlumnoListaEspera)).ToList
        End If
    End Function
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As RoutedEventArgs) Handles RutaDocumentoAdjunto.DefaultButtonClick
        ' Only the chosen path is stored here; the file itself is not read.
        Dim ofd As New OpenFileDialog
        ofd.CheckPathExists = True
        ofd.Filter = "Todos los archivos|*.*"
        ' ShowDialog returns Nullable(Of Boolean), and the If succeeds only when it is True.
        If ofd.ShowDialog Then
            RutaDocumentoAdjunto.EditValue = ofd.FileName
        End If
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim alumnos As List(Of alumnoslistaespera) = ObtieneDataSource()
        ' Uses the same row-gathering rules as email sending, but passes only a subject.
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, alumnos, "ALUMNOS_LISTA_ESPERA")
    End Sub

    ''' <summary>
    ''' Prototype is used only to infer T, so this can give an empty list of an anonymous type.
    ''' </summary>
    Public Function CreateTypedList(Of T)(Prototype As T) As List(Of T)
        Return New List(Of T)
    End Function
End Class
