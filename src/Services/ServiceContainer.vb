' Keeps one process-wide map from a contract type to its implementation object, guarded by a lock.
' Registration goes through the Instance accessor while lookup is shared, but both touch the same
' shared dictionary, so every instance sees the same entries.
Imports System.Collections.Generic

Namespace Services
Public Class ServiceContainer

#Region "singleton accessor"
    Public Shared ReadOnly Instance As ServiceContainer = New ServiceContainer()
#End Region


#Region "properties"
    '/// <summary>
    '/// Dictionary of services.
    '/// </summary>
    Private Shared ReadOnly ServiceMap As Dictionary(Of Type, Object) = New Dictionary(Of Type, Object)()

    Private Shared ReadOnly ServiceMapLock As Object = New Object()
#End Region


#Region "public methods"
    '/// <summary>
    '/// Add a service.
    '/// </summary>
    '/// <typeparam name="TServiceContract">Type of service contract.</typeparam>
    Public Sub AddService(Of TServiceContract As Class)(ByVal implementation As TServiceContract)
        ' Indexer assignment overwrites, so registering a contract again replaces the earlier
        ' implementation instead of throwing.
        SyncLock Services.ServiceContainer.ServiceMapLock
            Services.ServiceContainer.ServiceMap(GetType(TServiceContract)) = implementation
        End SyncLock
    End Sub

    '/// <summary>
    '/// Get a service.
    '/// </summary>
    '/// <typeparam name="TServiceContract">Type of service contract.</typeparam>
    '/// <returns>Service implementation.</returns>
    Public Shared Function GetService(Of TServiceContract As Class)() As TServiceContract
        Dim service As Object = Nothing

        SyncLock Services.ServiceContainer.ServiceMapLock
            ' If nothing is registered for the type, TryGetValue leaves service as Nothing, so the
            ' caller gets Nothing rather than an exception.
            Services.ServiceContainer.ServiceMap.TryGetValue(GetType(TServiceContract), service)
        End SyncLock

        Return TryCast(service, TServiceContract)
    End Function
#End Region

End Class
End Namespace
