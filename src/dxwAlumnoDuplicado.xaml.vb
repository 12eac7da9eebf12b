' Shows a yes/no window bound to the given alumnos record. The caller reads DialogResult: True
' from Si_Click, False from No_Click.
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports DevExpress.Xpf.Core
Imports tsl5.Datos
Imports bdGarlaVan

Public Class dxwAlumnoDuplicado
    Dim _alumno As alumnos

    Private Sub dxwAlumnoDuplicado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Binding waits for Loaded, after the constructor stored the record, so both the window
        ' and cp show that record.
        DataContext = _alumno
        cp.DataContext = _alumno
    End Sub

    Public Sub New(dcn As DatosConexionCliente, Alumno As alumnos)
        _alumno = Alumno
        InitializeComponent()
    End Sub


    Private Sub Si_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = True
        Close()
    End Sub

    Private Sub No_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub
End Class
