Imports System.Collections.ObjectModel
Imports System.IO
Imports TraceConfig.Models
Imports TraceConfig.Utils
Imports Xunit

Public Class JsonHandlingTests
    Private ReadOnly Box As New RecordingMessageBox
    ''' <summary>
    ''' Dir is made per instance, so files from one test never meet another's.
    ''' </summary>
    Private ReadOnly Dir As String = TempFolder.Make()

    Public Sub New()
        Mdl_Functions.MessageBox = Box
    End Sub

    <Fact>
    Public Sub TraceNamesAreReadFromTraceFieldsFile()
        Dim file = Path.Combine(Dir, "TraceFields.json")
        ' Doubled quotes stand for one, so the file holds a JSON array of three strings.
        IO.File.WriteAllText(file, "[""K0001"", ""K8504"", ""K8507/0""]")

        Dim names = JsonHandling.ReadJsonFile(Of ObservableCollection(Of String))(file)

        Assert.Equal({"K0001", "K8504", "K8507/0"}, names)
        Assert.Empty(Box.Shown)
    End Sub

    <Fact>
    Public Sub MissingOrEmptyFileGivesNewObject()
        Dim empty = Path.Combine(Dir, "empty.json")
        IO.File.WriteAllText(empty, "")

        ' A missing file and a zero-length one both give a new, empty collection and no message.
        Assert.Empty(JsonHandling.ReadJsonFile(Of ObservableCollection(Of String))(Path.Combine(Dir, "missing.json")))
        Assert.Empty(JsonHandling.ReadJsonFile(Of ObservableCollection(Of String))(empty))
        Assert.Empty(Box.Shown)
    End Sub

    <Fact>
    Public Sub MemberThatFailsToConvertIsSkipped()
        Dim file = Path.Combine(Dir, "target.json")
        ' UidHi gets text that cannot convert to its number; only that member is skipped and keeps
        ' its default 0, while Dimension before it and KName after it are still read.
        IO.File.WriteAllText(file, "{""Dimension"": ""LOC1"", ""UidHi"": ""not a number"", ""KName"": ""K8504""}")

        Dim target = JsonHandling.ReadJsonFile(Of ClsTarget)(file)

        Assert.Equal("LOC1", target.Dimension)
        Assert.Equal(0, target.UidHi)
        Assert.Equal("K8504", target.KName)
    End Sub

    <Fact>
    Public Sub WriteReplacesTheFileAndSkipsAnEmptyPath()
        Dim file = Path.Combine(Dir, "trace.json")

        JsonHandling.WriteJsonFile(file, New Trace With {.KName = "K8507", .Msg = "A long message", .KValue = "12"})
        ' Each write replaces the whole file, so Msg from the first write is gone and reads
        ' Nothing after the second.
        JsonHandling.WriteJsonFile(file, New Trace With {.KName = "K8504"})
        ' An empty path writes nothing and shows no message.
        JsonHandling.WriteJsonFile("", New Trace With {.KName = "K0"})

        Assert.Equal("K8504", JsonHandling.ReadJsonFile(Of Trace)(file).KName)
        Assert.Null(JsonHandling.ReadJsonFile(Of Trace)(file).Msg)
        Assert.Empty(Box.Shown)
    End Sub
End Class
