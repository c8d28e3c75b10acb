Imports System.Windows.Input

''' <summary>
''' Base of every Do...Command. CanExecuteChanged follows WPF's CommandManager, so bound controls
''' ask CanExecute again whenever WPF suggests a requery (focus, input, state changes).
''' </summary>
Public MustInherit Class mBaseCommand
    Implements ICommand

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public MustOverride Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
    Public MustOverride Sub Execute(parameter As Object) Implements ICommand.Execute
End Class
