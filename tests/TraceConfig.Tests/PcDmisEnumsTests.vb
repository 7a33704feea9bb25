Imports System.IO
Imports PCDLRN
Imports TraceConfig.Utils
Imports Xunit

Public Class PcDmisEnumsTests
    Private ReadOnly Box As New RecordingMessageBox
    ''' <summary>
    ''' DimensionCommand keeps state between calls on the same Reader: a start line gives Nothing
    ''' and hands its ID, features and datums to the axis lines after it, so each test feeds its
    ''' commands to one Reader in routine order.
    ''' </summary>
    Private ReadOnly Reader As New PcDmisEnums

    Public Sub New()
        Mdl_Functions.Pcd = New ClsPcd
        Mdl_Functions.MessageBox = Box
        Mdl_Functions.UICulture = "en-US"
        Mdl_Functions.SettingsFile = Path.Combine(TempFolder.Make(), "Settings_TrConfigurator.json")
    End Sub

    Private Shared Function Dimension(type As OBTYPE, id As String, dimCmd As DimensionCmd) As Command
        ' ID and DisplayID get the same text; axis lines are given ID "", and the records expected
        ' for them carry the ID of their start line.
        Return New Command With {.Type = type, .ID = id, .DisplayID = id, .IsDimension = True, .DimensionCommand = dimCmd}
    End Function

    ''' <summary>
    ''' Makes a tolerance command named FCF1 with its segment type in SEGMENT_TYPE index 1; each
    ''' tuple's Part is the typeIndex, so "" stores what GetText reads and "SEG=1" or "SIZE" stores
    ''' what GetTextEx reads with that part.
    ''' </summary>
    Private Shared Function Tolerance(type As OBTYPE, segmentType As Integer, ParamArray fields As (Field As ENUM_FIELD_TYPES, Index As Integer, Part As String, Text As String)()) As Command
        Dim cmd = Dimension(type, "FCF1", Nothing)
        ' The number is stored as text and read back through Val by GetToggleValue.
        cmd.SetToggleString(segmentType, ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)
        For Each f In fields
            cmd.PutText(f.Text, f.Field, f.Index, f.Part)
        Next
        Return cmd
    End Function

    Private Shared Function Summary(d As ClassDimension) As String
        ' Nothing and "" both print as empty, so a record with only ID LOC2 and Feat1 CIR1 reads
        ' "LOC2|CIR1||||||": seven bars for eight fields, the last being an empty DimensionType.
        Return $"{d.ID}|{d.Feat1}|{d.Feat2}|{d.Feat3}|{d.Datum1}|{d.Datum2}|{d.Datum3}|{d.DimensionType}"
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
        ' Datum3 stays Nothing because the start line set only Datum1 and Datum2.
        Assert.Equal({"A", "B", Nothing}, {d.Datum1, d.Datum2, d.Datum3})
        Assert.Equal("DIMENSION_X_LOCATION", d.DimensionType)
        Assert.Equal("LOC1 - DIMENSION_X_LOCATION", d.ToString())
    End Sub

    <Fact>
    Public Sub TruePositionAxisTakesItsStartLineAndAPlainDimensionItsOwnRecord()
        Dim start = Dimension(OBTYPE.DIMENSION_TRUE_START_POSITION, "TP1", New DimensionCmd(Feature("CIR1"), Feature("CIR2")) With {.Datum1 = "A"})
        Dim axis = Dimension(OBTYPE.DIMENSION_TRUE_DIAM_LOCATION, "", New DimensionCmd With {.IsTruePosAxis = True})
        ' A dimension that is not an axis line keeps its own ID, features and datum even when it
        ' follows a true position start.
        Dim distance = Dimension(OBTYPE.DIMENSION_2D_DISTANCE, "DIST1", New DimensionCmd(Feature("PLN1"), Feature("PLN2")) With {.Datum1 = "B"})

        Assert.Null(Reader.DimensionCommand(start))
        Assert.Equal("TP1|CIR1|CIR2||A|||DIMENSION_TRUE_DIAM_LOCATION", Summary(Assert.Single(Reader.DimensionCommand(axis))))
        Assert.Equal("DIST1|PLN1|PLN2||B|||DIMENSION_2D_DISTANCE", Summary(Assert.Single(Reader.DimensionCommand(distance))))
    End Sub

    <Fact>
    Public Sub ThicknessGageReportsItsLinesUntilItsEnd()
        Dim gage = New Command With {.Type = OBTYPE.THICKNESS_GAGE, .ID = "GAGE1", .DisplayID = "GAGE1"}
        Dim start = Dimension(OBTYPE.DIMENSION_START_LOCATION, "LOC2", New DimensionCmd(Feature("CIR1")) With {.Datum1 = "A"})
        Dim axisX = Dimension(OBTYPE.DIMENSION_X_LOCATION, "", New DimensionCmd With {.IsLocationAxis = True})
        Dim endLocation = Dimension(OBTYPE.DIMENSION_END_LOCATION, "", Nothing)
        Dim distance = Dimension(OBTYPE.DIMENSION_3D_DISTANCE, "DIST2", New DimensionCmd(Feature("PLN1"), Feature("PLN2")))
        Dim gageEnd = Dimension(OBTYPE.END_MEASURED_FEATURE, "", Nothing)

        Assert.Null(Reader.DimensionCommand(gage))
        Assert.Null(Reader.DimensionCommand(start))
        ' Inside the gage the record takes the start's ID and feature but not its datum A, and
        ' DimensionType stays empty.
        Assert.Equal("LOC2|CIR1||||||", Summary(Assert.Single(Reader.DimensionCommand(axisX))))
        Assert.Null(Reader.DimensionCommand(endLocation))
        Assert.Equal("DIST2|PLN1|PLN2|||||", Summary(Assert.Single(Reader.DimensionCommand(distance))))
        Assert.Null(Reader.DimensionCommand(gageEnd))
        ' After the gage's end, an axis line is read as usual again, with its DimensionType.
        Assert.Equal("DIMENSION_X_LOCATION", Assert.Single(Reader.DimensionCommand(axisX)).DimensionType)
    End Sub

    <Fact>
    Public Sub PositionToleranceGivesSizeDatumAndAxisRecords()
        ' Segment type 7 with a SIZE modifier, a shown datum size and an axis label yields, in
        ' this order, a size record holding the modifier, a datum size record holding the datum
        ' feature, an axis record and the POSITION record with the segment's datums.
        Dim position = Tolerance(OBTYPE.ISO_TOLERANCE_COMMAND, 7,
            (ENUM_FIELD_TYPES.REF_ID, 1, "", "CIR1"),
            (ENUM_FIELD_TYPES.SEGMENT_TOGGLE, 1, "", "SEG"),
            (ENUM_FIELD_TYPES.USE_SIZE, 1, "SIZE", "1"),
            (ENUM_FIELD_TYPES.MODIFIER_LIST, 1, "SIZE", "MMC"),
            (ENUM_FIELD_TYPES.SHOW_OPTIONS, 0, "DATUMSIZE", "2"),
            (ENUM_FIELD_TYPES.DATUM_FOS_FEATNAME, 1, "SIZE", "CIR9"),
            (ENUM_FIELD_TYPES.REPORT_LABEL_AXIS, 1, "SEG=1", "X" & vbLf & "TP"),
            (ENUM_FIELD_TYPES.REPORT_LABEL_ID, 1, "SEG=1", "CIR1" & vbLf),
            (ENUM_FIELD_TYPES.DATUM_ID, 1, "SEG=1", "A"),
            (ENUM_FIELD_TYPES.DATUM_ID, 2, "SEG=1", "B"))

        Dim dims = Reader.DimensionCommand(position).Select(AddressOf Summary)

        Assert.Equal({"FCF1|MMC||||||DIMENSION_TRUE_DF_LOCATION",
                      "FCF1|CIR9||||||DIMENSION_TRUE_D1_LOCATION",
                      "FCF1|CIR1||||||DIMENSION_TRUE_X_LOCATION",
                      "FCF1|CIR1|||A|B||POSITION"}, dims)
    End Sub

    <Fact>
    Public Sub ProfileAndFormTolerancesGiveSegmentRecords()
        ' Segment type 9 on the ASME command gives one PROFILE_SURFACE record with the segment's
        ' datum A.
        Dim profile = Tolerance(OBTYPE.ASME_TOLERANCE_COMMAND, 9,
            (ENUM_FIELD_TYPES.REF_ID, 1, "", "SURF1"),
            (ENUM_FIELD_TYPES.SEGMENT_TOGGLE, 1, "", "SEG"),
            (ENUM_FIELD_TYPES.DATUM_ID, 1, "SEG=1", "A"))
        profile.DimensionCommand = New DimensionCmd(Feature("SURF1"))
        ' Segment type 12 with two segments of two REF_IDs each gives four FLATNESS records, one
        ' per feature, in segment order.
        Dim form = Tolerance(OBTYPE.ISO_TOLERANCE_COMMAND, 12,
            (ENUM_FIELD_TYPES.REF_ID, 1, "", "PLN1"),
            (ENUM_FIELD_TYPES.REF_ID, 2, "", "PLN2"),
            (ENUM_FIELD_TYPES.SEGMENT_TOGGLE, 1, "", "SEG"),
            (ENUM_FIELD_TYPES.SEGMENT_TOGGLE, 2, "", "SEG"),
            (ENUM_FIELD_TYPES.REF_ID, 1, "SEG=1", "PLN1"),
            (ENUM_FIELD_TYPES.REF_ID, 2, "SEG=1", "PLN2"),
            (ENUM_FIELD_TYPES.REF_ID, 1, "SEG=2", "PLN3"),
            (ENUM_FIELD_TYPES.REF_ID, 2, "SEG=2", "PLN4"))

        Assert.Equal("FCF1|SURF1|||A|||PROFILE_SURFACE", Summary(Assert.Single(Reader.DimensionCommand(profile))))
        Assert.Equal({"PLN1", "PLN2", "PLN3", "PLN4"}, Reader.DimensionCommand(form).Select(Function(d) d.Feat1))
        Assert.All(Reader.DimensionCommand(form), Sub(d) Assert.Equal("FLATNESS", d.DimensionType))
    End Sub

    <Fact>
    Public Sub GagesAreReadAsCaliper()
        Dim gage = New Command With {.Type = OBTYPE.GAGE_FEATURE, .ID = "GAGE1", .DisplayID = "GAGE1", .IsConstructedFeature = True}
        gage.PutText("PLN1", ENUM_FIELD_TYPES.REF_ID, 1)
        ' 2117 has no OBTYPE member, so it is cast from the number; GAGE_FEATURE, with no
        ' DimensionCommand, takes its feature from REF_ID field 1, while this type's features come
        ' from its DimensionCommand.
        Dim distanceGage = New Command With {.Type = CType(2117, OBTYPE), .ID = "GAGE2", .DisplayID = "GAGE2", .IsConstructedFeature = True,
                                             .DimensionCommand = New DimensionCmd(Feature("CIR1"), Feature("CIR2"))}

        Assert.Equal("GAGE1|PLN1||||||CALIPER", Summary(Assert.Single(Reader.DimensionCommand(gage))))
        Assert.Equal("GAGE2|CIR1|CIR2|||||CALIPER", Summary(Assert.Single(Reader.DimensionCommand(distanceGage))))
    End Sub

    <Fact>
    Public Sub CommandThatFailsGivesEmptyListAndShowsTheError()
        Dim broken = Dimension(OBTYPE.DIMENSION_X_LOCATION, "LOC3", Nothing)

        ' The axis line has no DimensionCommand to read, so the call fails inside; the error is
        ' caught, shown once with the procedure name in angle brackets, and an empty list comes
        ' back rather than Nothing.
        Assert.Empty(Reader.DimensionCommand(broken))

        Assert.Contains("<DimensionCommand>", Assert.Single(Box.Shown).Message)
    End Sub
End Class
