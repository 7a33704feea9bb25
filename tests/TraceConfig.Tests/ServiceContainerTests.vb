Imports TraceConfig.Interfaces
Imports TraceConfig.Services
Imports Xunit

Public Class ServiceContainerTests

    <Fact>
    Public Sub LastRegistrationWinsAndUnregisteredGivesNothing()
        Dim first As New RecordingMessageBox
        Dim last As New RecordingMessageBox

        ' Instance is one shared container; adding a second service for the same interface
        ' replaces the first, and an interface with no service added gives Nothing rather than an
        ' exception.
        ServiceContainer.Instance.AddService(Of IMessageBoxService)(first)
        ServiceContainer.Instance.AddService(Of IMessageBoxService)(last)

        Assert.Same(last, ServiceContainer.GetService(Of IMessageBoxService)())
        Assert.Null(ServiceContainer.GetService(Of IDispatcherService)())
    End Sub
End Class
