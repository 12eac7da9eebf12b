' Book picker dialog built from connection data. It loads libros from the first database in that
' data into the grid, sorted by Titulo then Editorial, and hides those with a FechaBaja unless the
' checkbox is set. Accepting, by button or double-click, puts the grid's current row in Libro with
' DialogResult True. The checkbox reloads by re-running the Loaded handler, so _dcn must be set in
' the constructor first.
Imports tsl
Imports DevExpress.Xpf.Editors
Imports System.Windows
Imports bdGarlaVan
Imports DevExpress.Xpf.Core
Imports tsl5.Datos
Imports System.Windows.Forms
Imports DevExpress.Xpf.Docking

Imports tsWPF
Imports bd = bdGarlaVan.Utilidades.daTeInterface 

Public Class dxwLibros

    Dim _dcn As DatosConexionCliente
    Public Libro As libros

    Private Sub dxwLibros_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
            DXSplashScreen.SetState("Cargando Libros, por favor espere ...")
            With Utilidades.NuevaConexion(_dcn.BasesDatos(0), False)
                If cbIncluirTodos.IsChecked Then
                    gc.ItemsSource = .libros.OrderBy(Function(c) c.Titulo).ThenBy(Function(c) c.Editorial).ToList
                Else
                    gc.ItemsSource = (From c In .libros
                                     Where Not c.FechaBaja.HasValue
                                     Order By c.Titulo, c.Editorial).ToList
                End If
            End With
        Catch ex As Exception
            ' The splash is closed before the message box so it does not cover it; Finally closes
            ' it again, each Close in its own Try so a failure there is ignored.
            Try : DXSplashScreen.Close() : Catch : End Try
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            Try : DXSplashScreen.Close() : Catch : End Try
        End Try
    End Sub
    
    Public Sub New(dcn As DatosConexionCliente)
        InitializeComponent()
        _dcn = dcn
    End Sub
    Private Sub cbIncluirTodos_Cambiado(sender As Object, e As RoutedEventArgs)
        dxwLibros_Loaded(Nothing, Nothing)
    End Sub
    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' With no current row Libro is Nothing while DialogResult is still True.
        Libro = CType(gc.CurrentItem, libros)
        Me.DialogResult = True
        Me.Close()
    End Sub
    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub gc_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Double-click takes the same path as the Aceptar button.
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
