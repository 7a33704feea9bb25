' Code-behind for the main window. The constructor first calls InitArgs and then CanLoad. If
' loading is allowed, it builds the XAML, binds it to VM and restores the saved window bounds;
' otherwise it shuts the application down. Any exception is shown in a message box rather than
' rethrown. The command handlers route window-chrome commands to SystemCommands.
Imports TraceConfig.Utils

Namespace Views
Class MainView


    Public Sub New()
        ' Frame 0 is this constructor itself, so the caption of the error box is its method name.
        Dim methodName As String = New StackTrace().GetFrame(0).GetMethod().Name
        Try
            InitArgs()
            If CanLoad() Then
                Me.InitializeComponent()
                Me.DataContext = VM
                ' The bounds are applied after InitializeComponent, so the saved settings override
                ' any size or position set in XAML.
                Me.Top = VM.AppSettings.WinBounds.Top
                Me.Left = VM.AppSettings.WinBounds.Left
                Me.Width = VM.AppSettings.WinBounds.Width
                Me.Height = VM.AppSettings.WinBounds.Height
            Else
                Application.Current.Shutdown()
            End If
        Catch ex As Exception
            Mdl_Functions.MessageBox.Show(ex.Message, methodName, Interfaces.MessageBoxButton.OK, Interfaces.MessageBoxImage.Error,
                                             Interfaces.MessageBoxResult.OK, Interfaces.MessageBoxOptions.DefaultDesktopOnly)
        End Try
    End Sub


    'Métodos de enlace de comandos
    Private Sub CmdBinding_CanExecute(sender As Object, e As Input.CanExecuteRoutedEventArgs)
        ' Every command wired to this handler is always enabled.
        e.CanExecute = True
    End Sub
    'Métodos de enlace de comandos de control de ventana
    Private Sub CmdBinding_ExecutedMinimize(sender As Object, e As Input.ExecutedRoutedEventArgs)
        SystemCommands.MinimizeWindow(Me)
    End Sub

    Private Sub CmdBinding_ExecutedMaximize(sender As Object, e As Input.ExecutedRoutedEventArgs)
        SystemCommands.MaximizeWindow(Me)
    End Sub

    Private Sub CmdBinding_ExecutedRestore(sender As Object, e As Input.ExecutedRoutedEventArgs)
        SystemCommands.RestoreWindow(Me)
    End Sub

    Private Sub CmdBinding_ExecutedClose(sender As Object, e As Input.ExecutedRoutedEventArgs)
        SystemCommands.CloseWindow(Me)
    End Sub

End Class
End Namespace
