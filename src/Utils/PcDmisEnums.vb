' Converts measurement program commands from the PCDLRN library into ClassDimension records,
' taking one command per call in program order. Each record holds an ID, up to three referenced
' features, up to three datums and a dimension type label. DimensionCommand is the entry point and
' routes caliper-style constructed features, geometric tolerance commands, thickness gage blocks
' and classic dimension blocks to separate handling. Thickness gage and classic dimensions arrive
' as a start command followed by one command per axis, so the start command's ID, features and
' datums are cached in instance fields and copied into each later axis record. One instance must
' therefore see the whole command sequence. Geometric tolerance commands are expanded by
' GetGeoTolValues, which first counts elements, segments, datums and axis labels through
' GeoParamLesen and then walks those counts with the text-field helpers.
Imports System.Text.RegularExpressions
Imports TraceConfig.Mdl_Functions
Namespace Utils


Public Class PcDmisEnums
  ''' <summary>
  ''' Holds the start command's DisplayID inside a thickness gage block; each X, Y or Z record in
  ''' that block takes its ID from here.
  ''' </summary>
  Private tmpID As String
  ''' <summary>
  ''' Referenced features of the latest start command. Both the thickness gage path and the classic
  ''' start/axis path write these three fields, so whichever start came last supplies the features
  ''' for the axis records that follow.
  ''' </summary>
  Private tmpFeat1 As String
  Private tmpFeat2 As String
  Private tmpFeat3 As String
  ''' <summary>
  ''' Datums of the latest classic start command, read from Pcd.DimCmd while that command is
  ''' current. Thickness gage records never set datums.
  ''' </summary>
  Private tmpDatum1 As String
  Private tmpDatum2 As String
  Private tmpDatum3 As String
  ''' <summary>
  ''' DisplayID of the latest classic start, true position start or temperature read command, used
  ''' as the ID of the axis records that follow it.
  ''' </summary>
  Private tmpDimensionID As String
  ''' <summary>
  ''' Set to True by a THICKNESS_GAGE command and cleared only by a later END_MEASURED_FEATURE
  ''' dimension command. While it is set, dimension commands go through the thickness gage branch
  ''' before anything else.
  ''' </summary>
  Private IsthicknessGage As Boolean
  ''' <summary>
  ''' Filled by GeoParamLesen. ElementsCount, SegmentsCount and DatumsCount are counts used as loop
  ''' limits starting at 1. AxisCount is the upper bound of a 0-based label array, so three axis
  ''' labels give 2.
  ''' </summary>
  Structure GeoStructur
    Dim ElementsCount As Integer
    Dim SegmentsCount As Integer
    Dim DatumsCount As Integer
    Dim AxisCount As Integer

  End Structure

  Private Dimensions As CollectionDimensions
  ''' <summary>
  ''' Refilled by GeoParamLesen at the start of each GetGeoTolValues call and read by that call's
  ''' loops.
  ''' </summary>
  Private GeoParameters As GeoStructur


  ''' <summary>
  ''' Returns the records for one command. Nothing means the command was absorbed: a start command
  ''' cached for later axis lines, a thickness gage marker, or one of its end markers. An empty list
  ''' means no record applies, which also covers the error path. Callers must test for Nothing
  ''' before iterating.
  ''' </summary>
  Public Function DimensionCommand(ByVal cmmd As PCDLRN.Command) As List(Of ClassDimension)

    Try
      Dim ClassDimsList As New List(Of ClassDimension)


      Dimensions = New CollectionDimensions

      ' A thickness gage command produces no record of its own; it only switches the dimension
      ' commands that follow into the thickness gage branch.
      If cmmd.Type = PCDLRN.OBTYPE.THICKNESS_GAGE Then
        IsthicknessGage = True
        Return Nothing
      End If
      ' For constructed features other than datum definitions, only the caliper case is handled
      ' here; any other constructed type falls through to the dimension test below.
      If cmmd.IsConstructedFeature = True And cmmd.Type <> PCDLRN.OBTYPE.DATDEF_COMMAND Then

        Select Case cmmd.Type
          ' The raw type value 2117 and GAGE_FEATURE each yield one CALIPER record. For
          ' GAGE_FEATURE, GetRefFeatID reads the features from the REF_ID text fields.
          Case CType(2117, PCDLRN.OBTYPE), PCDLRN.OBTYPE.GAGE_FEATURE
            Dim ClassDimension As New ClassDimension
            With ClassDimension
              .ID = cmmd.DisplayID
              .Feat1 = GetRefFeatID(cmmd, 1)
              .Feat2 = GetRefFeatID(cmmd, 2)
              .Feat3 = GetRefFeatID(cmmd, 3)
              .DimensionType = "CALIPER"
            End With
            ClassDimsList.Add(ClassDimension)
            Return ClassDimsList
        End Select


      End If
      If cmmd.IsDimension = True And cmmd.Type <> PCDLRN.OBTYPE.DATDEF_COMMAND Then
        ' Stored in shared module state before routing, so the IsLocationAxis, IsTruePosAxis and
        ' Datum reads below all refer to this command's dimension object.
        Pcd.DimCmd = cmmd.DimensionCommand
        Select Case cmmd.Type
          Case PCDLRN.OBTYPE.ISO_TOLERANCE_COMMAND, PCDLRN.OBTYPE.ASME_TOLERANCE_COMMAND
            Dim GeoTolList As New List(Of ClassDimension)
            ' The segment-1 type toggle chooses which sections GetGeoTolValues builds. GeoDimType
            ' maps the same values to names; for example, 7 is POSITION. Values outside 2 to 15
            ' leave GeoTolList empty, so nothing is added.
            Dim GeoTolType As Integer = cmmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)
            Select Case GeoTolType
              Case 7
                ' Position: size features, datum features and one summary record per element and
                ' axis label.
                GeoTolList = GetGeoTolValues(cmmd, True, True, False, True, False)
              Case 8, 9
                ' Values 8 and 9: datum features plus one record per segment and element, with no
                ' size features.
                GeoTolList = GetGeoTolValues(cmmd, False, True, False, False, True)
              Case 2 To 6, 10 To 15
                ' Remaining characteristics: size features, datum features and one record per
                ' segment and element.
                GeoTolList = GetGeoTolValues(cmmd, True, True, True, False, False)
            End Select
            For i As Integer = 0 To GeoTolList.Count - 1
              ClassDimsList.Add(GeoTolList(i))
            Next
          ' ISO and ASME size commands add no records, so the list returned below stays empty.
          Case PCDLRN.OBTYPE.ISO_SIZE_COMMAND
            Dim ModeType As Integer = cmmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.MODE_TYPE, 0)
          Case PCDLRN.OBTYPE.ASME_SIZE_COMMAND
          Case Else
            ' Inside a thickness gage block, each dimension command is handled here and returns
            ' before the classic logic below runs.
            If IsthicknessGage Then
              Select Case cmmd.Type
                ' An end location closes an axis group without producing a record.
                ' END_MEASURED_FEATURE ends the whole block and clears the flag.
                Case PCDLRN.OBTYPE.DIMENSION_END_LOCATION
                  Return Nothing
                Case PCDLRN.OBTYPE.END_MEASURED_FEATURE
                  IsthicknessGage = False
                  Return Nothing
                Case Else
                  Select Case cmmd.Type
                    ' The start location only caches the ID and features for the axis lines that
                    ' follow it.
                    Case PCDLRN.OBTYPE.DIMENSION_START_LOCATION
                      tmpID = cmmd.DisplayID
                      tmpFeat1 = GetRefFeatID(cmmd, 1)
                      tmpFeat2 = GetRefFeatID(cmmd, 2)
                      tmpFeat3 = GetRefFeatID(cmmd, 3)
                      Return Nothing
                    Case PCDLRN.OBTYPE.DIMENSION_X_LOCATION, PCDLRN.OBTYPE.DIMENSION_Y_LOCATION, PCDLRN.OBTYPE.DIMENSION_Z_LOCATION, PCDLRN.OBTYPE.DIMENSION_3D_DISTANCE
                      Dim ClassDimension As New ClassDimension
                      With ClassDimension
                        ' A 3D distance caches its own ID and features first and then reads them
                        ' back exactly as an axis line does.
                        If cmmd.Type = PCDLRN.OBTYPE.DIMENSION_3D_DISTANCE Then
                          tmpID = cmmd.DisplayID
                          tmpFeat1 = GetRefFeatID(cmmd, 1)
                          tmpFeat2 = GetRefFeatID(cmmd, 2)
                          tmpFeat3 = GetRefFeatID(cmmd, 3)
                        End If
                        .ID = tmpID
                        .Feat1 = tmpFeat1
                        .Feat2 = tmpFeat2
                        .Feat3 = tmpFeat3
                      End With
                      ' Thickness gage records leave DimensionType and the datums unset.
                      ClassDimsList.Add(ClassDimension)
                  End Select
                  ' Any other type inside the block reaches this point with an empty list.
                  Return ClassDimsList
              End Select
            End If
            ' Header commands of a classic dimension cache their ID, features and datums and
            ' return Nothing. The axis commands that follow are recognised through IsLocationAxis
            ' or IsTruePosAxis and copy this cache. Example: a start LOC1 on CIR1 followed by two
            ' axis commands yields two records, both with ID LOC1 and Feat1 CIR1, each labelled by
            ' DimType from its own axis command type.
            If cmmd.Type = PCDLRN.OBTYPE.DIMENSION_START_LOCATION Or cmmd.Type = PCDLRN.OBTYPE.DIMENSION_TRUE_START_POSITION Or cmmd.Type = PCDLRN.OBTYPE.READ_TEMPERATURE Then

              tmpDimensionID = cmmd.DisplayID
              tmpFeat1 = GetRefFeatID(cmmd, 1)
              tmpFeat2 = GetRefFeatID(cmmd, 2)
              tmpFeat3 = GetRefFeatID(cmmd, 3)

              tmpDatum1 = Mdl_Functions.Pcd.DimCmd.Datum1
              tmpDatum2 = Mdl_Functions.Pcd.DimCmd.Datum2
              tmpDatum3 = Mdl_Functions.Pcd.DimCmd.Datum3

              Return Nothing
            ElseIf Mdl_Functions.Pcd.DimCmd.IsLocationAxis Then


              Dim ClassDimension As New ClassDimension
              With ClassDimension
                .ID = tmpDimensionID
                .Feat1 = tmpFeat1
                .Feat2 = tmpFeat2
                .Feat3 = tmpFeat3
                .Datum1 = tmpDatum1
                .Datum2 = tmpDatum2
                .Datum3 = tmpDatum3
                .DimensionType = DimType(cmmd)
              End With
              ClassDimsList.Add(ClassDimension)
              Return ClassDimsList
            ElseIf Mdl_Functions.Pcd.DimCmd.IsTruePosAxis Then

              ' True position axes take the same cached header data as location axes; only the
              ' DimType of the axis command differs.
              Dim ClassDimension As New ClassDimension
              With ClassDimension
                .ID = tmpDimensionID
                .Feat1 = tmpFeat1
                .Feat2 = tmpFeat2
                .Feat3 = tmpFeat3
                .Datum1 = tmpDatum1
                .Datum2 = tmpDatum2
                .Datum3 = tmpDatum3
                .DimensionType = DimType(cmmd)
              End With
              ClassDimsList.Add(ClassDimension)
              Return ClassDimsList
            ElseIf Mdl_Functions.Pcd.DimCmd.IsLocationAxis = False And Mdl_Functions.Pcd.DimCmd.IsTruePosAxis = False And cmmd.Type <> PCDLRN.OBTYPE.DIMENSION_START_LOCATION And cmmd.Type <> PCDLRN.OBTYPE.DIMENSION_TRUE_START_POSITION Then

              Dim ClassDimension As New ClassDimension
              With ClassDimension
                .ID = cmmd.DisplayID
                .Feat1 = GetRefFeatID(cmmd, 1)
                .Feat2 = GetRefFeatID(cmmd, 2)
                .Feat3 = GetRefFeatID(cmmd, 3)
                .Datum1 = Mdl_Functions.Pcd.DimCmd.Datum1
                .Datum2 = Mdl_Functions.Pcd.DimCmd.Datum2
                .Datum3 = Mdl_Functions.Pcd.DimCmd.Datum3
                .DimensionType = DimType(cmmd)
              End With

              ClassDimsList.Add(ClassDimension)
              Return ClassDimsList
            End If
        End Select

      End If
      ' Reached by tolerance and size commands and by commands that are neither dimensions nor
      ' caliper features; the list may be empty.
      Return ClassDimsList
    Catch ex As Exception
      ' On failure the error is reported and an empty list is returned below rather than Nothing.
      GetError.Report(ex, True, "DimensionCommand")
    End Try
    Return New List(Of ClassDimension)
  End Function
  ''' <summary>
  ''' Returns the display ID of the referenced feature at a 1-based index. Returns an empty string
  ''' when there is no such feature or the read fails.
  ''' </summary>
  Private Shared Function GetRefFeatID(PcdCmd As PCDLRN.Command, ByVal RefIdIndex As Integer) As String
    Try
      If PcdCmd IsNot Nothing Then
        Select Case PcdCmd.Type

          Case PCDLRN.OBTYPE.GAGE_FEATURE

            ' Gage features hold their references as REF_ID text. When DisplayID differs from ID,
            ' the first bracketed part of DisplayID is appended: REF_ID PLN1 with DisplayID G1[2]
            ' gives PLN1[2]. With no bracket the match is empty and the text is unchanged.
            Dim tmpVal = PcdCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.REF_ID, RefIdIndex)
            If tmpVal <> "" Then

              If PcdCmd.DisplayID <> PcdCmd.ID Then
                tmpVal &= Regex.Match(PcdCmd.DisplayID, "\[.*?\]").ToString
              End If

            End If

            Return tmpVal
          Case Else
        End Select


        ' Other commands resolve the reference through their dimension object. A missing object or
        ' feature falls through to the empty string.
        If PcdCmd.DimensionCommand IsNot Nothing Then
          If PcdCmd.DimensionCommand.GetReferencedFeature(RefIdIndex) IsNot Nothing Then
            Return PcdCmd.DimensionCommand.GetReferencedFeature(RefIdIndex).DisplayID
          End If
        End If

      End If
    Catch ex As Exception
      GetError.Report(ex, True, "GetRefFeatID")
    End Try
    Return ""
  End Function

  ''' <summary>
  ''' Reads the report label ID of one element in one segment and reduces it to plain text.
  ''' </summary>
  Private Shared Function GetFeatID(ByVal PcdCmd As PCDLRN.Command, ByVal indFeat As Integer, ByVal indSeg As Integer) As String
    ' The method's own name, used as the label in the error report.
    Dim sname As String = New StackTrace().GetFrame(0).GetMethod().Name
    Try

      Dim tmpVal As String = PcdCmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.REPORT_LABEL_ID, indFeat, "SEG=" & indSeg)
      ' Drops each character above U+007E. Line feeds are inside that range, so they need the
      ' separate removal that follows.
      tmpVal = System.Text.RegularExpressions.Regex.Replace(tmpVal, "[^\u0000-\u007E]", String.Empty)
      tmpVal = tmpVal.Replace(ControlChars.Lf, "")
      tmpVal = tmpVal.Replace(ChrW(8203), "")
      Return tmpVal
    Catch ex As Exception
      GetError.Report(ex, True, sname)
    End Try
    Return ""

  End Function

  ''' <summary>
  ''' Expands one geometric tolerance command into a single list, adding one section per flag in the
  ''' order size, datum, segment, summary, profile. Every record uses the command's DisplayID as its
  ''' ID. GeoParamLesen must run first because every loop bound comes from GeoParameters.
  ''' </summary>
  Private Function GetGeoTolValues(ByVal Cmmd As PCDLRN.Command, UseSize As Boolean, Optional UseDatum As Boolean = False, Optional UseSegment As Boolean = False, Optional UseGeoSummary As Boolean = False, Optional UseProfileSegment As Boolean = False) As List(Of ClassDimension)
    Try
      GeoParameters = GeoParamLesen(Cmmd)
      Dim ClassDimsList As New List(Of ClassDimension)
      Dim ClassDimension As New ClassDimension
      Dim dimCnt As Integer
      Dim dfCnt As Integer
      Dim dfExt As String
      If UseSize Then
        ' Size features are listed only when the USE_SIZE field equals 1.
        If Cmmd.GetFieldValueEx(PCDLRN.ENUM_FIELD_TYPES.USE_SIZE, 1, "SIZE") = 1 Then
          For i As Integer = 1 To GeoParameters.ElementsCount
            Dim MLD As Boolean = False
            ' A non-empty modifier at index 0 makes each element emit a second record. The
            ' modifier indexes then run consecutively: with 2 elements and a modifier, i + dfCnt
            ' gives 1, 2, 3, 4; without a modifier it gives 1 and 2.
            If Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.MODIFIER_LIST, 0, "SIZE") <> "" Then MLD = True
            ClassDimension = New ClassDimension
            With ClassDimension
              dimCnt += 1
              dfExt = GetDFExten(Cmmd, dimCnt)

              .ID = Cmmd.DisplayID
              .Feat1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.MODIFIER_LIST, i + dfCnt, "SIZE")
              .DimensionType = "DIMENSION_TRUE_DF_LOCATION"
            End With
            ClassDimsList.Add(ClassDimension)
            If MLD Then
              ClassDimension = New ClassDimension
              With ClassDimension
                dfCnt += 1
                dimCnt += 1
                dfExt = GetDFExten(Cmmd, dimCnt)

                .ID = Cmmd.DisplayID
                .Feat1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.MODIFIER_LIST, i + dfCnt, "SIZE")
                .DimensionType = "DIMENSION_TRUE_DF_LOCATION"
              End With
              ClassDimsList.Add(ClassDimension)
            End If

          Next
        End If
      End If
      If UseDatum Then
        ' Datum feature records are produced only when the DATUMSIZE show option toggle is 2.
        ' TypeGeoPos labels only D1 to D3, so a fourth datum gets an empty type.
        If Cmmd.GetToggleValueEx(PCDLRN.ENUM_FIELD_TYPES.SHOW_OPTIONS, 0, "DATUMSIZE") = 2 Then
          For i As Integer = 1 To GeoParameters.DatumsCount
            ClassDimension = New ClassDimension
            With ClassDimension
              .ID = Cmmd.DisplayID
              .Feat1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_FOS_FEATNAME, i, "SIZE")
              .DimensionType = TypeGeoPos("D" & i)
            End With
            ClassDimsList.Add(ClassDimension)
          Next
        End If
      End If
      If UseSegment Then
        ' Produces one record per segment and element, using the element's REF_ID for that segment
        ' and the segment's three datum IDs.
        For s As Integer = 1 To GeoParameters.SegmentsCount
          For e As Integer = 1 To GeoParameters.ElementsCount
            ClassDimension = New ClassDimension
            With ClassDimension
              .ID = Cmmd.DisplayID

              .Feat1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.REF_ID, e, "SEG=" & s)
              .Datum1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 1, "SEG=" & s)
              .Datum2 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 2, "SEG=" & s)
              .Datum3 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 3, "SEG=" & s)
              .DimensionType = GeoDimType(Cmmd)

            End With
            ClassDimsList.Add(ClassDimension)
          Next
        Next
      End If
      If UseGeoSummary Then
        For s As Integer = 1 To GeoParameters.SegmentsCount

          For e As Integer = 1 To GeoParameters.ElementsCount
            ' AxisCount is taken from element 1 of segment 1, so every element and segment is read
            ' with that many axis lines. An element with fewer lines throws on the index, and the
            ' catch then returns an empty list.
            If GeoParameters.AxisCount > -1 Then

              For a As Integer = 0 To GeoParameters.AxisCount
                ClassDimension = New ClassDimension
                With ClassDimension
                  .ID = Cmmd.DisplayID
                  .Feat1 = GetFeatID(Cmmd, e, s)
                  ' The axis text holds one label per line; index a picks this record's label.
                  Dim axis = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.REPORT_LABEL_AXIS, e, "SEG=" & s).Split(ControlChars.Lf)(a)


                  ' Linear and polar axes get a TRUE_..._LOCATION label. TP gets the
                  ' characteristic name and the segment datums, cleaned by CheckVal. Any other
                  ' label still adds a record, with the type and datums left empty.
                  Select Case axis
                    Case "X", "Y", "Z", "PR", "PA"
                      .DimensionType = TypeGeoPos(axis)
                    Case "TP"
                      .Datum1 = CheckVal(Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 1, "SEG=" & s))
                      .Datum2 = CheckVal(Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 2, "SEG=" & s))
                      .Datum3 = CheckVal(Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 3, "SEG=" & s))
                      .DimensionType = GeoDimType(Cmmd)
                  End Select

                End With
                ClassDimsList.Add(ClassDimension)
              Next
            End If
          Next
        Next
      End If
      If UseProfileSegment Then
        For s As Integer = 1 To GeoParameters.SegmentsCount
          For e As Integer = 1 To GeoParameters.ElementsCount
            ClassDimension = New ClassDimension
            With ClassDimension
              .ID = Cmmd.DisplayID
              ' Every record here takes reference 1 through GetRefFeatID, so all records share
              ' Feat1; only the segment datums vary with s.
              .Feat1 = GetRefFeatID(Cmmd, 1)
              .Datum1 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 1, "SEG=" & s)
              .Datum2 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 2, "SEG=" & s)
              .Datum3 = Cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_ID, 3, "SEG=" & s)
              .DimensionType = GeoDimType(Cmmd)
            End With

            ClassDimsList.Add(ClassDimension)
          Next
        Next
      End If
      Return ClassDimsList
    Catch ex As Exception
      ' After a reported failure an empty list is returned, and records built before the failure
      ' are dropped.
      GetError.Report(ex, True, "GetGeoTolValues")
    End Try
    Return New List(Of ClassDimension)
  End Function
  ''' <summary>
  ''' Numeric input is returned unchanged as text. Otherwise the last line of the text is trimmed of
  ''' spaces and returned, so a last line "B " gives "B". An empty last line or an error returns
  ''' Nothing.
  ''' </summary>
  Private Shared Function CheckVal(ByVal sVal As Object) As String
    Try

      If IsNumeric(sVal) Then
        Return sVal
      Else
        Dim retVal As String = sVal.ToString.Split(ControlChars.Lf)(UBound(sVal.ToString.Split(ControlChars.Lf)))
        retVal = retVal.Trim(" "c)
        If retVal <> "" Then Return retVal
      End If
    Catch ex As Exception
      GetError.Report(ex, True, "CheckVal")
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Counts the command's elements, segments and datums by probing indexed fields until one comes
  ''' back empty, and fills GeoParameters in place before returning it. On failure it returns a
  ''' zeroed structure, so the caller's element, segment and datum loops, which start at 1, run zero
  ''' times.
  ''' </summary>
  Private Function GeoParamLesen(ByVal cmmd As PCDLRN.Command) As GeoStructur
    Try
      With GeoParameters
        Dim value As String = ""
        .ElementsCount = -1
        .SegmentsCount = -1
        .DatumsCount = -1
        .AxisCount = -1
        .ElementsCount = 1
        ' The index advances even on the terminating read, so it ends two past the last element
        ' found. Example: REF_ID at 1 and 2, empty at 3: reads at 1, 2 and 3 leave the index at 4,
        ' and 4 minus 2 gives 2. A value that IsBoolean accepts also stops the count.
        Do

          value = cmmd(PCDLRN.ENUM_FIELD_TYPES.REF_ID, .ElementsCount)

          .ElementsCount += 1
        Loop Until (value = "" Or IsBoolean(value) = True)
        .ElementsCount -= 2
        .SegmentsCount = 1
        ' Segments are counted the same way, from SEGMENT_TOGGLE.
        Do
          value = cmmd.GetText(PCDLRN.ENUM_FIELD_TYPES.SEGMENT_TOGGLE, .SegmentsCount)
          .SegmentsCount += 1
        Loop Until (value = "" Or IsBoolean(value) = True)
        .SegmentsCount -= 2
        .DatumsCount = 0
        ' Here the index is raised before each test, so the loop stops on the first empty name and
        ' the decrement removes that index. Names at 1 and 2 give 3 minus 1, which is 2.
        Do
          .DatumsCount += 1
        Loop While (cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.DATUM_FOS_FEATNAME, .DatumsCount, "SIZE") <> "")
        .DatumsCount -= 1
        ' Upper bound of the axis labels of element 1, segment 1, split on line feeds: the labels
        ' X, Y and Z give 2.
        .AxisCount = UBound(Split(cmmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.REPORT_LABEL_AXIS, 1, "SEG=1"), vbLf))
      End With
      Return GeoParameters
    Catch ex As Exception

      GetError.Report(ex, True, "GeoParamLesen")
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' Builds the true-position label for an axis or datum code; for example, PR gives
  ''' DIMENSION_TRUE_PR_LOCATION. D and TP both map to the diameter label. Any other code, such as
  ''' D4, returns an empty string.
  ''' </summary>
  Private Shared Function TypeGeoPos(ByVal strAxisLetter As String) As String
    Select Case strAxisLetter
      Case "X", "Y", "Z", "PR", "PA"
        Return "DIMENSION_TRUE_" & strAxisLetter & "_LOCATION"
      Case "D1", "D2", "D3"
        Return "DIMENSION_TRUE_" & strAxisLetter & "_LOCATION"
      Case "D"
        Return "DIMENSION_TRUE_DIAM_LOCATION"
      Case "TP"
        Return "DIMENSION_TRUE_DIAM_LOCATION"
      Case "RN"
        Return "DIMENSION_TRUE_ROUNDNESS_LOCATION"
    End Select
    Return ""
  End Function

  ''' <summary>
  ''' Names the characteristic from the segment-1 type toggle, the same value DimensionCommand
  ''' routes on. Unknown values and read errors give an empty string.
  ''' </summary>
  Private Shared Function GeoDimType(ByVal cmmd As PCDLRN.Command) As String
    Try


      Select Case cmmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)
        Case 2
          Return "CIRCULARITY"
        Case 3
          Return "CYLINDRICITY"
        Case 4
          Return "PERPENDICULARITY"
        Case 5
          Return "PARALLELISM"
        Case 6
          Return "ANGULARITY"
        Case 7
          Return "POSITION"
        Case 8
          Return "PROFILE_LINE"
        Case 9
          Return "PROFILE_SURFACE"
        Case 10
          Return "TOTAL_RUNOUT"
        Case 11
          Return "CIRCULAR_RUNOUT"
        Case 12
          Return "FLATNESS"
        Case 13
          Return "STRAIGHTNESS"
        Case 14
          Return "CONCENTRICITY"
        Case 15
          Return "SYMMETRY"
        Case Else
          Return ""
      End Select
    Catch ex As Exception
      GetError.Report(ex, True, "GeoDimType")
    End Try
    Return ""
  End Function


  ''' <summary>
  ''' Returns the SIZE modifier text at index x. Returns an empty string when the command is
  ''' missing, the text is Nothing or the read fails.
  ''' </summary>
  Private Shared Function GetDFExten(ByRef PcdCmd As PCDLRN.Command, ByVal x As Integer) As String
    Try

      If PcdCmd IsNot Nothing Then
        Dim dfex As String = PcdCmd.GetTextEx(PCDLRN.ENUM_FIELD_TYPES.MODIFIER_LIST, x, "SIZE")
        If dfex IsNot Nothing Then Return dfex

      End If
    Catch ex As Exception
      GetError.Report(ex, True, "GetDFExten")
    End Try
    Return ""

  End Function
  ''' <summary>
  ''' Serves as the stop test for GeoParamLesen's counting loops. Non-numeric text counts only when
  ''' CBool accepts it, such as True or False. Other text such as PLN1 makes CBool throw, and the
  ''' catch returns False. The numeric string 0 returns False; other numbers go through a late-bound
  ''' comparison with True and False.
  ''' </summary>
  Private Shared Function IsBoolean(ByVal Mystring As Object) As Boolean
    Try
      Select Case IsNumeric(Mystring)
        Case False
          Dim xx As Boolean = CBool(Mystring)
          Return True

        Case True
          Dim y As String = Mystring.ToString
          If y = "0" Then Return False
          If Mystring = True OrElse Mystring = False Then
            Return True
          Else
            Return False
          End If
        Case Else
          Return False
      End Select
    Catch
      Return False
    End Try
    Return False
  End Function
  ''' <summary>
  ''' Maps the command's type to its enum name as text, and 2117 maps to DISTANCE_GAGE. Any type not
  ''' listed returns an empty string, which then becomes the record's DimensionType.
  ''' </summary>
  Private Shared Function DimType(ByVal cmmd As PCDLRN.Command) As String
    Select Case cmmd.Type
      Case PCDLRN.OBTYPE.DIMENSION_X_LOCATION
        Return "DIMENSION_X_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_Y_LOCATION
        Return "DIMENSION_Y_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_Z_LOCATION
        Return "DIMENSION_Z_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_D_LOCATION
        Return "DIMENSION_D_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_R_LOCATION
        Return "DIMENSION_R_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_A_LOCATION
        Return "DIMENSION_A_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_T_LOCATION
        Return "DIMENSION_T_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_PR_LOCATION
        Return "DIMENSION_PR_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_PA_LOCATION
        Return "DIMENSION_PA_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_V_LOCATION
        Return "DIMENSION_V_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_L_LOCATION
        Return "DIMENSION_L_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_PD_LOCATION
        Return "DIMENSION_PD_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_RT_LOCATION
        Return "DIMENSION_RT_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_S_LOCATION
        Return "DIMENSION_S_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_RS_LOCATION
        Return "DIMENSION_RS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_H_LOCATION
        Return "DIMENSION_H_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_FLATNESS_LOCATION
        Return "DIMENSION_FLATNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_ROUNDNESS_LOCATION
        Return "DIMENSION_ROUNDNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_STRAIGHTNESS_LOCATION
        Return "DIMENSION_STRAIGHTNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_STRAIGHTNESS
        Return "DIMENSION_STRAIGHTNESS"
      Case PCDLRN.OBTYPE.DIMENSION_CIRCULARITY
        Return "DIMENSION_CIRCULARITY"
      Case PCDLRN.OBTYPE.DIMENSION_FLATNESS
        Return "DIMENSION_FLATNESS"
      Case PCDLRN.OBTYPE.DIMENSION_PERPENDICULARITY
        Return "DIMENSION_PERPENDICULARITY"
      Case PCDLRN.OBTYPE.DIMENSION_PARALLELISM
        Return "DIMENSION_PARALLELISM"
      Case PCDLRN.OBTYPE.DIMENSION_PROFILE
        Return "DIMENSION_PROFILE"
      Case PCDLRN.OBTYPE.DIMENSION_3D_DISTANCE
        Return "DIMENSION_3D_DISTANCE"
      Case PCDLRN.OBTYPE.DIMENSION_2D_DISTANCE
        Return "DIMENSION_2D_DISTANCE"
      Case PCDLRN.OBTYPE.DIMENSION_3D_ANGLE
        Return "DIMENSION_3D_ANGLE"
      Case PCDLRN.OBTYPE.DIMENSION_2D_ANGLE
        Return "DIMENSION_2D_ANGLE"
      Case PCDLRN.OBTYPE.DIMENSION_RUNOUT
        Return "DIMENSION_RUNOUT"
      Case PCDLRN.OBTYPE.DIMENSION_CONCENTRICITY
        Return "DIMENSION_CONCENTRICITY"
      Case PCDLRN.OBTYPE.DIMENSION_ANGULARITY
        Return "DIMENSION_ANGULARITY"
      Case PCDLRN.OBTYPE.DIMENSION_KEYIN
        Return "DIMENSION_KEYIN"
      Case PCDLRN.OBTYPE.DIMENSION_COAXIALITY
        Return "DIMENSION_COAXIALITY"
      Case PCDLRN.OBTYPE.DIMENSION_SYMMETRY
        Return "DIMENSION_SYMMETRY"
      Case PCDLRN.OBTYPE.DIMENSION_CYLINDRICITY
        Return "DIMENSION_CYLINDRICITY"
      Case PCDLRN.OBTYPE.DIMENSION_CIRCULAR_RUNOUT
        Return "DIMENSION_CIRCULAR_RUNOUT"
      Case PCDLRN.OBTYPE.DIMENSION_PROFILE_LINE
        Return "DIMENSION_PROFILE_LINE"
      Case PCDLRN.OBTYPE.DIMENSION_START_ROUGHNESS
        Return "DIMENSION_START_ROUGHNESS"
      Case PCDLRN.OBTYPE.DIMENSION_ROUGHNESS
        Return "DIMENSION_ROUGHNESS"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_X_LOCATION
        Return "DIMENSION_TRUE_X_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_Y_LOCATION
        Return "DIMENSION_TRUE_Y_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_Z_LOCATION
        Return "DIMENSION_TRUE_Z_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_DD_LOCATION
        Return "DIMENSION_TRUE_DD_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_DF_LOCATION
        Return "DIMENSION_TRUE_DF_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_PR_LOCATION
        Return "DIMENSION_TRUE_PR_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_PA_LOCATION
        Return "DIMENSION_TRUE_PA_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_DIAM_LOCATION
        Return "DIMENSION_TRUE_DIAM_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_LD_LOCATION
        Return "DIMENSION_TRUE_LD_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_WD_LOCATION
        Return "DIMENSION_TRUE_WD_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_LF_LOCATION
        Return "DIMENSION_TRUE_LF_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_WF_LOCATION
        Return "DIMENSION_TRUE_WF_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_D1_LOCATION
        Return "DIMENSION_TRUE_D1_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_D2_LOCATION
        Return "DIMENSION_TRUE_D2_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_D3_LOCATION
        Return "DIMENSION_TRUE_D3_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_FLATNESS_LOCATION
        Return "DIMENSION_TRUE_FLATNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_ROUNDNESS_LOCATION
        Return "DIMENSION_TRUE_ROUNDNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_STRAIGHTNESS_LOCATION
        Return "DIMENSION_TRUE_STRAIGHTNESS_LOCATION"
      Case PCDLRN.OBTYPE.DIMENSION_TRUE_LOCATION
        Return "DIMENSION_TRUE_LOCATION"
      Case PCDLRN.OBTYPE.READ_TEMPERATURE
        Return "READ_TEMPERATURE"
      Case PCDLRN.OBTYPE.X_TEMPERATURE
        Return "X_TEMPERATURE"
      Case PCDLRN.OBTYPE.Y_TEMPERATURE
        Return "Y_TEMPERATURE"
      Case PCDLRN.OBTYPE.Z_TEMPERATURE
        Return "Z_TEMPERATURE"
      Case PCDLRN.OBTYPE.PART_TEMPERATURE
        Return "PART_TEMPERATURE"
      Case CType(2117, PCDLRN.OBTYPE)
        Return "DISTANCE_GAGE"
      Case PCDLRN.OBTYPE.THICKNESS_GAGE
        Return "THICKNESS_GAGE"
      Case PCDLRN.OBTYPE.GAGE_FEATURE
        Return "GAGE_FEATURE"
    End Select
    Return ""
  End Function
End Class
End Namespace
