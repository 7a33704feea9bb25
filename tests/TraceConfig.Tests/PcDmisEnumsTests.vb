Imports System.IO
Imports PCDLRN
Imports TraceConfig.Utils
Imports Xunit

Public Class PcDmisEnumsTests
    Private ReadOnly Box As New RecordingMessageBox
    Private ReadOnly Reader As New PcDmisEnums

    Public Sub New()
        Mdl_Functions.Pcd = New ClsPcd
        Mdl_Functions.MessageBox = Box
        Mdl_Functions.UICulture = "en-US"
        Mdl_Functions.SettingsFile = Path.Combine(TempFolder.Make(), "Settings_TrConfigurator.json")
    End Sub

    Private Shared Function Feature(id As String) As Command
        Return New Command With {.Type = OBTYPE.CIRCLE_FEATURE, .ID = id, .DisplayID = id}
    End Function

    Private Shared Function Dimension(type As OBTYPE, id As String, dimCmd As DimensionCmd) As Command
        Return New Command With {.Type = type, .ID = id, .DisplayID = id, .IsDimension = True, .DimensionCommand = dimCmd}
    End Function

    <Fact>
    Public Sub LocationDimensionReportsItsAxisUnderTheStartLine()
        Dim start = Dimension(OBTYPE.DIMENSION_START_LOCATION, "LOC1", New DimensionCmd(Feature("CIR1")) With {.Datum1 = "A", .Datum2 = "B"})
        Dim axisX = Dimension(OBTYPE.DIMENSION_X_LOCATION, "", New DimensionCmd With {.IsLocationAxis = True})

        Assert.Null(Reader.DimensionCommand(start))
        Dim dims = Reader.DimensionCommand(axisX)

        Dim d = Assert.Single(dims)
        Assert.Equal("LOC1", d.ID)
        Assert.Equal("CIR1", d.Feat1)
        Assert.Equal({"A", "B", Nothing}, {d.Datum1, d.Datum2, d.Datum3})
        Assert.Equal("DIMENSION_X_LOCATION", d.DimensionType)
    End Sub
End Class
