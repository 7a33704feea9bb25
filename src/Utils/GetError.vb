' Reports an exception in two ways: it optionally shows a message box, and it appends one line to
' an error log. The log is kept next to the settings file, so SettingsFile must be set first. If a
' LogFiles subfolder already exists there, the log goes into that subfolder. Any failure while
' reporting is shown in a message box and is never logged.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports TraceConfig.Interfaces

Namespace Utils
Module GetError

    <DebuggerStepThrough()> _
     Public Sub Report(exception As Exception, Optional showMsg As Boolean = True,
                                     <CallerMemberName> Optional prcName As String = Nothing)
        ' Frame 0 is Report itself, so this is used as the caption if reporting fails.
        Dim ThisMethod As String = (New StackTrace).GetFrame(0).GetMethod.Name

        Dim prgName As String = "Tracefield Configurator"
        Try
            ' The slashes in the format are the culture's date separator, so under de-DE they come
            ' out as dots. Before UICulture is set, en-US is used, as in CanLoad.
            Dim datum As String = Date.Now.ToString("MM/dd/yyyy HH:mm:ss", New CultureInfo(If(UICulture, "en-US")))
            ' StackTrace is Nothing for an exception that was never thrown, and then this line
            ' fails into the outer Catch.
            Dim stackInfo As String = exception.StackTrace.ToString
            If stackInfo.Contains("\"c) Then
                stackInfo = ($" ({stackInfo.Remove(0, stackInfo.LastIndexOf("\"c) + 1)})").Replace(vbNewLine, "")
            End If
            Dim ver As String = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location).FileVersion
            Dim verShort As String = ver.Substring(ver.IndexOf("."c) + 1)
            Dim msg As String = $"{exception.Message}{stackInfo}".Replace(vbNewLine, "; ")

            'Show Error Message
            If showMsg = True Then
                Dim msg1 As String = $"<{prcName}>{vbNewLine}{vbNewLine}{msg}"
                Mdl_Functions.MessageBox.Show(msg1, $"{prgName} {verShort}", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

            'Write ERROR log file
            Dim logDir As String = System.IO.Path.GetDirectoryName(SettingsFile)
            If Not Directory.Exists(logDir) Then
                Directory.CreateDirectory(logDir)
            End If

            If Directory.Exists($"{logDir}\LogFiles") Then logDir = $"{logDir}\LogFiles"

            Dim logFile As New FileInfo(Path.Combine(logDir, $"Error_{prgName}.txt"))
            ' A log larger than 5 MB is deleted, so the next lines start it again with a header.
            If File.Exists(logFile.FullName) AndAlso logFile.Length / (1024 * 1024) > 5 Then
                logFile.Delete()
                Threading.Thread.Sleep(200)
            End If
            ' A new or empty log gets the header line once before entries are appended.
            If Not logFile.Exists OrElse logFile.Length <= 0 Then
                Using writer As StreamWriter = New StreamWriter(logFile.FullName)
                    writer.Write($"/// Debug for {prgName} ///{Environment.NewLine}")
                End Using
            End If

            Using writer As StreamWriter = New StreamWriter(logFile.FullName, True)
                writer.WriteLine($"{datum}; Version {ver}; {msg}")
            End Using

        Catch ex As Exception
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Module

End Namespace
