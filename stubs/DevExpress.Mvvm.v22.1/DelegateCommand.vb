' Stand-in for DevExpress.Mvvm.DelegateCommand (DevExpress.Mvvm.v22.1): a command that runs the
' method it was built with.
Imports System.Windows.Input

Namespace DevExpress.Mvvm

    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly ejecutar As Action(Of T)

        Public Sub New(executeMethod As Action(Of T))
            ejecutar = executeMethod
        End Sub

        ''' <summary>
        ''' Never raised here; DevExpress raises it through RaiseCanExecuteChanged.
        ''' </summary>
        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            If ejecutar IsNot Nothing Then ejecutar(If(parameter Is Nothing, Nothing, CType(parameter, T)))
        End Sub
    End Class

End Namespace
