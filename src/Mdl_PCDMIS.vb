' Connects to a running PCDLRN application through COM, reads the commands of its active part
' program, and writes trace fields back into that program. GetPcdValues walks every command into
' the shared Pcd.Command list, whose entries keep zero-based Index values equal to their list
' positions. It also fills DatumList and returns a summary row for each dimension-like command.
' SendTraceField then uses that list to find each target's dimension and insert or update a trace
' field above it. Both entry points first attach through PcdIsRunning and RoutineConnected. They
' switch the culture to en-US while they work and restore it and the application window in
' Finally.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports PCDLRN
Imports TraceConfig.Utils

Module Mdl_PCDMIS
    ''' <summary>
    ''' Holds the dimension entries that PcDmisEnums.DimensionCommand returned for the current
    ''' command; it is only read inside the same loop iteration of GetPcdValues.
    ''' </summary>
    Dim PcdDimCmd As List(Of Utils.ClassDimension)
    ''' <summary>
    ''' Maps a datum command's ID to the text of its first REF_ID field. GetPcdValues rebuilds it on
    ''' every read, adding each datum the first time it appears. ReferenceIdAdv uses it to label
    ''' features, so only datums defined earlier in the program are known when a later command is
    ''' annotated.
    ''' </summary>
    Dim DatumList As Dictionary(Of String, String)
    ''' <summary>
    ''' Returns False when the first PCDLRN process runs with a different elevation than this
    ''' process, judged by a localized administrator word in its window title. The match ignores
    ''' case, so a title containing "ADMINISTRATOR" counts as elevated. If no process exists the
    ''' result is False. An empty title skips the check and defers to PcdIsRunning.
    ''' </summary>
    Function EqualUserPrivileg(Optional showMsg As Boolean = False) As Boolean
        Try
            Dim pcdIsAdmin As Boolean = False
            Dim PcdProcess = Process.GetProcessesByName("PCDLRN")
            If PcdProcess.Length Then
                Dim pcdTitle = PcdProcess(0).MainWindowTitle
                If String.IsNullOrWhiteSpace(pcdTitle) Then Return PcdIsRunning()
                Dim AdminNames As New List(Of String) From {
                    "Administrátor", "Administrator", "Administrator", "Administrador", "Administrateur", "Rendszergazda", "Amministratore", "管理者", "관리자", "Beheerder",
                    "Administrator", "Administrador", "Администратор", "Administratör", "Yönetici", "管理员", "管理員"}
                For Each Name In AdminNames
                    If pcdTitle.ToUpper.Contains(Name.ToUpper) Then
                        pcdIsAdmin = True
                        Exit For
                    End If
                Next
                ' IsAdmin reports this process's elevation; a mismatch in either direction fails
                ' before any COM attach is tried.
                If Not pcdIsAdmin.Equals(IsAdmin()) Then
                    Return False
                End If
                Return PcdIsRunning()
            End If
        Catch ex As Exception : GetError.Report(ex, True, "EqualUserPrivileg")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Attaches the COM application only when a PCDLRN process exists, Pcd is already created and
    ''' Pcd.App is still Nothing. An App that is already held is reported as True without querying
    ''' the process again.
    ''' </summary>
    Function PcdIsRunning() As Boolean
        Dim mtdNAme = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            Dim PcdProcess = Process.GetProcessesByName("PCDLRN")
            If PcdProcess.Length Then
                If Pcd IsNot Nothing Then
                    If Pcd.App Is Nothing Then
                        Try
                            ' A fresh ClsPcd replaces Pcd, so any Parts, Part or command fields
                            ' held by the previous instance are dropped on reattach.
                            Dim ClPcd As New Utils.ClsPcd
                            ClPcd.App = GetObject("", "PCDLRN.Application")
                            Pcd = ClPcd
                            Pcd.App?.WaitUntilReady(100)
                        Catch ex As Exception
                            ' On failure App is cleared on whichever instance Pcd refers to at
                            ' that moment, so the final check returns False.
                            Pcd.App = Nothing
                        End Try
                    End If
                End If
            End If
            Return Pcd?.App IsNot Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, mtdNAme, Interfaces.MessageBoxButton.OK, Interfaces.MessageBoxImage.Error)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Refreshes Pcd.Parts and Pcd.Part from the attached application and returns True only when an
    ''' active part program exists. If reading PartPrograms throws, the application object is
    ''' fetched once more and the read is retried.
    ''' </summary>
    Function RoutineConnected() As Boolean
        Try
            If Pcd IsNot Nothing Then
                Try
                    Pcd.Parts = Pcd.App?.PartPrograms
                Catch ex As Exception
                    Pcd.App = GetObject("", "PCDLRN.Application")
                    Pcd.Parts = Pcd.App?.PartPrograms
                End Try
                Pcd.Part = Pcd.App?.ActivePartProgram
                Return Pcd.Part IsNot Nothing
            End If
        Catch ex As Exception : GetError.Report(ex, True, "RoutineConnected")
        Finally
            ' This runs on every path, including when Pcd is Nothing, so VM.Routine always mirrors
            ' the current connection: the program's full name, or Nothing.
            VM.Routine = If(Pcd?.Part IsNot Nothing, Pcd.Part.FullName, Nothing)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Collects up to three referenced feature IDs of a command into pcdCmd.Feats. Each ID is
    ''' labelled with its datum letter by ReferenceIdAdv, and empty or already listed IDs are
    ''' skipped. The symbol is then taken from Pcd.Cmd, so callers set Pcd.Cmd to the same command
    ''' first.
    ''' </summary>
    Sub AddRefFeatures(cmmd As Command, pcdCmd As Utils.PcdCmd)
        Try
            Dim rID As String = Nothing
            For i As Integer = 1 To 3
                rID = GetRefFeatID(cmmd, i)
                rID = ReferenceIdAdv(rID)
                If Not String.IsNullOrEmpty(rID) AndAlso Not pcdCmd.Feats.Contains(rID) Then pcdCmd.Feats.Add(rID)
            Next
            pcdCmd.Symbol = GetSymbol(Pcd.Cmd)
        Catch ex As Exception : GetError.Report(ex, True, "AddRefFeatures")
        End Try
    End Sub
    ''' <summary>
    ''' Appends the datum key whose value equals the ID. For example, with DatumList holding "A" →
    ''' "PLN1", the ID "PLN1" becomes "PLN1 [A]". When several keys share the value, the first one
    ''' enumerated wins; a missing DatumList or an unmatched ID comes back unchanged.
    ''' </summary>
    Function ReferenceIdAdv(rID As String) As String
        If DatumList?.ContainsValue(rID) Then
            For Each i In DatumList
                If i.Value.Equals(rID) Then Return $"{rID} [{i.Key}]"
            Next
        End If
        Return rID
    End Function
    ''' <summary>
    ''' Returns the display ID of the feature referenced at RefIdIndex (1 to 3), or Nothing when
    ''' there is none or reading fails. The error case also shows a message box.
    ''' </summary>
    Function GetRefFeatID(ByRef PcdCmd As Command, RefIdIndex As Integer) As String
        Dim mtdNAme = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            If PcdCmd IsNot Nothing Then
                Select Case PcdCmd.Type
                    Case OBTYPE.GAGE_FEATURE
                        Dim refId = PcdCmd.GetText(ENUM_FIELD_TYPES.REF_ID, RefIdIndex)
                        If refId <> "" Then
                            ' For a gage whose DisplayID carries a bracketed suffix, such as
                            ' "G1[2]" against ID "G1", the first "[...]" part is copied onto the
                            ' reference, giving e.g. "PLN1[2]".
                            If PcdCmd.DisplayID <> PcdCmd.ID Then refId &= Regex.Match(PcdCmd.DisplayID, "\[.*?\]").ToString
                        End If
                        Return refId
                    Case Else
                        If PcdCmd.DimensionCommand IsNot Nothing Then
                            If PcdCmd.DimensionCommand.GetReferencedFeature(RefIdIndex) IsNot Nothing Then
                                Return PcdCmd.DimensionCommand.GetReferencedFeature(RefIdIndex).DisplayID
                            End If
                        End If
                End Select
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, mtdNAme, Interfaces.MessageBoxButton.OK, Interfaces.MessageBoxImage.Error)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Replaces any bracketed suffixes that contain no whitespace with the loop index. For example,
    ''' "D1[3]" with index 5 becomes "D1[5]" and "D1" with index 2 becomes "D1[2]". With isInLoop
    ''' False the ID is returned untouched.
    ''' </summary>
    Function GetID(dimID As String, loopIndex As Integer, Optional isInLoop As Boolean = True) As String
        Select Case isInLoop
            Case True
                Return $"{Regex.Replace(dimID, "\[[^\s\]]*\]", "")}[{loopIndex}]"
            Case Else
                Return dimID
        End Select
    End Function
    ''' <summary>
    ''' Strips bracketed suffixes without whitespace, so "CIR1[2]" gives "CIR1"; Nothing stays
    ''' Nothing.
    ''' </summary>
    Function GetFeat(feat As String) As String
        Return If(feat IsNot Nothing, Regex.Replace(feat, "\[[^\s\]]*\]", ""), Nothing)
    End Function
    ''' <summary>
    ''' Maps a command to a display glyph. With isGeo the first SEGMENT_TYPE toggle value (2 to 15)
    ''' selects it; otherwise the command type does. Unlisted values, a Nothing command and read
    ''' errors all yield an empty string.
    ''' </summary>
    Function GetSymbol(cmmd As Command, Optional isGeo As Boolean = False) As String
        Try
            If cmmd IsNot Nothing Then
                If isGeo Then
                    Select Case cmmd.GetToggleValue(ENUM_FIELD_TYPES.SEGMENT_TYPE, 1)
                        Case 2
                            Return "⌂"
                        Case 3
                            Return "⌃"
                        Case 4
                            Return "⌈"
                        Case 5
                            Return "⌉"
                        Case 6
                            Return "⌇"
                        Case 7
                            Return "⌊"
                        Case 8
                            Return "⌄"
                        Case 9
                            Return "⌅"
                        Case 10
                            Return "⌎"
                        Case 11
                            Return "⌍"
                        Case 12
                            Return "⌁"
                        Case 13
                            Return "⌀"
                        Case 14
                            Return "⌋"
                        Case 15
                            Return "⌌"
                        Case Else
                            Exit Select
                    End Select
                Else
                    Select Case cmmd.Type
                        Case OBTYPE.PLANE_FEATURE,
                             OBTYPE.PLANE_PROBE,
                             OBTYPE.SHEET_FEATURE,
                             OBTYPE.SHEET_PROBE,
                             OBTYPE.BLOCK_FEATURE,
                             OBTYPE.BLOCK_PROBE
                            Return "⌜"
                        Case OBTYPE.GAGE_FEATURE
                            Return "⌘"
                        Case OBTYPE.ARC_TRACK_FEATURE, OBTYPE.ARC_TRACK_PROBE
                            Return "⌜"
                        Case OBTYPE.ARC_TRACK_COMPANION_FEATURE, OBTYPE.ARC_TRACK_COMPANION_PROBE
                            Return "⌜"
                        Case OBTYPE.BULGE_MEASURE_FEATURE, OBTYPE.BULGE_MEASURE_PROBE
                            Return "⌜"
                        Case OBTYPE.DTM_SLOT_FEATURE, OBTYPE.DTM_SLOT_PROBE
                            Return "⌜"
                        Case OBTYPE.LINE_PROBE, OBTYPE.LINE_FEATURE
                            Return "⌜"
                        Case OBTYPE.SPHERE_FEATURE, OBTYPE.SPHERE_PROBE 'OK
                            Return "⌜"
                        Case OBTYPE.POINT_PROBE, OBTYPE.POINT_FEATURE 'OK
                            Return "⌁"
                        Case OBTYPE.CIRCLE_FEATURE, OBTYPE.CIRCLE_PROBE 'OK
                            Return "⌀"
                        Case OBTYPE.SYMMETRY_CALCULATION_FEATURE 'ok
                            Return "⌀"
                        Case OBTYPE.SPLIT_PLANE_FEATURE 'ok
                            Return "⌂"
                        Case OBTYPE.PATTERN_FEATURE 'ok
                            Return "⌁"
                        Case OBTYPE.CONE_FEATURE, OBTYPE.CONE_PROBE
                            Return "⌈"
                        Case OBTYPE.CYLINDER_FEATURE, OBTYPE.CYLINDER_PROBE
                            Return "⌉"
                        Case OBTYPE.SLOT_FEATURE, OBTYPE.SLOT_PROBE
                            Return "⌅"
                        Case OBTYPE.CURVE_FEATURE
                            Return "3D ⭰⭲"
                        Case OBTYPE.PROFILE_FEATURE
                            Return "2D ⭰⭲"
                        Case OBTYPE.CURVE_GAGE_FEATURE
                            Return "3D ⌘"
                        Case OBTYPE.PROFILE_GAGE_FEATURE
                            Return "2D ⌘"
                        Case OBTYPE.ELLIPSE_FEATURE, OBTYPE.ELLIPSE_PROBE
                            Return "⌎"
                        Case OBTYPE.TORUS_PROBE, OBTYPE.TORUS_FEATURE
                            Return "⌋"
                        Case OBTYPE.HELIX_PROBE, OBTYPE.HELIX_FEATURE
                            Return "⌇"
                        Case OBTYPE.RECTANGLE_PROBE, OBTYPE.RECTANGLE_FEATURE
                            Return "⌝"
                        Case OBTYPE.CURVE_TANGENT_FEATURE
                            Return "⌖"
                        Case OBTYPE.ARC_FEATURE, OBTYPE.ARC_PROBE
                            Return "⌌"
                        Case OBTYPE.ROUND_SLOT_FEATURE, OBTYPE.ROUND_SLOT_PROBE
                            Return "⌃"
                        Case OBTYPE.SMALL_HOLE_FEATURE
                            Return "⌍"
                        Case OBTYPE.REG_POLYGON_FEATURE
                            Return "⌄"
                        Case OBTYPE.ARC_SLOT_PROBE
                            Return "⌜"
                        Case OBTYPE.ARC_SLOT_FEATURE
                            Return "⌜"
                        Case OBTYPE.VECTOR_POINT_FEATURE, OBTYPE.VECTOR_POINT_PROBE
                            Return "⌊"
                        Case OBTYPE.LEVER_POINT_PROBE
                            Return "⌊"
                        Case OBTYPE.SCANNED_POINT
                            Return "⌿"
                        Case OBTYPE.SCANNED_PLANE
                            Return "⌿"
                        Case OBTYPE.SCANNED_LINE
                            Return "⌿"
                        Case OBTYPE.SCANNED_CIRCLE
                            Return "⌿"
                        Case OBTYPE.SCANNED_SPHERE
                            Return "⌿"
                        Case OBTYPE.SCANNED_GEOMETRY
                            Return "⭰⭲"
                        Case OBTYPE.SPLINE_PATH_FEATURE
                            Return "⍕"
                        Case OBTYPE.DELTA_MEASURE_FEATURE
                            Return "⌞"
                        Case OBTYPE.TEXT_FEATURE, OBTYPE.TEXT_PROBE
                            Return "⌛"
                    End Select
                End If
            End If
        Catch ex As Exception : GetError.Report(ex, True, "GetSymbol")
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes every target in VM.TraceTarget into the connected program, then refreshes it once.
    ''' Processing stops at the first target that SendTraceToPcd cannot place, so later targets are
    ''' left unwritten.
    ''' </summary>
    Sub SendTraceField()
        Try
            If VM.TraceTarget?.Count > 0 AndAlso RoutineConnected() Then
                ChangeCulture("en-US")
                ' The window stays hidden for the whole batch; Finally shows it again and restores
                ' UICulture even when an error is reported.
                Pcd.App.Visible = False
                For Each target In VM.TraceTarget
                    If Not SendTraceToPcd(target) Then Exit For
                Next
                Pcd.Part.RefreshPart()
            End If
        Catch ex As Exception
            GetError.Report(ex, True, "SendTraceField")
        Finally
            If Pcd?.App IsNot Nothing Then Pcd.App.Visible = True
            ChangeCulture(UICulture)
        End Try
    End Sub
    ''' <summary>
    ''' Places one trace field for the target's dimension and fills in its source, display flags,
    ''' message, name and value. Returns False when the dimension ID is not in Pcd.Command or an
    ''' error occurs. It depends on Pcd.Command matching the program's command order, which
    ''' GetPcdValues and AdjustPcdCommandList maintain.
    ''' </summary>
    Private Function SendTraceToPcd(target As Models.ClsTarget) As Boolean
        Dim isNameFound As Boolean = False
        Dim isTraceFound As Boolean = False
        Try
            Dim SelectedCmd = Pcd.Command.Find(Function(k As Utils.PcdCmd) k.ID.Equals(target.Dimension))
            If SelectedCmd?.Cmd IsNot Nothing Then
                ' Index is the dimension's zero-based position, so subtracting one starts the walk
                ' at the command directly above it.
                Dim cmdIndex = SelectedCmd.Index - 1
                Dim cmdFrstTraceIndex = cmdIndex
                Pcd.Cmd = Pcd.Command(cmdIndex).Cmd
                ' The walk stops on the first command above the dimension that is not a trace
                ' field, move or comment, or on the trace field whose name matches target.KName.
                ' Either way cmdIndex is the position of Pcd.Cmd.
                While Pcd.Cmd.IsTraceField OrElse Pcd.Cmd.IsMove OrElse Pcd.Cmd.IsComment
                    If Pcd.Cmd.IsTraceField Then
                        If Not isTraceFound Then
                            isTraceFound = True
                            ' The first trace found on the way up is the one closest to the
                            ' dimension; a new trace is inserted after it, keeping the new field
                            ' directly above the dimension side of the existing group.
                            cmdFrstTraceIndex = cmdIndex
                        End If
                        Dim trName = Pcd.Cmd.GetText(ENUM_FIELD_TYPES.TRACE_NAME, 0)
                        If trName.Equals(target.KName) Then
                            isNameFound = True
                            Exit While
                        End If
                    End If
                    cmdIndex -= 1
                    Pcd.Cmd = Pcd.Command(cmdIndex).Cmd
                End While
                If isTraceFound Then
                    If isNameFound Then
                        ' A trace with the same name already exists, so no command is added. The
                        ' field writes below overwrite that existing trace's values.
                        Pcd.Cmds.InsertionPointAfter(Pcd.Cmd)
                    Else
                        Pcd.Cmds.InsertionPointAfter(Pcd.Command(cmdFrstTraceIndex).Cmd)
                        Pcd.Cmd = Pcd.Cmds.Add(OBTYPE.TRACEFIELD, True)
                        ' The new command is mirrored into Pcd.Command right after the position it
                        ' was inserted behind, keeping list indexes aligned with the program.
                        AdjustPcdCommandList(Pcd.Cmd, cmdFrstTraceIndex)
                    End If
                Else
                    ' No trace was found, so the new field goes after the command that stopped the
                    ' walk, ahead of any moves or comments above the dimension.
                    Pcd.Cmds.InsertionPointAfter(Pcd.Cmd)
                    Pcd.Cmd = Pcd.Cmds.Add(OBTYPE.TRACEFIELD, True)
                    AdjustPcdCommandList(Pcd.Cmd, cmdIndex)
                End If
                Pcd.Cmd.PutText("0", ENUM_FIELD_TYPES.TRACE_DATA_SOURCE, 0)
                Pcd.Cmd.SetToggleString(1, ENUM_FIELD_TYPES.DISPLAY_TRACE, 0)
                Pcd.Cmd.SetToggleString(1, ENUM_FIELD_TYPES.TRACE_DISPLAY_ONREPORT, 0)
                Pcd.Cmd.PutText(target.Msg, ENUM_FIELD_TYPES.TRACE_DISPLAY_MESSAGE, 0)
                Pcd.Cmd.PutText(target.KName, ENUM_FIELD_TYPES.TRACE_NAME, 0)
                Pcd.Cmd.PutText(target.KValue, ENUM_FIELD_TYPES.TRACE_VALUE, 0)
                Return True
            End If
        Catch ex As Exception : GetError.Report(ex, True, "SendTraceToPcd")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Inserts a PcdCmd for a newly added program command at list position index + 1 and shifts the
    ''' Index of every later entry up by one. For example, inserting after index 4 gives the new
    ''' entry Index 5, and the old entries at 5, 6, … become 6, 7, …. The unique ID is read from
    ''' Pcd.Cmd, which callers have just set to cmd.
    ''' </summary>
    Private Sub AdjustPcdCommandList(cmd As Command, index As Integer)
        Try
            Dim UIDHi As Integer
            Dim UIDLo As Integer
            Pcd.Cmd.GetUniqueID(UIDHi, UIDLo)
            Dim newObj As New Utils.PcdCmd With {.Cmd = cmd, .ID = cmd.ID, .Type = cmd.Type, .Feats = New List(Of String), .Datums = New List(Of String), .Index = index + 1, .UIDHi = UIDHi, .UIDLo = UIDLo}
            Pcd.Command.Insert(index + 1, newObj)
            If Not newObj.Index + 1 > Pcd.Command.Count - 1 Then
                For i = newObj.Index + 1 To Pcd.Command.Count - 1
                    With Pcd.Command(i)
                        .Index += 1
                    End With
                Next
            End If
        Catch ex As Exception : GetError.Report(ex, True, "AdjustPcdCommandList")
        End Try
    End Sub
    ''' <summary>
    ''' Releases each COM object held by Pcd. A failure on one object is ignored so the rest are
    ''' still released.
    ''' </summary>
    Sub ReleasePcd()
        Dim mtdNAme = (New StackTrace).GetFrame(0).GetMethod.Name
        Try
            If Pcd IsNot Nothing Then
                Dim ArrObj = {Pcd.Cmd, Pcd.Cmds, Pcd.Part, Pcd.Parts, Pcd.DimCmd, Pcd.App}
                For Each obj In ArrObj
                    If obj IsNot Nothing Then
                        Try
                            Marshal.ReleaseComObject(obj)
                            obj = Nothing
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, mtdNAme, Interfaces.MessageBoxButton.OK, Interfaces.MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the active program into Pcd.Command and returns one ClsSource row per dimension-like
    ''' command with its symbol, ID, features and datums. The work runs synchronously and the result
    ''' is wrapped in an already completed task. When no program is connected, or an error is
    ''' reported, an empty collection is returned.
    ''' </summary>
    Async Function GetPcdValues() As Task(Of ObservableCollection(Of Models.ClsSource))
        Try
            If PcdIsRunning() AndAlso RoutineConnected() Then
                Pcd.App.Visible = False
                ChangeCulture("en-US")
                Dim PcDmis = New Utils.PcDmisEnums
                Dim finalSourceList As New ObservableCollection(Of Models.ClsSource)
                ' Pcd.Command and DatumList are rebuilt from scratch on each call. SendTraceToPcd
                ' later looks dimensions up in this list.
                Pcd.Command = New List(Of Utils.PcdCmd)
                DatumList = New Dictionary(Of String, String)
                Pcd.Cmds = Pcd.Part.Commands
                ' The program's command collection is 1-based, while the mirrored Index is
                ' zero-based so it equals the entry's position in Pcd.Command.
                For index = 1 To Pcd.Cmds.Count
                    Pcd.Cmd = Pcd.Cmds.Item(index)
                    Dim UIDHi As Integer
                    Dim UIDLo As Integer
                    Pcd.Cmd.GetUniqueID(UIDHi, UIDLo)
                    Pcd.Command.Add(New Utils.PcdCmd With {.Cmd = Pcd.Cmd, .Type = Pcd.Cmd.Type, .ID = Pcd.Cmd.ID, .Feats = New List(Of String), .Datums = New List(Of String), .Index = index - 1, .UIDHi = UIDHi, .UIDLo = UIDLo})
                    Dim symbol As String = Nothing
                    Dim feat As String = Nothing
                    Dim datum As String = Nothing
                    Dim cmdPcd As Utils.PcdCmd = Pcd.Command(index - 1)
                    ' Every command is mirrored above, but only these kinds go on to produce a
                    ' row; all others stay in the list with empty Feats and Datums.
                    If Pcd.Cmd.IsDimension Or Pcd.Cmd.IsFCFCommand Or Pcd.Cmd.IsConstructedFeature Or Pcd.Cmd.Type = OBTYPE.END_MEASURED_FEATURE Or Pcd.Cmd.Type = OBTYPE.THICKNESS_GAGE Then
                        Dim isDimension As Boolean = False
                        Dim cmdDatumList As New List(Of String)
                        Dim isValidCmd As Boolean = False
                        Select Case Pcd.Cmd.Type
                            Case 404, 1000, 1100 To 1118, 1121, 1200
                                isDimension = True
                            ' The first occurrence of this type per ID is recorded in DatumList so
                            ' that later feature IDs can be labelled by ReferenceIdAdv.
                            Case 1299
                                If Not DatumList.ContainsKey(Pcd.Cmd.ID) Then DatumList.Add(Pcd.Cmd.ID, CStr(Pcd.Cmd(ENUM_FIELD_TYPES.REF_ID, 1)))
                        End Select
                        If isDimension Then
                            AddRefFeatures(Pcd.Cmd, cmdPcd)
                            Dim dimCmd = Pcd.Cmd.DimensionCommand
                            cmdDatumList = {dimCmd?.Datum1, dimCmd?.DATUM2, dimCmd?.Datum3}.Where(Function(x As String) Not String.IsNullOrEmpty(x)).ToList
                            isValidCmd = True
                        Else
                            Select Case Pcd.Cmd.Type
                                Case 1302, 1303
                                    ' Only the last dimension entry returned for the command
                                    ' supplies features and datums. An empty or missing result
                                    ' leaves the command without a row.
                                    PcdDimCmd = PcDmis.DimensionCommand(Pcd.Cmd)
                                    If PcdDimCmd?.Count > 0 Then
                                        Dim lastDim = PcdDimCmd(PcdDimCmd.Count - 1)
                                        Dim symbolList As New List(Of String) From {lastDim?.Feat1, lastDim?.Feat2, lastDim?.Feat3}
                                        For Each e In symbolList.Where(Function(x As String) Not String.IsNullOrEmpty(x)).ToList
                                            e = ReferenceIdAdv(e)
                                            If Not cmdPcd.Feats.Contains(e) Then cmdPcd.Feats.Add(e)
                                        Next
                                        cmdDatumList = {lastDim?.Datum1, lastDim?.Datum2, lastDim?.Datum3}.Where(Function(x As String) Not String.IsNullOrEmpty(x)).ToList
                                        ' These commands take their glyph from the segment toggle
                                        ' rather than the command type.
                                        cmdPcd.Symbol = GetSymbol(Pcd.Cmd, True)
                                        isValidCmd = True
                                    End If
                                Case 1320, 1321, 2117, 2121
                                    ' These types contribute referenced features only;
                                    ' cmdDatumList stays empty, so their Datums remain empty.
                                    AddRefFeatures(Pcd.Cmd, cmdPcd)
                                    isValidCmd = True
                            End Select
                        End If
                        If isValidCmd Then
                            For Each e In cmdDatumList
                                ' Datums are normalized and deduplicated; for example, "A(*)[2]"
                                ' becomes "A".
                                e = e?.Replace("(*)", "")
                                e = Regex.Replace(e, "\[[^\s\]]*\]", "")
                                If Not cmdPcd.Datums.Contains(e) Then cmdPcd.Datums.Add(e)
                            Next
                            ' Lists are joined as "F1, F2"; an empty list leaves the field Nothing
                            ' rather than an empty string.
                            If cmdPcd.Feats?.Count > 0 Then feat = String.Join(", ", cmdPcd.Feats)
                            If cmdPcd.Datums?.Count > 0 Then datum = String.Join(", ", cmdPcd.Datums)
                            finalSourceList.Add(New Models.ClsSource With {.Symbol = cmdPcd.Symbol,
                                                                            .Dimension = cmdPcd.ID,
                                                                            .Feature = feat, .Datum = datum,
                                                                            .UidHi = cmdPcd.UIDHi,
                                                                            .UidLo = cmdPcd.UIDLo})
                        End If
                    End If
                Next
                Return Await Task.FromResult(Of ObservableCollection(Of Models.ClsSource))(finalSourceList).ConfigureAwait(False)
            End If
        Catch ex As Exception : GetError.Report(ex, True, "GetPcdValues")
        Finally
            ' Runs on every path, so the window is shown again and UICulture is restored even
            ' after an error.
            If Pcd?.App IsNot Nothing Then Pcd.App.Visible = True
            ChangeCulture(UICulture)
        End Try
        Return New ObservableCollection(Of Models.ClsSource)
    End Function

End Module
