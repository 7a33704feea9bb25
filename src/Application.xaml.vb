' Registers the application's services through ServiceInjector when WPF raises the Startup event.
Imports System.Windows
Partial Public Class Application

    'Program begins here
    '--------------------------------------------------------------------------------------------------
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        ServiceInjector.InjectServices()
    End Sub

End Class
