Imports System.Collections.ObjectModel
Imports System.IO
Imports TraceConfig.Utils
Imports Xunit

Public Class JsonHandlingTests
    Private ReadOnly Box As New RecordingMessageBox
    Private ReadOnly Dir As String = TempFolder.Make()

    Public Sub New()
        Mdl_Functions.MessageBox = Box
    End Sub

    <Fact>
    Public Sub TraceNamesAreReadFromTraceFieldsFile()
        Dim file = Path.Combine(Dir, "TraceFields.json")
        IO.File.WriteAllText(file, "[""K0001"", ""K8504"", ""K8507/0""]")

        Dim names = JsonHandling.ReadJsonFile(Of ObservableCollection(Of String))(file)

        Assert.Equal({"K0001", "K8504", "K8507/0"}, names)
        Assert.Empty(Box.Shown)
    End Sub
End Class
