' Registers a MessageBoxService as the IMessageBoxService implementation in the shared container.
Imports TraceConfig.Interfaces
Imports TraceConfig.Services

Public Class ServiceInjector
    Private Sub New()
    End Sub
    Public Shared Sub InjectServices()
        ServiceContainer.Instance.AddService(Of IMessageBoxService)(New MessageBoxService)
    End Sub
End Class
