' Holds program-wide state and the startup and shutdown steps. InitArgs must run first, because
' CanLoad reads StartParameter("Language"). CanLoad creates the model and view model, stops when
' another process already holds the named mutex, loads settings, applies any language argument,
' sets UICulture and the thread culture, and builds the title. LangString and GetError.Report
' depend on UICulture and SettingsFile, which are set there. JobBeforeClosing releases Pcd and
' then saves the window bounds with the settings.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Principal
Imports System.Resources
Imports System.Reflection
Imports System.IO
Imports TraceConfig.ViewModels
Imports TraceConfig.Services
Imports TraceConfig.Interfaces
Imports TraceConfig.Models
Namespace Utils
Module Mdl_Functions
    Public Pcd As ClsPcd
    Public VM As MainViewModel

    ''' <summary>
    ''' Resolved once, when the module is first used, so a service registered after that is not
    ''' seen.
    ''' </summary>
    Public MessageBox As IMessageBoxService = ServiceContainer.GetService(Of IMessageBoxService)()

    ''' <summary>
    ''' Set only in CanLoad and read by LangString and GetError.Report.
    ''' </summary>
    Public UICulture As String
    ''' <summary>
    ''' Set by CanLoad. SaveSettings writes to it, and GetError.Report puts its log in the same
    ''' folder.
    ''' </summary>
    Public SettingsFile As String

    ''' <summary>
    ''' Filled by InitArgs, which always adds a Language key, empty when no argument gives one.
    ''' </summary>
    Public StartParameter As Dictionary(Of String, String)

    ''' <summary>
    ''' Held for the life of the program, so the single-instance mutex is never collected.
    ''' </summary>
    Private appMutex As Mutex

    Public Function IsAdmin() As Boolean
        Dim identity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim principal = New WindowsPrincipal(identity)
        Return principal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    Public Function WindowTitle() As String
        Dim appVer As String
        Dim ver As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
        Dim first As String = ver.FileMinorPart
        Dim second As String = ver.FileBuildPart
        appVer = $" {first}.{second}"
        If IsAdmin() = True Then
            Return $"{LangString("Home")} {appVer} (Administrator)"
        End If
        Return $"{LangString("Home")} {appVer}"
    End Function

    ''' <summary>
    ''' Language string aus Resource Lang holen
    ''' </summary>
    ''' <param name="s">Name of the string</param>
    ''' <returns>value of the String in Lang resource based on the choosen language</returns>
    Public Function LangString(s As String) As String
        Try
            ' While UICulture is still Nothing, GetCultureInfo throws and the Catch returns
            ' Nothing. An unknown key also yields Nothing.
            Return My.Resources.Lang.ResourceManager.GetString(s, CultureInfo.GetCultureInfo(UICulture))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' check if can load
    ''' </summary>
    Public Function CanLoad() As Boolean
        Dim ThisMethod As String = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            Pcd = New ClsPcd()
            VM = New MainViewModel()
            Dim IsAppAlreadyRunning As Boolean = False
            ' The last argument is True only when this call created the named mutex. False means
            ' another process already holds it, so loading stops.
            appMutex = New Mutex(True, "Tracefield Configurator", IsAppAlreadyRunning)
            If IsAppAlreadyRunning = False Then
                Return False
            End If

            Dim commonPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
            ' The settings folder is created under the common documents folder if it does not
            ' exist yet.
            Dim newPath As String = Path.Combine(commonPath, "Hexagon\PCDQDAS")
            If Not Directory.Exists(newPath) Then
                Directory.CreateDirectory(newPath)
            End If
            SettingsFile = Path.Combine(newPath, "Settings_TrConfigurator.json")
            ' If this returns Nothing, reading Language below throws, and the general Catch
            ' reports the error and returns False.
            VM.AppSettings = JsonHandling.GetAppSettings(SettingsFile, False)

            If Not String.IsNullOrEmpty(StartParameter("Language")) Then
                ' "Deutsch" or "German" in any case selects Deutsch. Any other non-empty value,
                ' such as "fr", selects English. An empty argument keeps the stored setting.
                If StartParameter("Language").Equals("Deutsch", StringComparison.CurrentCultureIgnoreCase) Or StartParameter("Language").Equals("German", StringComparison.CurrentCultureIgnoreCase) Then
                    VM.AppSettings.Language = "Deutsch"
                Else
                    VM.AppSettings.Language = "English"
                End If
            End If
            ' GetUiCulture gives Nothing only for a Nothing language, and en-US is then used.
            UICulture = If(GetUiCulture(VM.AppSettings.Language), "en-US")
            ChangeCulture(UICulture)
            ' The title is built after the culture is set, because LangString needs UICulture.
            VM.Title = WindowTitle()
            Return True

        Catch uax As UnauthorizedAccessException
            MessageBox.Show(uax.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.Close)
        Catch ex As Exception
            GetError.Report(ex)
        End Try
        ' Reached only after one of the catches. The mutex case returns earlier.
        Return False
    End Function
    ''' <summary>
    ''' Anything other than "Deutsch" in any case, including an empty string, maps to en-US.
    ''' </summary>
    Public Function GetUiCulture(lang As String) As String
        If lang Is Nothing Then
            Return Nothing
        ElseIf lang.Equals("Deutsch", StringComparison.CurrentCultureIgnoreCase) Then
            Return "de-DE"
        Else
            Return "en-US"
        End If
    End Function

    Public Function ChangeCulture(targetCulture As String) As Boolean
        Try
            Dim currentWinCulture As String = CultureInfo.CurrentCulture.Name
            ' Only the current thread's cultures change, and only when the name differs. For
            ' example, an already current "de-DE" is left as it is.
            If Not currentWinCulture.Equals(targetCulture) Then
                Dim newCulture = New CultureInfo(targetCulture)
                Thread.CurrentThread.CurrentCulture = newCulture
                Thread.CurrentThread.CurrentUICulture = newCulture
            End If
            Return True
        Catch ex As Exception
            ' An unknown culture name throws here, is reported, and makes the function return
            ' False.
            GetError.Report(ex)
        End Try
        Return False
    End Function
    Public Sub JobBeforeClosing()
        ReleasePcd()
        SaveSettings()

    End Sub
    Public Sub SaveSettings()
        Try
            ' Nothing is saved when there is no main window.
            Dim win As System.Windows.Window = VM.View.MainWindow
            If Not win Is Nothing Then
                ' The window's Double coordinates are rounded to whole pixels for the Integer
                ' rectangle.
                VM.AppSettings.WinBounds = New Drawing.Rectangle(win.Left, win.Top, win.Width, win.Height)
                Dim appRoot As New Models.Root() With {
                    .TraceFieldConfigurator = VM.AppSettings
                }
                ' The same Root wrapper that GetAppSettings reads is written, and append is left
                ' False, so the file is overwritten.
                JsonHandling.WriteJsonFile(SettingsFile, appRoot)
            End If
        Catch ex As Exception
            GetError.Report(ex)
        End Try
    End Sub
    Public Sub InitArgs()
        StartParameter = New Dictionary(Of String, String) From {
            {"Language", ""}
        }
        Dim args() = Environment.GetCommandLineArgs
        Dim item1 As String
        Dim item2 As String
        ' Each argument is split at its first colon. The executable path "C:\app.exe" gives the
        ' key "C" and is ignored, and "Language:en:x" gives the value "en:x". A later Language
        ' argument overrides an earlier one.
        For Each arg As String In args
            If arg.Contains(":") Then
                item1 = arg.Substring(0, arg.IndexOf(":"))
                item2 = arg.Substring(arg.IndexOf(":") + 1)
                If item1.Equals("Language", StringComparison.InvariantCultureIgnoreCase) Then
                    StartParameter("Language") = item2
                End If
            End If
        Next
    End Sub

End Module
End Namespace
