' Edits one unit rating of a class inside the tsWPF ApCabLin framework. The framework hands over
' its ApCabLin object, and ObtieneContexto opens the entity context bd that every later query and
' permission check uses, so it must run before them. ObtieneDataContext then loads or creates the
' rating and fills the grid with one grade row per active, non-reinforcement student and per
' objective of the chosen unit. When the unit is changed, CampoActualizado rebuilds those rows.
' The same grade rows supply the student lists for the email and message buttons.
Imports bdGarlaVan
Imports System.Data.Objects.DataClasses
Imports System.Data.Objects.SqlClient
Imports DevExpress.Mvvm.Native
Imports System.Windows
Imports DevExpress.Office.History
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports tsl5
Imports tsl5.Extensiones

Public Class ucCalificacionUnidad
    Implements tsWPF.IApCabLin

    ''' <summary>
    ''' Entity context shared by every query, deletion and permission check in the control; it stays
    ''' Nothing until ObtieneContexto runs.
    ''' </summary>
    Dim bd As bdGarlaVan.calnoriaEntities

#Region " Interface IApCabLin "

    ''' <summary>
    ''' Set by EstableceApCabLin; its DataContext holds the current calificacionesporunidad that
    ''' every handler below casts and reads.
    ''' </summary>
    Private WithEvents apCL As tsWPF.ApCabLin
    Public ReadOnly Property Titulo As String Implements tsWPF.IApCabLin.Titulo
        Get
            Return "Unit Rating"
        End Get
    End Property
    Public ReadOnly Property CampoIndice As String Implements tsWPF.IApCabLin.CampoIndice
        Get
            Return "idCalificacion"
        End Get
    End Property
    Public ReadOnly Property NombreTablaBase As String Implements tsWPF.IApCabLin.NombreTablaBase
        Get
            Return "calificacionesporunidad"
        End Get
    End Property
    Public Sub EstableceApCabLin(ApCabLin As tsWPF.ApCabLin) Implements tsWPF.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub
    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements tsWPF.IApCabLin.ObtieneContexto
        ' Only the first database listed in the connection data is opened.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function
    Public Function ObtienePermisos() As tsWPF.Permisos Implements tsWPF.IApCabLin.ObtienePermisos
        Dim permisos = Comun.ObtienePermisos(bd, "AP.CALIFICACIONUNIDAD", apCL.dsc.idUsuario)

        ' Deletion is switched off whatever the stored permissions grant, so a rating can be added
        ' or edited here but not removed.
        permisos.Eliminar = False

        Return permisos
    End Function

    Public Function ObtieneTituloPestaña() As String Implements tsWPF.IApCabLin.ObtieneTituloPestaña
        Dim ag As calificacionesporunidad = apCL.DataContext

        ' Reads Fecha.Value, so the rating must already have a date; new records get one when the
        ' state changes to Añadiendo.
        Return ag.clases.Descripcion & " " & ag.Fecha.Value.ToShortDateString
    End Function

    Private Sub apCL_CampoActualizado(sender As Object, e As Windows.Data.DataTransferEventArgs) Handles apCL.CampoActualizado
        Try
            ' The field name is read late-bound from the PropiedadesTS of the sender's parent;
            ' editors without one are ignored.
            Dim ps As tsWPF.PropiedadesTS = sender.parent.propiedadests
            If ps IsNot Nothing Then
                Dim agd As calificacionesporunidad = apCL.DataContext
                Select Case ps.NombreCampo.ToLower
                    Case "idunidad"
                        ' Deleting from the last index down keeps the remaining indices valid
                        ' while each deleted row leaves the collection.
                        If agd.calificacionesobjetivosporalumno.Count > 0 Then
                            For n = agd.calificacionesobjetivosporalumno.Count - 1 To 0 Step -1
                                bd.calificacionesobjetivosporalumno.DeleteObject(agd.calificacionesobjetivosporalumno(n))
                            Next
                        End If
                        ' Same student filter as ObtieneDataContext: still enrolled (no FechaBaja)
                        ' and not attending as reinforcement.
                        Dim alumnos = (From ac In bd.alumnosclases
                                      Where ac.idClase = agd.idClase And ac.FechaBaja Is Nothing And ac.ComoRefuerzo = False).ToList
                        ' The objectives are read by the new idUnidad: the unidades navigation is
                        ' not set on a new record and still the old unit on a stored one.
                        Dim objetivos = bd.objetivosunidades.Where(Function(x) x.idUnidad = agd.idUnidad).OrderBy(Function(x) x.Orden).ToList
                        ' No duplicate check is needed because the collection was just emptied;
                        ' for example, 12 students and 5 objectives add 60 rows.
                        For Each ac In alumnos
                            For Each ou In objetivos
                                Dim nl As New calificacionesobjetivosporalumno() With {.alumnos = ac.alumnos, .idObjetivo = ou.idObjetivoUnidad}
                                agd.calificacionesobjetivosporalumno.Add(nl)
                            Next
                        Next
                        gcNotas.ExpandAllGroups()
                        ' The grid is bound to the same collection, so a refresh is enough to show
                        ' the rebuilt rows.
                        gcNotas.RefreshData()
                End Select
            End If
        Catch ex As Exception
            ' Any failure during the rebuild is shown to the user rather than passed back to the
            ' framework.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_Cargado() Handles apCL.Cargado
        ' The message and email tabs are hidden unless the user holds the Otros right of the
        ' matching permission code.
        If Not Comun.ObtienePermisos(bd, "ENVIOS.MENSAJES", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosMensaje, True)
        End If
        If Not Comun.ObtienePermisos(bd, "ENVIOS.CORREOS", apCL.dsc.idUsuario).Otros Then
            tcPestañas.HideTabItem(tiEnviosCorreos, True)
        End If
    End Sub
    ''' <summary>
    ''' A click on the student name cell opens that student's own record as a new document.
    ''' </summary>
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Select Case Celda.Column.FieldName.ToLower
            Case "alumnos.nombrecompletomayusculas"
                ' The clicked row is used.
                Dim idAlumno = DirectCast(Celda.RowData.Row, bdGarlaVan.calificacionesobjetivosporalumno).idAlumno
                Dim uc As New ucAlumno
                ' The cast assumes the control is hosted in a dxwInicio window and throws in any
                ' other window.
                Dim v = DirectCast(Window.GetWindow(Me), dxwInicio)
                Comun.AbrirUcCL(uc, v.grupodoc, Nothing, apCL.dcfg, apCL.dcn, Nothing, apCL.dsc, apCL.OtrosParametros, idAlumno, True)

        End Select
    End Sub
    Private Sub apCL_EstadoCambiado(EstadoAnterior As tsWPF.EstadosCablin, EstadoNuevo As tsWPF.EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case tsWPF.EstadosCablin.Añadiendo
                Dim agd As calificacionesporunidad = apCL.DataContext
                ' New ratings are dated with the time Comun.AhoraMysql gets through the context,
                ' not with the local clock.
                agd.Fecha = Comun.AhoraMysql(bd)
            Case tsWPF.EstadosCablin.Editando
        End Select
    End Sub
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
    End Sub
    Private Sub apCL_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ErrorValidacion As tsWPF.ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim ps As tsWPF.PropiedadesTS = sender.parent.propiedadests
        If ps IsNot Nothing Then
            Dim agd As calificacionesporunidad = apCL.DataContext
            Select Case ps.NombreCampo.ToLower
                Case "idunidad"
            End Select
        End If
    End Sub

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        Dim agd As calificacionesporunidad = apCL.DataContext

        ' The grade rows hold one entry per student and objective; each student is mailed once.
        Dim alumnos = (From x In agd.calificacionesobjetivosporalumno Select alumno = x.alumnos Distinct).ToList
        ' Null text boxes become empty strings before they are passed on, and the rating id goes
        ' with the "CALIFICACION_UNIDAD" code.
        Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio,
                            cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio,
                            alumnos, apCL.dsc.idUsuario, Nothing, "CALIFICACION_UNIDAD", agd.idCalificacion, True)
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        Dim agd As calificacionesporunidad = apCL.DataContext

        ' Same list as for emails: each student once.
        Dim alumnos = (From x In agd.calificacionesobjetivosporalumno Select alumno = x.alumnos Distinct).ToList
        ' Only the subject box is sent as the message text.
        Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio,
                           alumnos, "CALIFICACION_UNIDAD", agd.idCalificacion, True)
    End Sub


#End Region

    ''' <summary>
    ''' Reads the class of the current DataContext, so it must be called after ObtieneDataContext.
    ''' </summary>
    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements tsWPF.IApCabLin.EstableceOrigenDatosAuxiliares
        Dim agd As calificacionesporunidad = apCL.DataContext
        Dim age As clases = agd.clases

        ' These two queries are left unexecuted and run when the combos read them.
        cbPlantilla.ItemsSource = (From p In bd.plantillas Where p.enumeraciones.Codigo = "GRUPLA.ALUMNOS")
        cbNota.ItemsSource = (From en In bd.enumeraciones Where en.gruposenumeraciones.Grupo = "CALIFICACIONES")

        ' Only units that have objectives are offered, and each must match the class's Trinity
        ' level or one of its text or reading books. The list is sorted by book title and then by
        ' unit order.
        cbUnidad.ItemsSource = (From x In bd.unidades
                                Where (x.objetivosunidades.Any And
                                    (x.idNivelTrinity = age.idNivelTrinity Or
                                    x.idLibro = age.idLibroTexto Or
                                    x.idLibro = age.idLibroLectura1 Or
                                    x.idLibro = age.idLibroLectura2 Or
                                    x.idLibro = age.idLibroLectura3)) Order By x.libros.Titulo, x.Orden).ToList

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements tsWPF.IApCabLin.ObtieneDataContext
        Try
            Dim agd As calificacionesporunidad
            Dim idAgd As Integer
            If ValorCampoIndice Is Nothing Then
                ' A Nothing key means a new rating. Its class is the one given to the constructor,
                ' and First throws if that class does not exist.
                agd = New calificacionesporunidad With {.idClase = _idClase, .clases = bd.clases.First(Function(x) x.idClase = _idClase)}
            Else
                idAgd = ValorCampoIndice
                agd = bd.calificacionesporunidad.Where(Function(c) c.idCalificacion = idAgd).First
                ' An opened rating replaces _idClase, so later new ratings in this control use the
                ' class of the rating last loaded.
                _idClase = agd.idClase
            End If

            Dim alumnos = (From ac In bd.alumnosclases
                           Where ac.idClase = agd.idClase And
                                ac.FechaBaja Is Nothing And
                                ac.ComoRefuerzo = False).ToList

            '.. Recorremos los alumnos de la clase
            '.. Por cada uno de ellos, añadimos una nota por cada objetivo de la unidad
            If agd.idUnidad IsNot Nothing Then
                For Each ac In alumnos
                    For Each ou In agd.unidades.objetivosunidades.OrderBy(Function(x) x.Orden)
                        ' Only missing student and objective pairs are added, so stored grades
                        ' stay and students who joined later get blank rows. For example, with 10
                        ' stored rows for 2 students and 5 objectives, a third student adds 5
                        ' rows.
                        If Not agd.calificacionesobjetivosporalumno.Any(Function(x) x.idAlumno = ac.idAlumno And x.idObjetivo = ou.idObjetivoUnidad) Then
                            Dim nl As New calificacionesobjetivosporalumno() With {.alumnos = ac.alumnos, .idObjetivo = ou.idObjetivoUnidad}
                            agd.calificacionesobjetivosporalumno.Add(nl)
                        End If
                    Next
                Next
            End If
            ' The grid is bound directly to the entity collection, so rows added or deleted later
            ' appear after a refresh.
            gcNotas.ItemsSource = agd.calificacionesobjetivosporalumno
            gcNotas.ExpandAllGroups()

            Return agd
        Catch ex As Exception
            ' Rethrows unchanged so the framework sees the original exception.
            Throw
        End Try
    End Function
    Sub New(idClase As Integer?)

        ' Stored before InitializeComponent for ObtieneDataContext, which uses it as the class of
        ' a new rating.
        Me._idClase = idClase

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub
    Private _idClase As Integer?
End Class
