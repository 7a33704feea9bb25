Imports System.Windows.Threading

Imports TraceConfig.Interfaces

Public Class DispatcherService
    Implements IDispatcherService

    ''' <summary>
    ''' Both methods target the application's dispatcher, so the action runs on the UI thread
    ''' from whichever thread they are called.
    ''' </summary>
    Public Sub Invoke(ByVal action As Action) Implements IDispatcherService.Invoke
        Application.Current.Dispatcher.Invoke(action)
    End Sub

    Public Sub BeginInvoke(ByVal action As Action) Implements IDispatcherService.BeginInvoke
        Application.Current.Dispatcher.BeginInvoke(action)
    End Sub
End Class
