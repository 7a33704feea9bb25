' Stand-in for the measuring program's automation library (PCDLRN). It holds a routine's commands
' and their field values in memory, with only the members that TraceConfig calls. On a machine
' with the measuring program, TraceConfig references that program's type library instead.
Imports System.Collections.Generic

Namespace PCDLRN

    Public Class Application
        Public Property Visible As Boolean = True
        Public Property PartPrograms As New PartPrograms
        Public Property ActivePartProgram As PartProgram

        ''' <summary>
        ''' Nothing runs in the background here, so the stand-in is always ready.
        ''' </summary>
        Public Sub WaitUntilReady(timeout As Integer)
        End Sub
    End Class

    Public Class PartPrograms
    End Class

    Public Class PartProgram
        Public Property FullName As String
        Public ReadOnly Property Commands As New Commands

        ''' <summary>
        ''' The commands are held in memory, so there is no display to refresh.
        ''' </summary>
        Public Sub RefreshPart()
        End Sub
    End Class

    Public Class Commands
        Private ReadOnly _items As New List(Of Command)
        Private _insertAt As Integer = -1

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>
        ''' Positions start at 1.
        ''' </summary>
        Public Function Item(index As Integer) As Command
            Return _items(index - 1)
        End Function

        Public Sub InsertionPointAfter(cmd As Command)
            _insertAt = _items.IndexOf(cmd) + 1
        End Sub

        ''' <summary>
        ''' Makes a command of the given type at the insertion point, or at the end when none is
        ''' set; the next command goes after it.
        ''' </summary>
        Public Function Add(type As OBTYPE, autoTrace As Boolean) As Command
            Dim cmd As New Command With {.Type = type}
            If _insertAt < 0 Then _insertAt = _items.Count
            _items.Insert(_insertAt, cmd)
            _insertAt += 1
            Return cmd
        End Function
    End Class

    Public Class Command
        Private Shared _lastUid As Integer
        Private ReadOnly _uid As Integer
        Private ReadOnly _fields As New Dictionary(Of String, String)

        Public Sub New()
            _lastUid += 1
            _uid = _lastUid
        End Sub

        Public Property Type As OBTYPE
        ''' <summary>
        ''' A command without an ID, such as a comment or a new trace field, reads as "".
        ''' </summary>
        Public Property ID As String = ""
        Public Property DisplayID As String
        Public Property IsDimension As Boolean
        Public Property IsFCFCommand As Boolean
        Public Property IsConstructedFeature As Boolean
        Public Property IsMove As Boolean
        Public Property IsComment As Boolean
        Public Property DimensionCommand As DimensionCmd

        Public ReadOnly Property IsTraceField As Boolean
            Get
                Return Type = OBTYPE.TRACEFIELD
            End Get
        End Property

        Default Public ReadOnly Property Field(fieldType As ENUM_FIELD_TYPES, index As Integer) As String
            Get
                Return GetText(fieldType, index)
            End Get
        End Property

        Public Function GetText(fieldType As ENUM_FIELD_TYPES, index As Integer) As String
            Return GetTextEx(fieldType, index, "")
        End Function

        ''' <summary>
        ''' typeIndex names the part of the command, such as "SIZE" or "SEG=1". A field never set
        ''' reads as "".
        ''' </summary>
        Public Function GetTextEx(fieldType As ENUM_FIELD_TYPES, index As Integer, typeIndex As String) As String
            Dim value As String = Nothing
            Return If(_fields.TryGetValue(Key(fieldType, index, typeIndex), value), value, "")
        End Function

        Public Function GetToggleValue(fieldType As ENUM_FIELD_TYPES, index As Integer) As Integer
            Return GetToggleValueEx(fieldType, index, "")
        End Function

        Public Function GetToggleValueEx(fieldType As ENUM_FIELD_TYPES, index As Integer, typeIndex As String) As Integer
            Return CInt(Val(GetTextEx(fieldType, index, typeIndex)))
        End Function

        Public Function GetFieldValueEx(fieldType As ENUM_FIELD_TYPES, index As Integer, typeIndex As String) As Double
            Return Val(GetTextEx(fieldType, index, typeIndex))
        End Function

        ''' <summary>
        ''' typeIndex "" stores what GetText reads; another stores what GetTextEx reads with it.
        ''' </summary>
        Public Function PutText(text As String, fieldType As ENUM_FIELD_TYPES, index As Integer, Optional typeIndex As String = "") As Boolean
            _fields(Key(fieldType, index, typeIndex)) = text
            ' Any field type and index is stored, so this always returns True, unlike the real
            ' library, whose PutText returns False when the text cannot be set on the command.
            Return True
        End Function

        Public Function SetToggleString(toggleValue As String, fieldType As ENUM_FIELD_TYPES, index As Integer) As Boolean
            Return PutText(toggleValue, fieldType, index)
        End Function

        Public Sub GetUniqueID(ByRef hi As Integer, ByRef lo As Integer)
            hi = 0
            lo = _uid
        End Sub

        Private Shared Function Key(fieldType As ENUM_FIELD_TYPES, index As Integer, typeIndex As String) As String
            Return $"{fieldType}|{index}|{typeIndex}"
        End Function
    End Class

    Public Class DimensionCmd
        Private ReadOnly _features As Command()

        Public Sub New(ParamArray features As Command())
            _features = features
        End Sub

        Public Property Datum1 As String
        Public Property Datum2 As String
        Public Property Datum3 As String
        Public Property IsLocationAxis As Boolean
        Public Property IsTruePosAxis As Boolean

        ''' <summary>
        ''' Positions start at 1; one past the last gives Nothing.
        ''' </summary>
        Public Function GetReferencedFeature(index As Integer) As Command
            Return If(index >= 1 AndAlso index <= _features.Length, _features(index - 1), Nothing)
        End Function
    End Class

    Public Enum ENUM_FIELD_TYPES
        DATUM_FOS_FEATNAME
        DATUM_ID
        DISPLAY_TRACE
        MODE_TYPE
        MODIFIER_LIST
        REF_ID
        REPORT_LABEL_AXIS
        REPORT_LABEL_ID
        SEGMENT_TOGGLE
        SEGMENT_TYPE
        SHOW_OPTIONS
        TRACE_DATA_SOURCE
        TRACE_DISPLAY_MESSAGE
        TRACE_DISPLAY_ONREPORT
        TRACE_NAME
        TRACE_VALUE
        USE_SIZE
    End Enum

    ''' <summary>
    ''' TraceConfig branches on the numbers of the named members below; the others only need to
    ''' differ from them. Type 2117 has no member.
    ''' </summary>
    Public Enum OBTYPE
        ARC_FEATURE = 3000
        ARC_PROBE
        ARC_SLOT_FEATURE
        ARC_SLOT_PROBE
        ARC_TRACK_COMPANION_FEATURE
        ARC_TRACK_COMPANION_PROBE
        ARC_TRACK_FEATURE
        ARC_TRACK_PROBE
        BLOCK_FEATURE
        BLOCK_PROBE
        BULGE_MEASURE_FEATURE
        BULGE_MEASURE_PROBE
        CIRCLE_FEATURE
        CIRCLE_PROBE
        CONE_FEATURE
        CONE_PROBE
        CURVE_FEATURE
        CURVE_GAGE_FEATURE
        CURVE_TANGENT_FEATURE
        CYLINDER_FEATURE
        CYLINDER_PROBE
        DELTA_MEASURE_FEATURE
        DIMENSION_2D_ANGLE
        DIMENSION_2D_DISTANCE
        DIMENSION_3D_ANGLE
        DIMENSION_3D_DISTANCE
        DIMENSION_ANGULARITY
        DIMENSION_A_LOCATION
        DIMENSION_CIRCULARITY
        DIMENSION_CIRCULAR_RUNOUT
        DIMENSION_COAXIALITY
        DIMENSION_CONCENTRICITY
        DIMENSION_CYLINDRICITY
        DIMENSION_D_LOCATION
        DIMENSION_END_LOCATION
        DIMENSION_FLATNESS
        DIMENSION_FLATNESS_LOCATION
        DIMENSION_H_LOCATION
        DIMENSION_KEYIN
        DIMENSION_L_LOCATION
        DIMENSION_PARALLELISM
        DIMENSION_PA_LOCATION
        DIMENSION_PD_LOCATION
        DIMENSION_PERPENDICULARITY
        DIMENSION_PROFILE
        DIMENSION_PROFILE_LINE
        DIMENSION_PR_LOCATION
        DIMENSION_ROUGHNESS
        DIMENSION_ROUNDNESS_LOCATION
        DIMENSION_RS_LOCATION
        DIMENSION_RT_LOCATION
        DIMENSION_RUNOUT
        DIMENSION_R_LOCATION
        DIMENSION_START_ROUGHNESS
        DIMENSION_STRAIGHTNESS
        DIMENSION_STRAIGHTNESS_LOCATION
        DIMENSION_SYMMETRY
        DIMENSION_S_LOCATION
        DIMENSION_TRUE_D1_LOCATION
        DIMENSION_TRUE_D2_LOCATION
        DIMENSION_TRUE_D3_LOCATION
        DIMENSION_TRUE_DD_LOCATION
        DIMENSION_TRUE_DF_LOCATION
        DIMENSION_TRUE_DIAM_LOCATION
        DIMENSION_TRUE_FLATNESS_LOCATION
        DIMENSION_TRUE_LD_LOCATION
        DIMENSION_TRUE_LF_LOCATION
        DIMENSION_TRUE_LOCATION
        DIMENSION_TRUE_PA_LOCATION
        DIMENSION_TRUE_PR_LOCATION
        DIMENSION_TRUE_ROUNDNESS_LOCATION
        DIMENSION_TRUE_STRAIGHTNESS_LOCATION
        DIMENSION_TRUE_WD_LOCATION
        DIMENSION_TRUE_WF_LOCATION
        DIMENSION_TRUE_X_LOCATION
        DIMENSION_TRUE_Y_LOCATION
        DIMENSION_TRUE_Z_LOCATION
        DIMENSION_T_LOCATION
        DIMENSION_V_LOCATION
        DIMENSION_X_LOCATION
        DIMENSION_Y_LOCATION
        DIMENSION_Z_LOCATION
        DTM_SLOT_FEATURE
        DTM_SLOT_PROBE
        ELLIPSE_FEATURE
        ELLIPSE_PROBE
        END_MEASURED_FEATURE
        HELIX_FEATURE
        HELIX_PROBE
        LEVER_POINT_PROBE
        LINE_FEATURE
        LINE_PROBE
        PART_TEMPERATURE
        PATTERN_FEATURE
        PLANE_FEATURE
        PLANE_PROBE
        POINT_FEATURE
        POINT_PROBE
        PROFILE_FEATURE
        PROFILE_GAGE_FEATURE
        READ_TEMPERATURE
        RECTANGLE_FEATURE
        RECTANGLE_PROBE
        REG_POLYGON_FEATURE
        ROUND_SLOT_FEATURE
        ROUND_SLOT_PROBE
        SCANNED_CIRCLE
        SCANNED_GEOMETRY
        SCANNED_LINE
        SCANNED_PLANE
        SCANNED_POINT
        SCANNED_SPHERE
        SHEET_FEATURE
        SHEET_PROBE
        SLOT_FEATURE
        SLOT_PROBE
        SMALL_HOLE_FEATURE
        SPHERE_FEATURE
        SPHERE_PROBE
        SPLINE_PATH_FEATURE
        SPLIT_PLANE_FEATURE
        SYMMETRY_CALCULATION_FEATURE
        TEXT_FEATURE
        TEXT_PROBE
        THICKNESS_GAGE
        TORUS_FEATURE
        TORUS_PROBE
        TRACEFIELD
        VECTOR_POINT_FEATURE
        VECTOR_POINT_PROBE
        X_TEMPERATURE
        Y_TEMPERATURE
        Z_TEMPERATURE
        DIMENSION_START_LOCATION = 1000
        DIMENSION_TRUE_START_POSITION = 1100
        DATDEF_COMMAND = 1299
        ISO_TOLERANCE_COMMAND = 1302
        ASME_TOLERANCE_COMMAND = 1303
        ISO_SIZE_COMMAND = 1320
        ASME_SIZE_COMMAND = 1321
        GAGE_FEATURE = 2121
    End Enum

End Namespace
