Namespace Interfaces

    ''' <summary>
    ''' Shows a message box; Services.MessageBoxService shows the WPF one.
    ''' </summary>
    Public Interface IMessageBoxService
        Function Show(ByVal message As String) As MessageBoxResult
        Function Show(ByVal message As String, ByVal title As String) As MessageBoxResult
        Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton) As MessageBoxResult
        Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage) As MessageBoxResult
        Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage,
                      ByVal defaultResult As MessageBoxResult) As MessageBoxResult
        Function Show(ByVal message As String, ByVal title As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage,
                      ByVal defaultResult As MessageBoxResult, ByVal options As MessageBoxOptions) As MessageBoxResult
    End Interface

    ' The numbers are those of the System.Windows namesakes.
    Public Enum MessageBoxButton
        OK = 0
    End Enum

    Public Enum MessageBoxImage
        [Error] = 16
    End Enum

    Public Enum MessageBoxResult
        OK = 1
        ''' <summary>
        ''' Has no namesake: closing a box answers Cancel, so it takes Cancel's number.
        ''' </summary>
        Close = 2
    End Enum

    Public Enum MessageBoxOptions
        DefaultDesktopOnly = &H20000
    End Enum

End Namespace
