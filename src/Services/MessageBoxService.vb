' Implements the message box service over WPF's MessageBox, so callers use the service's own
' button, image, result and option types rather than System.Windows ones. Each overload converts
' its enum arguments to the System.Windows enums with CType, shows the box, and converts the
' result back. These casts go by underlying numeric value, so the two sets of enums must keep
' matching numbers.
Imports TraceConfig.Interfaces
Imports MessageBox = System.Windows.MessageBox

Namespace Services

    Public Class MessageBoxService
        Implements IMessageBoxService

        ''' <summary>
        ''' Blocks until the user closes the box, as MessageBox.Show does, and maps the WPF result
        ''' to the service's result by number.
        ''' </summary>
        Public Function Show(ByVal message As String) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message), MessageBoxResult)
        End Function

        Public Function Show(ByVal message As String, ByVal title As String) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message, title), MessageBoxResult)
        End Function

        ''' <summary>
        ''' The button choice is cast by number; for example, a value meaning OK and Cancel must
        ''' match its WPF counterpart.
        ''' </summary>
        Public Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message, title, CType(button, System.Windows.MessageBoxButton)), MessageBoxResult)
        End Function

        ''' <summary>
        ''' Adds an icon, cast to the WPF MessageBoxImage the same way as the button.
        ''' </summary>
        Public Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message, title, CType(button, System.Windows.MessageBoxButton), CType(icon, System.Windows.MessageBoxImage)), MessageBoxResult)
        End Function

        ''' <summary>
        ''' The default result sets which button is preselected and is cast to the WPF enum by
        ''' number.
        ''' </summary>
        Public Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage,
                             ByVal defaultResult As MessageBoxResult) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message, title, CType(button, System.Windows.MessageBoxButton), CType(icon, System.Windows.MessageBoxImage),
                                         CType(defaultResult, System.Windows.MessageBoxResult)), MessageBoxResult)
        End Function

        ''' <summary>
        ''' Options are flags, so a combined value passes through as one number and keeps every flag
        ''' that has a WPF counterpart.
        ''' </summary>
        Public Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage,
                             ByVal defaultResult As MessageBoxResult, ByVal options As MessageBoxOptions) As MessageBoxResult Implements IMessageBoxService.Show
            Return CType(MessageBox.Show(message, title, CType(button, System.Windows.MessageBoxButton), CType(icon, System.Windows.MessageBoxImage),
                                         CType(defaultResult, System.Windows.MessageBoxResult),
                                         CType(options, System.Windows.MessageBoxOptions)), MessageBoxResult)
        End Function

    End Class

End Namespace
