' Application-level handlers for a WPF app: they open stored files and student emails from links,
' report unhandled UI exceptions, and set Spanish culture at startup. Each link handler reads a
' record id from the sender's Tag, opens a connection through Utilidades.NuevaConexion, fetches
' the matching row and passes it on.
Imports System.Data.Entity
Imports System.Globalization
Imports bdGarlaVan

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Public Class Application
    ''' <summary>
    ''' Hidden keeps the element's layout space while not drawing it.
    ''' </summary>
    ReadOnly Property OcultarAProfesores() As Visibility
        Get
            Return Visibility.Hidden
        End Get

    End Property

    Private Sub Hyperlink_Click(sender As Object, e As RoutedEventArgs)
        ' Tag is converted late-bound, so it must hold a numeric id.
        Dim xx As Integer = sender.Tag

        Dim c As calnoriaEntities = Utilidades.NuevaConexion(Utilidades.bbdd, False, False)
        ' First throws when no row has this id.
        Dim f As ficheros = c.ficheros.Where(Function(ff) ff.idFichero = xx).First

        Comun.IniciaFichero(f.Fichero, f.NombreFichero)

    End Sub

    Private Sub EmailLink_Click(sender As Object, e As RoutedEventArgs)
        Dim idAlumno As Integer = sender.Tag

        Dim c As calnoriaEntities = Utilidades.NuevaConexion(Utilidades.bbdd, False, False)
        Dim f As alumnos = c.alumnos.Where(Function(a) a.idAlumno = idAlumno).First

        ' The mail client is launched only for a non-empty address.
        If f.email1 <> "" Then
            System.Diagnostics.Process.Start("mailto:" + f.email1)
        End If


    End Sub

    Private Sub App_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        Dim bs As Byte()

        bs = Nothing
        ' A failed capture is ignored, so the report is still sent with bs as Nothing.
        Try
            bs = tsWPF.modExtensiones.ObtieneImagen(dwi, 1, 100)
        Catch
        End Try
        Try
            ' The original exception is kept as the inner exception.
            Dim ex As New Exception(e.Exception.Message + " -- " + e.Dispatcher.Thread.Name + " -- " + If(e.Exception.TargetSite Is Nothing, "", e.Exception.TargetSite.Name) + " -- " + e.Exception.Source, e.Exception)
            GeneraRegistroCorreoExcepcion(Nothing, ex, "UnhandledException", bs)
        Catch ex As Exception
        End Try
        ' Marking the exception handled keeps the application running, even when reporting failed.
        e.Handled = True
    End Sub

    Private Sub Application_Startup(sender As Object,
                        e As StartupEventArgs) Handles Me.Startup

        ' Only the startup thread's culture is changed.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")

    End Sub

    Private Sub OnAppStartup_UpdateThemeName(ByVal sender As Object,
                                               ByVal e As StartupEventArgs)

    End Sub

End Class
