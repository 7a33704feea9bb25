Namespace Interfaces

    ''' <summary>
    ''' Runs an action on a dispatcher, waiting for it (Invoke) or not (BeginInvoke).
    ''' </summary>
    Public Interface IDispatcherService
        Sub Invoke(ByVal action As Action)
        Sub BeginInvoke(ByVal action As Action)
    End Interface

End Namespace
