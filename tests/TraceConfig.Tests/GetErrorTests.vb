Imports System.IO
Imports TraceConfig.Utils
Imports Xunit

Public Class GetErrorTests
    Private ReadOnly Box As New RecordingMessageBox
    Private ReadOnly Dir As String = TempFolder.Make()
    Private ReadOnly LogFile As String = Path.Combine(Dir, "Error_Tracefield Configurator.txt")

    Public Sub New()
        Mdl_Functions.MessageBox = Box
        Mdl_Functions.UICulture = "en-US"
        Mdl_Functions.SettingsFile = Path.Combine(Dir, "Settings_TrConfigurator.json")
    End Sub

    Private Shared Function Thrown(message As String) As Exception
        Try
            Throw New InvalidOperationException(message)
        Catch ex As Exception
            Return ex
        End Try
    End Function

    <Fact>
    Public Sub ErrorIsLoggedBesideTheSettingsFile()
        GetError.p(Thrown("routine not found"), False)

        Assert.Empty(Box.Shown)
        Assert.Contains("routine not found", File.ReadAllText(LogFile))
    End Sub
End Class
