Imports System.Windows.Input

Namespace Utils
''' <summary>
''' Wraps an action and a can-execute delegate as an ICommand; this class never raises
''' CanExecuteChanged itself.
''' </summary>
Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _action As Action(Of Object)
    Private ReadOnly _canExecute As Func(Of Object, Boolean)

    Public Sub New(action As Action(Of Object), v As Boolean)
        Me._action = action
        Me._canExecute = Function(o) v
    End Sub
    ''' <summary>
    ''' A command made from the action alone can always execute.
    ''' </summary>
    Public Sub New(action As Action(Of Object))
        Me.New(action, Function(o) True)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="RelayCommand" /> class.
    ''' </summary>
    ''' <param name="action">The action method to be used.</param>
    ''' <param name="canExecute">The delegate that decides whether the command can execute.</param>
    Public Sub New(action As Action(Of Object), canExecute As Func(Of Object, Boolean))
        Me._action = action
        Me._canExecute = canExecute
    End Sub

    ''' <summary>
    ''' Executes the action of the <see cref="ICommand" />.
    ''' </summary>
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' The command parameter is passed unchanged to the action, and any exception it throws
        ' reaches the caller.
        Me._action.Invoke(parameter)
    End Sub

    ''' <summary>
    ''' Checks whether or not the <see cref="ICommand" /> can be executed.
    ''' </summary>
    ''' <param name="parameter">A <see cref="Object" /> used as the command's logical function parameter.</param>
    ''' <returns>A <see cref="Boolean" /> if the command can be executed.</returns>
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' The delegate's result is returned as is, with no caching.
        Return Me._canExecute.Invoke(parameter)
    End Function

    ''' <summary>
    ''' Raised when changes occur that affect whether the command should execute. The handlers are
    ''' handed to CommandManager.RequerySuggested, which WPF raises.
    ''' </summary>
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

End Class
End Namespace
