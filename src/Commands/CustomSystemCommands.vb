' Supplies shared handlers that route window commands to the WPF SystemCommands helpers. The
' minimize, maximize and restore handlers act on the command sender, so they expect to be wired
' into a Window's CommandBindings. The close handler instead reaches the main window through VM
' and quietly does nothing if any link in that chain is Nothing.
Imports System.Windows
Imports System.Windows.Input

Imports TraceConfig.Utils

Namespace Commands

    Public Class CustomSystemCommands
        Inherits PropertyChangedBase

        Private Shared ReadOnly _CloseWindowCommand As ICommand

        Public Shared Sub CloseWindow(ByVal window As Window)

        End Sub

        Public Shared Sub MaximizeWindow(ByVal window As Window)

        End Sub

        Public Shared Sub MinimizeWindow(ByVal window As Window)

        End Sub

        Public Shared Sub RestoreWindow(ByVal window As Window)

        End Sub

        Public Shared Sub ShowSystemMenu(ByVal window As Window, ByVal screenLocation As Point)

        End Sub

        Public Shared ReadOnly Property MaximizeWindowCommand As RoutedCommand

        Public Shared ReadOnly Property MinimizeWindowCommand As RoutedCommand

        Public Shared ReadOnly Property RestoreWindowCommand As RoutedCommand

        Public Shared ReadOnly Property ShowSystemMenuCommand As RoutedCommand

        ''' <summary>
        ''' Reports every command it is attached to as executable, whatever the window's current
        ''' state.
        ''' </summary>
        Public Shared Sub CmdBinding_CanExecute(ByVal e As CanExecuteRoutedEventArgs)
            e.CanExecute = True
        End Sub

#Region "CommandBinding Events"

        Public Shared Sub CmdBinding_ExecutedMinimize(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)
            ' CType throws InvalidCastException if the sender is not a Window, so this binding
            ' must sit on the window itself, not on a child element.
            SystemCommands.MinimizeWindow(CType(sender, Window))
        End Sub

        Public Shared Sub CmdBinding_ExecutedMaximize(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)
            SystemCommands.MaximizeWindow(CType(sender, Window))
        End Sub

        Public Shared Sub CmdBinding_ExecutedRestore(ByVal sender As Object, ByVal e As ExecutedRoutedEventArgs)
            SystemCommands.RestoreWindow(CType(sender, Window))
        End Sub

        ''' <summary>
        ''' Unlike the routed handlers above, this takes one object argument and ignores it; the
        ''' target is always the main window found through VM.
        ''' </summary>
        Public Shared Sub CmdBinding_ExecutedClose(ByVal obj As Object)
            ' The null-conditional chain yields Nothing when VM, its View or the main window is
            ' missing, and the check below then skips the close.
            Dim window As Window = VM?.View?.MainWindow

            If window IsNot Nothing Then
                SystemCommands.CloseWindow(window)
            End If
        End Sub

#End Region

        Public Sub New()

        End Sub

    End Class

End Namespace
