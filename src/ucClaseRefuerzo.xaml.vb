' Provides the reinforcement-class editor as a WPF user control that an ApCabLin host drives
' through the IApCabLin members: it supplies the title, key column and base table, builds the data
' context, loads permissions and names the tab from the bound record. The context built in
' ObtieneContexto is kept in bd and reused by ObtienePermisos and the mail handler, which also
' need apCL set by EstableceApCabLin.
Imports System.ComponentModel
Imports System.Data.Objects.SqlClient
Imports System.Windows
Imports bdGarlaVan
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Editors.Filtering
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.NavBar
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Scheduler
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Drawing
Imports tsl5
Imports tsl5.Extensiones
Imports tsWPF
Imports System.Net.Mail
Imports System.Reflection.Emit
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Xpf.Grid.LookUp
Imports System.Data.Objects

Partial Public Class ucClaseRefuerzo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Set only by ObtieneContexto and Nothing until then.
    ''' </summary>
    Dim bd As calnoriaEntities

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Clase de refuerzo "
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "idClaseRefuerzo"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "clasesrefuerzo"
        End Get
    End Property

    Dim WithEvents apCL As ApCabLin

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Opens the first database in the client connection data and keeps the context in bd as well
    ''' as returning it.
    ''' </summary>
    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), False, False)
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Checks the "AP.CLASESREFUERZO" permission key for the host's current user.
        Return Comun.ObtienePermisos(bd, "AP.CLASESREFUERZO", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' Expects the host's DataContext to hold a clasesrefuerzo record, or the cast fails.
        Dim reg = CType(apCL.DataContext, clasesrefuerzo)
        Return reg.idClaseRefuerzo.ToString()
    End Function

    Dim idClase As Integer?
    Dim Fecha As Date?
    Dim RegistrosAgenda As BindingList(Of CustomEvent) = New BindingList(Of CustomEvent)

    'Correos
    Private Sub btEnviarCorreos_Click(sender As Object, e As RoutedEventArgs)
        ' Mail goes out only when a row is selected and Guardar returns False; every other case
        ' shows the selection message.
        If gcEnvioCorreosMensajes.ElementosSeleccionados.Count > 0 AndAlso apCL.Guardar(Nothing, Nothing, False, False) = False Then
            Dim reg = CType(apCL.DataContext, clasesrefuerzo)
            ' Drops enrollments or students with a FechaBaja, so selecting only dropped students
            ' passes an empty list.
            Dim Lista = gcEnvioCorreosMensajes.ElementosSeleccionados.Cast(Of alumnosrefuerzos)().Where(Function(x) Not x.FechaBaja.HasValue AndAlso Not x.alumnos.FechaBaja.HasValue).ToList().Select(Function(x) x.alumnos).ToList()

            ' Tags the mailing with "CLASE_REFUERZO" and this class id before the host refreshes.
            Comun.EnviaCorreos2(bd, tbAsuntoCorreo.Text.NothingAVacio(), tbCuerpo.Text.NothingAVacio(), cbPlantilla.EditValue, RutaDocumentoAdjunto.Text.NothingAVacio(), Lista, apCL.dsc.idUsuario, Nothing, "CLASE_REFUERZO", reg.idClaseRefuerzo, True)
            apCL.RefrescaUC(True, False)
        Else
            DXMessageBox.Show("Al menos debe seleccionar un alumno.")
        End If
    End Sub

End Class
