Imports System.Windows.Threading

Imports TraceConfig.Interfaces

Public Class DispatcherService
    Implements IDispatcherService

    ''' <summary>
    ''' Both methods target the calling thread's dispatcher, so they reach the UI only when
    ''' called from the UI thread.
    ''' </summary>
    Public Sub Invoke(ByVal action As Action) Implements IDispatcherService.Invoke
        Dispatcher.CurrentDispatcher.Invoke(action)
    End Sub

    Public Sub BeginInvoke(ByVal action As Action) Implements IDispatcherService.BeginInvoke
        Dispatcher.CurrentDispatcher.BeginInvoke(action)
    End Sub
End Class
