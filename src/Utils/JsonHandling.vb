' Reads and writes JSON files with Newtonsoft.Json. GetAppSettings loads the settings object from
' inside a Root wrapper and writes defaults when the file is missing, empty or unparsable.
' ReadJsonFile and WriteJsonFile are generic helpers, and SaveSettings uses WriteJsonFile with the
' same Root shape. Every method shows its own errors in a message box instead of throwing to the
' caller.
Imports Newtonsoft.Json
Imports TraceConfig.Interfaces

Namespace Utils
Public Module JsonHandling

    ''' <summary>
    ''' A missing file, or getDefault True, writes default settings to sFile and overwrites any
    ''' existing file. A file that is not valid JSON is shown and then replaced with defaults, as
    ''' an empty one is. After any other caught failure a message is shown and Nothing is returned.
    ''' </summary>
    Public Function GetAppSettings(sFile As String, Optional getDefault As Boolean = False) As Models.Settings
        Dim ThisMethod As String = (New StackTrace).GetFrame(0).GetMethod.Name

        Try
            ' With Or, both tests are always evaluated. If either is true, a fresh Root wrapping
            ' default Settings is written, and its settings are returned without reading.
            If Not IO.File.Exists(sFile) Or getDefault = True Then
                Dim appRoot = New Models.Root(New Models.Settings())
                Dim jsonstring As String = JsonConvert.SerializeObject(appRoot, Formatting.Indented)
                IO.File.WriteAllText(sFile, jsonstring)
                Return appRoot.TraceFieldConfigurator
            End If
            Dim strJson As String = IO.File.ReadAllText(sFile)
            ' The recursive call passes getDefault True and so never parses, which means this
            ' cannot recurse again.
            If String.IsNullOrEmpty(strJson) Then Return GetAppSettings(sFile, True)
            Return JsonConvert.DeserializeObject(Of Models.Root)(strJson).TraceFieldConfigurator
        Catch uax As UnauthorizedAccessException
            Mdl_Functions.MessageBox.Show(uax.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        Catch ex As IO.FileNotFoundException
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        Catch ex As JsonException
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
            ' Recovery writes defaults. If that write fails too, the inner call reports it and
            ' returns Nothing.
            Return GetAppSettings(sFile, True)
        Catch ex As Exception
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' Reached only after the access, not-found or general catches above.
        Return Nothing

    End Function

    Public Function ReadJsonFile(Of T As New)(filePath As String) As T

        Dim ThisMethod As String = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            ' A missing file yields a new default T rather than an error.
            If Not IO.File.Exists(filePath) Then Return New T()

            Dim json As String = ""
            Using r As New IO.StreamReader(filePath)
                json = r.ReadToEnd()
                ' Returning inside Using still disposes the reader.
                If json.Length = 0 Then Return New T
                Return JsonConvert.DeserializeObject(Of T)(json, New JsonSerializerSettings With {
                    .Error = Sub(se, ev)
                                 ' Marks every deserialization error as handled, so malformed
                                 ' parts are skipped and the rest of the object is still filled.
                                 ev.ErrorContext.Handled = True
                             End Sub
                    })
            End Using

        Catch ex As Exception
            ' After this message the function ends without a Return, so the caller gets Nothing
            ' for a reference type T.
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function


    Public Sub WriteJsonFile(Of T As New)(filePath As String, objToWrite As T, Optional append As Boolean = False)
        Dim ThisMethod As String = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            ' An empty path writes nothing. With append True the text goes after any existing
            ' content; otherwise the file is overwritten.
            If filePath <> "" Then
                Using w As IO.StreamWriter = New IO.StreamWriter(filePath, append)
                    w.Write(JsonConvert.SerializeObject(objToWrite, Formatting.Indented))
                End Using
            End If
        Catch ex As Exception
            Mdl_Functions.MessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Module
End Namespace
