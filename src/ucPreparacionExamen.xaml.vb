' Edits one exam-preparation record inside an ApCabLin header/lines host, which hands itself over
' through EstableceApCabLin. The host gets the Entity Framework context from ObtieneContexto,
' which also stores it in bd. Permissions, the auxiliary lists and both send buttons reuse that
' same context and the host's DataContext record, so ObtieneContexto and EstableceApCabLin must
' run before them. The send buttons save through the host, pass the selected students to the
' shared Comun helpers, then refresh the view.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports tsl5.Extensiones
Imports tsWPF

Partial Public Class ucPreparacionExamen
    Inherits UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Assigned only in ObtieneContexto and stays Nothing until then.
    ''' </summary>
    Private bd As bdGarlaVan.calnoriaEntities
    ''' <summary>
    ''' Assigned by EstableceApCabLin and declared WithEvents, so handlers can attach to the host's
    ''' events.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Private idClase As Integer?
    Private Fecha As Date?
    Private RegistrosAgenda As New BindingList(Of CustomEvent)


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The setter discards any value, so the host always sees this fixed title.
    ''' </summary>
    Property Titulo() As String Implements IApCabLin.Titulo
        Get
            Return "Preparación Examen"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Also fixed: the host always uses this column as the record key.
    ''' </summary>
    Property CampoIndice() As String Implements IApCabLin.CampoIndice
        Get
            Return "idPreparacionExamen"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Property NombreTablaBase() As String Implements IApCabLin.NombreTablaBase
        Get
            Return "preparacionesexamenes"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As tsl5.Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Opens a context only on the first database listed in the connection data.
        bd = bdGarlaVan.Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Reads the rights under "AP.PEDAGOGIA" for the host's current user, so it needs both bd
        ' and apCL set.
        Return Comun.ObtienePermisos(bd, "AP.PEDAGOGIA", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The tab title is the record's id, returned as a String.
        Dim dato As bdGarlaVan.preparacionesexamenes = apCL.DataContext
        Return dato.idPreparacionExamen
    End Function

    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        ' AndAlso short-circuits, so Guardar runs only when at least one row is selected, and
        ' sending goes on only if Guardar returns False.
        If gcAlumnos.ElementosSeleccionados.Count > 0 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim dato As bdGarlaVan.preparacionesexamenes = apCL.DataContext
            Dim a As List(Of bdGarlaVan.alumnos)
            ' Grid rows are the student-to-preparation link entities, projected to their related
            ' alumnos.
            Dim seleccion = From x As bdGarlaVan.alumnospreparacionesexamenes In gcAlumnos.ElementosSeleccionados
            a = seleccion.Select(Function(x) x.alumnos).ToList
            ' NothingAVacio turns empty text boxes into empty strings; "PREPARACION_EXAMEN" and
            ' the record id tag what was sent.
            Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio, tbCuerpo.Text.NothingAVacio, cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio, a, apCL.dsc.idUsuario, Nothing, "PREPARACION_EXAMEN", dato.idPreparacionExamen, True)
            ' Reloads the control after sending.
            apCL.RefrescaUC(True, False)
        Else
            DXMessageBox.Show("Al menos debe seleccionar un alumno.")
        End If
    End Sub

    Private Sub btEnviarMensaje_Click(sender As Object, e As RoutedEventArgs)
        If gcAlumnos.ElementosSeleccionados.Count > 0 AndAlso Not apCL.Guardar(Nothing, Nothing, False, False) Then
            Dim seleccion = From x As bdGarlaVan.alumnospreparacionesexamenes In gcAlumnos.ElementosSeleccionados
            Dim a As List(Of bdGarlaVan.alumnos) = seleccion.Select(Function(x) x.alumnos).ToList
            Dim dato As bdGarlaVan.preparacionesexamenes = apCL.DataContext
            ' Same flow as the email button, but only the subject box is sent.
            Comun.EnviaMensaje(bd, tbAsunto.Text.NothingAVacio, a, "PREPARACION_EXAMEN", dato.idPreparacionExamen, True)
            apCL.RefrescaUC(True, False)
        Else
            DXMessageBox.Show("Al menos debe seleccionar un alumno.", "Atención")
        End If
    End Sub

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares
        Dim cac = bd.centrosacademicos.Select(Function(e) e).ToList
        cbCentroAcademico.ItemsSource = cac
        Dim reg As bdGarlaVan.preparacionesexamenes = apCL.DataContext
        ' When no academic centre is set, Nothing is passed instead of reading the
        ' centrosacademicos navigation property.
        cbCentroEscolar.ItemsSource = Comun.ObtieneListaCentrosEscolares(bd, reg.idCentroAcademico, If(reg.idCentroAcademico Is Nothing, Nothing, reg.centrosacademicos.idCentroAcademicoCentral))
        cbAula.ItemsSource = Comun.ObtieneListaAulas(bd, reg.idCentroAcademico)

        ' Establecemos las acciones posibles
        Dim aco As New List(Of Accion)
        ' The list order is not the id order; the default below takes the first entry added, id 1.
        aco.Add(New tsWPF.Accion With {.idAccion = 1, .Descripcion = "AÑADIR ALUMNOS A ESTA CLASE"})
        aco.Add(New tsWPF.Accion With {.idAccion = 6, .Descripcion = "AÑADIR ALUMNOS A ESTA CLASE (TODOS LOS CENTROS)"})
        aco.Add(New tsWPF.Accion With {.idAccion = 5, .Descripcion = "ENVIAR MENSAJES PREDETERMINADOS A PROFESORES Y ALUMNOS Y SMS A ALUMNOS"})
        aco.Add(New tsWPF.Accion With {.idAccion = 2, .Descripcion = "ENVIAR CORREO DE LA PREPARACION AL PROFESOR"})
        aco.Add(New tsWPF.Accion With {.idAccion = 3, .Descripcion = "ENVIAR SMS PREDETERMINADO A ALUMNOS"})
        aco.Add(New tsWPF.Accion With {.idAccion = 4, .Descripcion = "ENVIAR CORREO PREDETERMINADO A ALUMNOS"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = aco
        apCL.ContenedorCL.beAcciones.EditValue = aco.First.idAccion

        ' Establecemos la plantilla de impresión posible
        Dim pla = Comun.ObtienePlantillas(bd, {"GRUPLA.AV-PREPARACIONEXAMEN"}, False)
        apCL.ContenedorCL.cbPlantillaAImprimir.ItemsSource = pla
        ' Plantillas que el envío de correos (EnviaCorreos2) adjunta por alumno.
        cbPlantilla.ItemsSource = Comun.ObtienePlantillas(bd, {"GRUPLA.ALUMNOS", "GRUPLA.AV-ALUMNOS"}, False)
        ' Preselects the first print template only when at least one exists.
        If pla.Count > 0 Then apCL.ContenedorCL.bePlantilla.EditValue = pla.First().idPlantilla

    End Sub

End Class
