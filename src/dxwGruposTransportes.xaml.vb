' Lets the user pick a grupostransportes row for a given transportes. On Loaded it keeps groups
' with the same five weekday flags and idTipo, then those whose hour range holds the transport's
' Hora and whose dates overlap its dates. Accepting stores the focused row in the public Grupo
' field for the caller to read after DialogResult True.
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports tsl5
Imports bdGarlaVan
Public Class dxwGruposTransportes
    Dim _tr As transportes
    Dim _bd As calnoriaEntities
    Public Grupo As grupostransportes

    Public Sub New(bd As calnoriaEntities, tr As transportes)
        _tr = tr
        _bd = bd
        InitializeComponent()

    End Sub


    Private Sub dxw_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The first Where ends in ToList, so the hour and date test, which calls Utilidades,
            ' runs on the loaded list in memory.
            Dim c = _bd.grupostransportes.Where(Function(x) x.Lunes = _tr.Lunes _
                                                    And x.Martes = _tr.Martes _
                                                    And x.Miercoles = _tr.Miercoles _
                                                    And x.Jueves = _tr.Jueves _
                                                    And x.Viernes = _tr.Viernes _
                                                    And x.idTipo = _tr.idTipo).ToList
            ' Both hour bounds are inclusive, so a Hora equal to HoraInicio or HoraFin still
            ' matches.
            c = c.Where(Function(x) ((_tr.Hora >= x.HoraInicio) AndAlso (_tr.Hora <= x.HoraFin)) And
                Utilidades.IntervalosFechasCoincidentes(x.FechaInicio, x.FechaFin, _tr.FechaInicio, _tr.FechaFin)).ToList

            gc.ItemsSource = c
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Any error from closing the splash screen is swallowed, so it cannot hide the earlier
            ' result.
            Try
                DXSplashScreen.Close()
            Catch

            End Try
        End Try
    End Sub

    Private Sub btAceptar_Click(sender As Object, e As RoutedEventArgs)
        ' When no row is focused, CurrentItem can be Nothing, and Grupo is then Nothing even with
        ' DialogResult True.
        Grupo = gc.CurrentItem

        DialogResult = True
        Close()
    End Sub

    Private Sub btCancelar_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()

    End Sub

    Private Sub gc_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        ' A double-click takes the same path as Aceptar.
        btAceptar_Click(Nothing, Nothing)
    End Sub
End Class
