Imports PCDLRN
Imports TraceConfig.Utils
Imports Xunit

Public Class PcdmisModuleTests
    Private ReadOnly Box As New RecordingMessageBox

    Public Sub New()
        Mdl_Functions.Pcd = New ClsPcd
        Mdl_Functions.MessageBox = Box
    End Sub

    <Fact>
    Public Sub SymbolComesFromCommandTypeOrSegmentType()
        Dim tolerance = New Command With {.Type = OBTYPE.ISO_TOLERANCE_COMMAND}
        tolerance.SetToggleString(7, ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)
        Dim unknownSegment = New Command With {.Type = OBTYPE.ISO_TOLERANCE_COMMAND}
        unknownSegment.SetToggleString(1, ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)

        Assert.Equal("⌀", Mdl_PCDMIS.GetSymbol(Feature("CIR1")))
        Assert.Equal("⌘", Mdl_PCDMIS.GetSymbol(New Command With {.Type = OBTYPE.GAGE_FEATURE}))
        Assert.Equal("⌊", Mdl_PCDMIS.GetSymbol(tolerance, True))
        Assert.Equal("", Mdl_PCDMIS.GetSymbol(tolerance))
        Assert.Equal("", Mdl_PCDMIS.GetSymbol(unknownSegment, True))
    End Sub

    <Fact>
    Public Sub ReferencedFeatureOfGageKeepsItsBracketAndOfDimensionComesFromItsDimensionCommand()
        Dim gage = New Command With {.Type = OBTYPE.GAGE_FEATURE, .ID = "GAGE1", .DisplayID = "GAGE1[2]"}
        gage.PutText("PLN1", ENUM_FIELD_TYPES.REF_ID, 1)
        Dim dimension = New Command With {.Type = OBTYPE.DIMENSION_2D_DISTANCE, .DimensionCommand = New DimensionCmd(Feature("CIR1"))}

        Assert.Equal("PLN1[2]", Mdl_PCDMIS.GetRefFeatID(gage, 1))
        Assert.Equal("", Mdl_PCDMIS.GetRefFeatID(gage, 2))
        Assert.Equal("CIR1", Mdl_PCDMIS.GetRefFeatID(dimension, 1))
        Assert.Null(Mdl_PCDMIS.GetRefFeatID(dimension, 2))
    End Sub

    <Fact>
    Public Sub BracketedIdsLoseTheirBrackets()
        Assert.Equal("DIM1[5]", Mdl_PCDMIS.GetID("DIM1[3]", 5))
        Assert.Equal("DIM1[3]", Mdl_PCDMIS.GetID("DIM1[3]", 5, False))
        Assert.Equal("CIR1", Mdl_PCDMIS.GetFeat("CIR1[2]"))
        Assert.Null(Mdl_PCDMIS.GetFeat(Nothing))
    End Sub

    <Fact>
    Public Sub ReferencedFeaturesAreAddedOnce()
        Dim dimension = New Command With {.Type = OBTYPE.DIMENSION_2D_DISTANCE,
                                          .DimensionCommand = New DimensionCmd(Feature("CIR1"), Feature("PLN1"), Feature("CIR1"))}
        Dim cached = New PcdCmd With {.Feats = New List(Of String) From {"PLN1"}}
        Mdl_Functions.Pcd.Cmd = dimension

        Mdl_PCDMIS.AddRefFeatures(dimension, cached)

        Assert.Equal({"PLN1", "CIR1"}, cached.Feats)
    End Sub
End Class
