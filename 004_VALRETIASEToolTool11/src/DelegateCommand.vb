' Wraps an action and an optional predicate as a WPF ICommand, so that bound controls call
' delegates supplied by the owner.
Imports System.Windows.Input

Public Class DelegateCommand
    Implements ICommand

    Private ReadOnly _canExecute As Predicate(Of Object)
    Private ReadOnly _execute As Action(Of Object)

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New(ByVal executeAction As Action(Of Object))
        Me.New(executeAction, Nothing)
    End Sub

    Public Sub New(ByVal executeAction As Action(Of Object), ByVal canExecutePredicate As Predicate(Of Object))
        _execute = executeAction
        _canExecute = canExecutePredicate
    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        ' If no predicate was given, the command is always enabled.
        If _canExecute Is Nothing Then
            Return True
        End If
        Return _canExecute(parameter)
    End Function

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        ' The action runs without first checking CanExecute.
        _execute(parameter)
    End Sub

    ''' <summary>
    ''' Callers must invoke this whenever state read by the predicate changes, so that bound
    ''' controls re-query CanExecute.
    ''' </summary>
    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

End Class
