' Stand-in for DevExpress.Mvvm.DelegateCommand (DevExpress.Mvvm.v22.1): a command that runs the
' method it was built with.
Imports System.Windows.Input

Namespace DevExpress.Mvvm

    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly ejecutar As Action(Of T)
        Private ReadOnly puedeEjecutar As Func(Of T, Boolean)

        Public Sub New(executeMethod As Action(Of T))
            Me.New(executeMethod, Nothing)
        End Sub

        Public Sub New(executeMethod As Action(Of T), canExecuteMethod As Func(Of T, Boolean))
            ejecutar = executeMethod
            puedeEjecutar = canExecuteMethod
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Function CanExecute(parameter As T) As Boolean
            Return puedeEjecutar Is Nothing OrElse puedeEjecutar(parameter)
        End Function

        Public Sub Execute(parameter As T)
            If CanExecute(parameter) AndAlso ejecutar IsNot Nothing Then ejecutar(parameter)
        End Sub

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return CanExecute(If(parameter Is Nothing, Nothing, CType(parameter, T)))
        End Function

        Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            Execute(If(parameter Is Nothing, Nothing, CType(parameter, T)))
        End Sub
    End Class

End Namespace
