Imports System.Reflection
Imports PCDLRN
Imports TraceConfig.Models
Imports TraceConfig.Utils
Imports Xunit

Public Class PcdmisModuleTests
    Private ReadOnly Box As New RecordingMessageBox

    Public Sub New()
        ' A new ClsPcd per test, because the tests below fill its Cmd, Cmds and Command list and
        ' nothing may carry over.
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
        ' The tolerance's symbol depends on its segment type and appears only when the second
        ' argument is True; segment type 1 gives "" even then.
        Assert.Equal("⌊", Mdl_PCDMIS.GetSymbol(tolerance, True))
        Assert.Equal("", Mdl_PCDMIS.GetSymbol(tolerance))
        Assert.Equal("", Mdl_PCDMIS.GetSymbol(unknownSegment, True))
    End Sub

    <Fact>
    Public Sub ReferencedFeatureOfGageKeepsItsBracketAndOfDimensionComesFromItsDimensionCommand()
        Dim gage = New Command With {.Type = OBTYPE.GAGE_FEATURE, .ID = "GAGE1", .DisplayID = "GAGE1[2]"}
        gage.PutText("PLN1", ENUM_FIELD_TYPES.REF_ID, 1)
        Dim dimension = New Command With {.Type = OBTYPE.DIMENSION_2D_DISTANCE, .DimensionCommand = New DimensionCmd(Feature("CIR1"))}

        ' The bracket [2] from the gage's DisplayID is put on its REF_ID text; field 2 was never
        ' set and reads "", while a dimension's second feature lies past the end of its
        ' DimensionCmd and gives Nothing.
        Assert.Equal("PLN1[2]", Mdl_PCDMIS.GetRefFeatID(gage, 1))
        Assert.Equal("", Mdl_PCDMIS.GetRefFeatID(gage, 2))
        Assert.Equal("CIR1", Mdl_PCDMIS.GetRefFeatID(dimension, 1))
        Assert.Null(Mdl_PCDMIS.GetRefFeatID(dimension, 2))
    End Sub

    <Fact>
    Public Sub BracketedIdsLoseTheirBrackets()
        ' GetID puts the given number in the brackets unless the third argument is False; GetFeat
        ' drops the bracket part and passes Nothing on.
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

        ' CIR1 appears twice and PLN1 is already cached, so the list ends as PLN1 then CIR1 once:
        ' new features go after the cached ones and none is added twice.
        Mdl_PCDMIS.AddRefFeatures(dimension, cached)

        Assert.Equal({"PLN1", "CIR1"}, cached.Feats)
    End Sub

    <Fact>
    Public Sub TraceFieldWrittenAboveACommentIsReusedWhenSentAgain()
        Dim part As New PartProgram
        part.Commands.Add(OBTYPE.CIRCLE_FEATURE, False).ID = "CIR1"
        part.Commands.Add(OBTYPE.CIRCLE_FEATURE, False).IsComment = True
        part.Commands.Add(OBTYPE.DIMENSION_2D_DISTANCE, False).ID = "DIST1"
        Mdl_Functions.Pcd.Cmds = part.Commands
        For i = 1 To part.Commands.Count
            ' Index counts from 0, one less than the stub's position, which starts at 1.
            Mdl_Functions.Pcd.Command.Add(New PcdCmd With {.Cmd = part.Commands.Item(i), .ID = part.Commands.Item(i).ID, .Index = i - 1})
        Next
        ' SendTraceToPcd is not public, so it is found by reflection as a shared non-public method
        ' and invoked with Nothing as the target.
        Dim send = GetType(Mdl_PCDMIS).GetMethod("SendTraceToPcd", BindingFlags.NonPublic Or BindingFlags.Static)

        For Each value In {"1", "2"}
            Assert.True(send.Invoke(Nothing, {New ClsTarget With {.Dimension = "DIST1", .KName = "K8504", .KValue = value}}))
        Next

        ' After two sends exactly one trace field exists and it holds the second value, so the
        ' second send rewrote the first field instead of adding another.
        Dim traces = Enumerable.Range(1, part.Commands.Count).Select(Function(i) part.Commands.Item(i)).Where(Function(c) c.IsTraceField)
        Assert.Equal("2", Assert.Single(traces).GetText(ENUM_FIELD_TYPES.TRACE_VALUE, 0))
    End Sub
End Class
