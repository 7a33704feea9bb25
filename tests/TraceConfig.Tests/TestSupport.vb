Imports System.IO
Imports PCDLRN
Imports TraceConfig.Interfaces
Imports Xunit

' The tests share the program's module state (Pcd, MessageBox, UICulture, SettingsFile).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Takes the place of the message box and keeps what it was asked to show.
''' </summary>
Public Class RecordingMessageBox
    Implements IMessageBoxService

    ''' <summary>
    ''' Each Show call adds its message and title here in call order; tests count the boxes the code
    ''' would have shown with Assert.Empty and Assert.Single.
    ''' </summary>
    Public ReadOnly Shown As New List(Of (Message As String, Title As String))

    ''' <summary>
    ''' Every box answers OK, so code under test that checks the answer always sees OK.
    ''' </summary>
    Private Function Record(message As String, title As String) As MessageBoxResult
        Shown.Add((message, title))
        Return MessageBoxResult.OK
    End Function

    Public Function Show(message As String) As MessageBoxResult Implements IMessageBoxService.Show
        ' The one-argument Show records Nothing as the title.
        Return Record(message, Nothing)
    End Function

    Public Function Show(message As String, title As String) As MessageBoxResult Implements IMessageBoxService.Show
        Return Record(message, title)
    End Function

    ''' <summary>
    ''' Button, icon, default result and options are ignored; only message and title are kept.
    ''' </summary>
    Public Function Show(message As String, title As String, button As MessageBoxButton) As MessageBoxResult Implements IMessageBoxService.Show
        Return Record(message, title)
    End Function

    Public Function Show(message As String, title As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult Implements IMessageBoxService.Show
        Return Record(message, title)
    End Function

    Public Function Show(message As String, title As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult) As MessageBoxResult Implements IMessageBoxService.Show
        Return Record(message, title)
    End Function

    Public Function Show(message As String, title As String, button As MessageBoxButton, icon As MessageBoxImage, defaultResult As MessageBoxResult, options As MessageBoxOptions) As MessageBoxResult Implements IMessageBoxService.Show
        Return Record(message, title)
    End Function
End Class

''' <summary>
''' A new empty folder for one test.
''' </summary>
Public Module TempFolder
    Public Function Make() As String
        ' A new GUID in "N" format, 32 hex digits without hyphens, names the folder, so each call
        ' gets a folder no other test uses.
        Dim dir = Path.Combine(Path.GetTempPath(), "TraceConfigTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module

''' <summary>
''' A measured feature that dimensions refer to.
''' </summary>
Public Module Features
    Public Function Feature(id As String) As Command
        ' A circle feature whose ID and DisplayID are the given text; tests pass it to
        ' DimensionCmd as a referenced feature, and GetSymbol gives ⌀ for it.
        Return New Command With {.Type = OBTYPE.CIRCLE_FEATURE, .ID = id, .DisplayID = id}
    End Function
End Module
