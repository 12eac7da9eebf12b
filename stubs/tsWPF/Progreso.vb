' Stand-in for tsWPF (tsWPF assembly): the progress window. VentanaProgreso runs
' IVentanaProgreso.IniciarTareas on a BackgroundWorker, lists the TareaProgreso objects the work
' reports and closes when the work ends; Cancelar tells whether the user stopped it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls

Namespace tsWPF

    Public Enum TiposTareaProgresoEnum
        Informacion
        tarea
        Error_
        [Error]
    End Enum

    ''' <summary>One step of the work, reported again with Progreso = 100 when done.</summary>
    Public Class TareaProgreso
        Implements INotifyPropertyChanged

        Private _Progreso As Integer

        Public Property id As Integer
        Public Property Tipo As TiposTareaProgresoEnum
        Public Property Descripcion As String
        Public Property FechaInicio As Date

        Public Property Progreso As Integer
            Get
                Return _Progreso
            End Get
            Set(value As Integer)
                _Progreso = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Progreso)))
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    End Class

    Public Class VentanaProgreso
        Inherits Window

        Private WithEvents Worker As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        Private ReadOnly Barra As New ProgressBar With {.Height = 18, .Minimum = 0, .Maximum = 100}
        Private WithEvents BotonCancelar As New Button With {.Content = "Cancelar", .HorizontalAlignment = HorizontalAlignment.Right}
        Private Terminado As Boolean

        ''' <summary>The work to run.</summary>
        Public Property IVentana As IVentanaProgreso
        ''' <summary>True when the user stopped the work before it ended.</summary>
        Public Property Cancelar As Boolean
        ''' <summary>The steps reported so far, in order.</summary>
        Public ReadOnly Property Tareas As New ObservableCollection(Of TareaProgreso)

        Public Sub New()
            Width = 600
            Height = 400
            WindowStartupLocation = WindowStartupLocation.CenterOwner
            Dim panel As New DockPanel With {.Margin = New Thickness(8)}
            DockPanel.SetDock(Barra, Dock.Top)
            DockPanel.SetDock(BotonCancelar, Dock.Bottom)
            panel.Children.Add(Barra)
            panel.Children.Add(BotonCancelar)
            panel.Children.Add(New ListBox With {.ItemsSource = Tareas, .DisplayMemberPath = "Descripcion"})
            Content = panel
        End Sub

        Private Sub VentanaProgreso_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            If IVentana IsNot Nothing AndAlso Not Worker.IsBusy Then Worker.RunWorkerAsync()
        End Sub

        Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs) Handles Worker.DoWork
            IVentana.IniciarTareas(Worker)
        End Sub

        Private Sub Worker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles Worker.ProgressChanged
            Barra.Value = Math.Max(0, Math.Min(100, e.ProgressPercentage))
            Dim t = TryCast(e.UserState, TareaProgreso)
            If t IsNot Nothing AndAlso Not Tareas.Contains(t) Then Tareas.Add(t)
        End Sub

        Private Sub Worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
            Terminado = True
            If e.Error IsNot Nothing Then
                Tareas.Add(New TareaProgreso With {.Tipo = TiposTareaProgresoEnum.Error_, .Descripcion = e.Error.Message, .FechaInicio = Now})
            End If
            If Cancelar OrElse e.Error Is Nothing Then Close()
        End Sub

        Private Sub BotonCancelar_Click(sender As Object, e As RoutedEventArgs) Handles BotonCancelar.Click
            If Terminado Then
                Close()
            ElseIf IVentana Is Nothing OrElse IVentana.Cancelar() Then
                Cancelar = True
                Worker.CancelAsync()
            End If
        End Sub

        Private Sub VentanaProgreso_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
            ' Closing the window while the work runs stops it; the window closes when it ends.
            If Not Terminado AndAlso Worker.IsBusy Then
                Cancelar = True
                Worker.CancelAsync()
                e.Cancel = True
            End If
        End Sub
    End Class

End Namespace
