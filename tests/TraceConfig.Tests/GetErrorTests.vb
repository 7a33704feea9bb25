Imports System.IO
Imports TraceConfig.Utils
Imports Xunit

Public Class GetErrorTests
    Private ReadOnly Box As New RecordingMessageBox
    ''' <summary>
    ''' Field initializers run per instance, so each test gets its own folder; the log name sits in
    ''' the same folder as SettingsFile because Report writes the log beside it.
    ''' </summary>
    Private ReadOnly Dir As String = TempFolder.Make()
    Private ReadOnly LogFile As String = Path.Combine(Dir, "Error_Tracefield Configurator.txt")
    Private Const Header As String = "/// Debug for Tracefield Configurator ///"

    Public Sub New()
        Mdl_Functions.MessageBox = Box
        Mdl_Functions.UICulture = "en-US"
        Mdl_Functions.SettingsFile = Path.Combine(Dir, "Settings_TrConfigurator.json")
    End Sub

    ''' <summary>
    ''' Throwing and catching gives an exception with a stack trace, as a caught error in the
    ''' program would have.
    ''' </summary>
    Private Shared Function Thrown(message As String) As Exception
        Try
            Throw New InvalidOperationException(message)
        Catch ex As Exception
            Return ex
        End Try
    End Function

    <Fact>
    Public Sub ErrorIsLoggedBesideTheSettingsFile()
        ' False logs the error without showing it, so Box.Shown stays empty.
        GetError.Report(Thrown("routine not found"), False)

        Assert.Empty(Box.Shown)
        Assert.Contains("routine not found", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub ErrorBeforeTheCultureIsSetIsStillLogged()
        Mdl_Functions.UICulture = Nothing

        GetError.Report(Thrown("settings could not be loaded"), False)

        Assert.Empty(Box.Shown)
        Assert.Contains("settings could not be loaded", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub LogHasHeaderAndOneLinePerError()
        GetError.Report(Thrown("first"), False)
        GetError.Report(Thrown("second"), False)

        Dim lines = File.ReadAllLines(LogFile)
        ' The first write puts the Header line in, then each Report adds one line: two errors give
        ' three lines.
        Assert.Equal(3, lines.Length)
        Assert.Equal(Header, lines(0))
        Assert.Contains("first", lines(1))
        Assert.Contains("second", lines(2))
    End Sub

    <Fact>
    Public Sub LogOverFiveMiBStartsAgain()
        ' The limit is 5 * 1024 * 1024 = 5,242,880 bytes; ten more puts the file over it, so
        ' Report starts the file again with only Header and the new error, two lines.
        File.WriteAllText(LogFile, New String("x"c, 5 * 1024 * 1024 + 10))

        GetError.Report(Thrown("after"), False)

        Dim lines = File.ReadAllLines(LogFile)
        Assert.Equal(2, lines.Length)
        Assert.Equal(Header, lines(0))
    End Sub

    <Fact>
    Public Sub ShownErrorNamesTheProcedureAndTheMessage()
        GetError.Report(Thrown("no routine open"), True, "SendTrace_Execute")

        Dim shown = Assert.Single(Box.Shown)
        Assert.StartsWith("<SendTrace_Execute>", shown.Message)
        Assert.Contains("no routine open", shown.Message)
    End Sub
End Class
