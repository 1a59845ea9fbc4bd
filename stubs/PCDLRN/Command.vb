' Stand-in for the measuring program's automation library (host program, not rebuilt): a command and its data objects, kept in memory.

' What one command holds; a Command is a cursor onto one of these (Prev/Next move it).
Friend Class Rec
    Friend Type As OBTYPE
    Friend Hi, Lo, Arm As Integer
    Friend Marked, ShowIDOnCad, Skipped As Boolean
    Friend ReadOnly Fields As New Dictionary(Of String, String)
    Friend ReadOnly Toolkit As New Dictionary(Of String, Object)
    Friend Feat As FeatCmd, Dimn As DimensionCmd, Align As AlignCmnd, Move As MoveCmd
    Friend Flow As FlowControlCmd, Comm As Comment, Tip As ActiveTipCmd, Inner As ToolkitInternalCommands

    ' A feature's ID field is its ID.
    Friend Shared Function Key(field As ENUM_FIELD_TYPES, index As Integer) As String
        If field = ENUM_FIELD_TYPES.FEAT_ID_FIELD Then field = ENUM_FIELD_TYPES.ID
        Return CInt(field) & "/" & index
    End Function

    Friend ReadOnly Property Id As String
        Get
            Dim s As String = Nothing
            Return If(Fields.TryGetValue(Key(ENUM_FIELD_TYPES.ID, 0), s), s, "")
        End Get
    End Property

    ' A alignment, D dimension, W flow control, M modal, V move, C comment, K toolkit, T active tip,
    ' X constructed feature, U auto (DCC) feature, F other feature, "" none.
    Friend ReadOnly Property Kind As String
        Get
            Select Case Type
                Case OBTYPE.START_ALIGN, OBTYPE.END_ALIGN, OBTYPE.LEVEL_ALIGN, OBTYPE.ROTATE_ALIGN, OBTYPE.ROTATE_OFFSET_ALIGN,
                     OBTYPE.TRANS_ALIGN, OBTYPE.TRANSOFF_ALIGN, OBTYPE.RECALL_ALIGN, OBTYPE.ALIGNMENT_CMD, OBTYPE.ALIGNMENT_LOC_ROT,
                     OBTYPE.ALIGNRECALL_ROTATE, OBTYPE.AlignSave, OBTYPE.ALIGNEND, OBTYPE.AlignTransAlign, OBTYPE.AlignTransoffAlign
                    Return "A"
                Case OBTYPE.DIMFORMAT, OBTYPE.DIMENSION_2D_DISTANCE, OBTYPE.DIMENSION_3D_DISTANCE, OBTYPE.DIMENSION_START_LOCATION,
                     OBTYPE.DIMENSION_END_LOCATION, OBTYPE.DIMENSION_X_LOCATION, OBTYPE.DIMENSION_Y_LOCATION, OBTYPE.DIMENSION_Z_LOCATION,
                     OBTYPE.DIMENSION_D_LOCATION, OBTYPE.DIMENSION_L_LOCATION, OBTYPE.DIMENSION_T_LOCATION, OBTYPE.DIMENSION_RT_LOCATION,
                     OBTYPE.obDIMANGULARITY, OBTYPE.obDIMAXDISTANCE, OBTYPE.obDIMLOCATIONX, OBTYPE.obDIMLOCATIONY, OBTYPE.obDIMLOCATIONZ,
                     OBTYPE.obDIMMEASCURVE, OBTYPE.obDIMPOINTDIS, OBTYPE.obDIMPOSDIFF, OBTYPE.obDIMSYMMETRY, OBTYPE.obDIMTOLERANCE,
                     OBTYPE.obDIMTRUEPOSITION, OBTYPE.obTCFORMDIFF, OBTYPE.obTPDXDY, OBTYPE.obTPVALUE
                    Return "D"
                Case OBTYPE.CO_ASSIGN, OBTYPE.FC_ASSIGNMENT, OBTYPE.obASSIGNMENT, OBTYPE.FC_ONERROR, OBTYPE.LABELCMD, OBTYPE.fc_ifgoto,
                     OBTYPE.ifgoto, OBTYPE.do_start, OBTYPE.do_end, OBTYPE.GOTO_CMD, OBTYPE.PCDCMD_IF
                    Return "W"
                Case OBTYPE.MODAL_CHECKDIST, OBTYPE.MODAL_PRB_TYPE, OBTYPE.MODAL_PREHITDIST, OBTYPE.MODAL_RETRACTDIST
                    Return "M"
                Case OBTYPE.MOVEPT, OBTYPE.MOVEINC, OBTYPE.OB_MOVE_PTP, OBTYPE.PCD_ESTUP_MOVE, OBTYPE.object_move_to
                    Return "V"
                Case OBTYPE.COMMENT, OBTYPE.CO_COMMENT, OBTYPE.PCDCMD_COMMENT, OBTYPE.obCOMMENT
                    Return "C"
                Case OBTYPE.TOOLKITCOMMAND
                    Return "K"
                Case OBTYPE.ACTIVE_TIP
                    Return "T"
                Case OBTYPE.CONCIRCLE, OBTYPE.CONCIRCLE_CAST, OBTYPE.CONCIRCLE_IBF, OBTYPE.CONLINE, OBTYPE.CONPOINT, OBTYPE.CONPOINTPROJ,
                     OBTYPE.CONPOINT_CAST, OBTYPE.CONPOINT_INT, OBTYPE.CONPOINT_MID, OBTYPE.CONROUND_SLOT, OBTYPE.CONROUND_SLOT_12,
                     OBTYPE.CONROUND_SLOT_1234, OBTYPE.CONSQUARE_SLOT, OBTYPE.CONSQUARE_SLOT_12, OBTYPE.CONSQUARE_SLOT_1234,
                     OBTYPE.CO_CONSTRUCT, OBTYPE.CO_CONSTRUCT_LINE, OBTYPE.CO_CONSTRUCT_PLANE, OBTYPE.CO_FEAT_PROJECTED,
                     OBTYPE.CO_INTERSECT_LINE, OBTYPE.CO_INTERSECT_PLANE_LINE, OBTYPE.CO_PLANE_IN_CENTER, OBTYPE.CO_PNORMAL,
                     OBTYPE.GENERIC_CONSTRUCTION, OBTYPE.OB_CIRCLE_EXTR_CP, OBTYPE.OB_INTERSECT_LINE, OBTYPE.OB_PROJECT_ON,
                     OBTYPE.obFEATCONSTSET, OBTYPE.VIRT_OBJ_BEST_FIT_LINE, OBTYPE.VIRT_OBJ_BEST_FIT_PLANE, OBTYPE.VIRT_OBJ_EQ_HOLE_CTR_PLANE,
                     OBTYPE.VIRT_OBJ_LINE_FROM_PL_PL, OBTYPE.VIRT_OBJ_PARALLEL_PLANE, OBTYPE.VIRT_OBJ_PLANE, OBTYPE.VIRT_OBJ_PROJECTED_PT_PL_VEC,
                     OBTYPE.VIRT_OBJ_PT_FROM_LINE_PL, OBTYPE.VIRT_OBJ_SYMMETRY_PT, OBTYPE.VIRT_OBJ_TANGENT_PLANE_CONE, OBTYPE.VIRT_OBJ_TANGENT_PLANE_CYL
                    Return "X"
                Case OBTYPE.eMeasPointVectorCmd, OBTYPE.eVectorPointOnSurfaceCmd, OBTYPE.eMeasPointEdgeCmd, OBTYPE.eEdgePointOnSurfaceCmd,
                     OBTYPE.AUTO_VECTOR_POINT, OBTYPE.CMD_VECTOR_POINT, OBTYPE.PCD_FEAT_CIRCLE, OBTYPE.PCD_FEAT_DSLOT, OBTYPE.PCD_FEAT_POSITION_SLOT,
                     OBTYPE.Auto_Adjust_Cone, OBTYPE.object_circle, OBTYPE.object_cylinder, OBTYPE.object_edge, OBTYPE.object_gap,
                     OBTYPE.object_longhole, OBTYPE.object_longholeDCC, OBTYPE.object_plane, OBTYPE.object_polygonDCC, OBTYPE.object_sphere,
                     OBTYPE.object_surface
                    Return "U"
                Case OBTYPE.CIRCLE, OBTYPE.LINE, OBTYPE.POINT, OBTYPE.BASICPOINT, OBTYPE.BASICHIT, OBTYPE.MEASUREDPLANE, OBTYPE.ROUNDSLOT,
                     OBTYPE.SQUARESLOT, OBTYPE.OT_FREEVPOINT, OBTYPE.OT_FREELPOINT, OBTYPE.CO_FEATURE, OBTYPE.obFEATURE, OBTYPE.OB_LINE,
                     OBTYPE.BCIRC, OBTYPE.OBPOINT, OBTYPE.CYLINDER_SLICE_FEATURE
                    Return "F"
            End Select
            Return ""
        End Get
    End Property
End Class

Public Class Command
    Friend R As Rec

    Friend Sub New(cmds As Commands, r As Rec)
        Parent = cmds
        Me.R = r
    End Sub

    Public ReadOnly Property Parent As Commands

    Public ReadOnly Property Application As Application
        Get
            Return Parent.Parent.Application
        End Get
    End Property

    Public ReadOnly Property Type As OBTYPE
        Get
            Return R.Type
        End Get
    End Property

    Public Property ID As String
        Get
            Return R.Id
        End Get
        Set(value As String)
            PutText(value, ENUM_FIELD_TYPES.ID, 0)
        End Set
    End Property

    Public Property Marked As Boolean
        Get
            Return R.Marked
        End Get
        Set(value As Boolean)
            R.Marked = value
        End Set
    End Property

    ' Set when the command is marked to be skipped in execution.
    Public Property Skipped As Boolean
        Get
            Return R.Skipped
        End Get
        Set(value As Boolean)
            R.Skipped = value
        End Set
    End Property

    ' The host describes each command in words; the stand-in gives the name of its type.
    Public ReadOnly Property TypeDescription As String
        Get
            Return R.Type.ToString()
        End Get
    End Property

    Public Property ShowIDOnCad As Boolean
        Get
            Return R.ShowIDOnCad
        End Get
        Set(value As Boolean)
            R.ShowIDOnCad = value
        End Set
    End Property

    Public Sub GetUniqueID(ByRef hi As Integer, ByRef lo As Integer)
        hi = R.Hi
        lo = R.Lo
    End Sub

    ' Field values by field type and index; toggles and expressions are kept as their text.
    Public Function PutText(value As String, field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As Boolean
        R.Fields(Rec.Key(field, index)) = value
        Return True
    End Function

    Public Function GetText(field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As String
        Dim s As String = Nothing
        Return If(R.Fields.TryGetValue(Rec.Key(field, index), s), s, "")
    End Function

    Public Function GetFieldValue(field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As String
        Return GetText(field, index)
    End Function

    Public Function SetToggleString(toggle As Integer, field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As Boolean
        Return PutText(CStr(toggle), field, index)
    End Function

    Public Function GetToggleValue(field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As Integer
        Dim v As Integer
        Return If(Integer.TryParse(GetText(field, index), v), v, 0)
    End Function

    Public Function SetExpression(expression As String, field As ENUM_FIELD_TYPES, Optional index As Integer = 0) As Boolean
        Return PutText(expression, field, index)
    End Function

    Public Sub PutToolkitData(value As Object, name As String)
        R.Toolkit(name) = value
    End Sub

    ' Nothing when the name was never put.
    Public Function GetToolkitData(name As String) As Object
        Dim v As Object = Nothing
        R.Toolkit.TryGetValue(name, v)
        Return v
    End Function

    ' The value of a variable assigned (SetLeftSideOfAssignment) before this command; an empty Variable otherwise.
    Public Function SolveExpression(expression As String) As Variable
        Return If(OptimizedSolveExpression(expression), New Variable())
    End Function

    ' As SolveExpression, but Nothing when no assignment names the variable.
    Public Function OptimizedSolveExpression(expression As String) As Variable
        ' The host's SolveExpression evaluates the whole expression. This stub only matches a bare
        ' variable name against the left sides of assignments. It searches from this command
        ' backwards and returns the first match's right side as text, unevaluated, so an
        ' expression such as A+1 finds nothing here.
        Dim i As Integer = Parent.L.IndexOf(R)
        Do While i >= 0
            Dim f As FlowControlCmd = Parent.L(i).Flow
            If f IsNot Nothing AndAlso String.Equals(f.GetLeftSideOfExpression(), expression, StringComparison.OrdinalIgnoreCase) Then Return New Variable(f.GetRightSideOfExpression())
            i -= 1
        Loop
        Return Nothing
    End Function

    Public Function Prev() As Boolean
        Dim i As Integer = Parent.L.IndexOf(R)
        If i < 1 Then Return False
        R = Parent.L(i - 1)
        Return True
    End Function

    Public Function [Next]() As Boolean
        Dim i As Integer = Parent.L.IndexOf(R)
        If i < 0 OrElse i >= Parent.L.Count - 1 Then Return False
        R = Parent.L(i + 1)
        Return True
    End Function

    Public Sub Remove()
        Parent.Remove(R)
    End Sub

    ' Drawing, computing and dialogs belong to the host; the stand-in keeps the data only.
    Public Sub ReDraw()
    End Sub

    Public Sub Compute()
    End Sub

    Public Sub Dialog2(dialog As DmisDialog)
    End Sub

    Public Sub SetMasterArm()
        R.Arm = PPArm.MASTER
    End Sub

    Public Sub SetSlaveArm()
        R.Arm = PPArm.SLAVE
    End Sub

    Public ReadOnly Property MasterArm As Boolean
        Get
            Return R.Arm = PPArm.MASTER
        End Get
    End Property

    Public ReadOnly Property SlaveArm As Boolean
        Get
            Return R.Arm = PPArm.SLAVE
        End Get
    End Property

    Public ReadOnly Property BothArms As Boolean
        Get
            Return R.Arm = (PPArm.MASTER Or PPArm.SLAVE)
        End Get
    End Property

    Public ReadOnly Property IsAlignment As Boolean
        Get
            Return R.Kind = "A"
        End Get
    End Property

    Public ReadOnly Property IsDimension As Boolean
        Get
            Return R.Kind = "D"
        End Get
    End Property

    Public ReadOnly Property IsFlowControl As Boolean
        Get
            Return R.Kind = "W"
        End Get
    End Property

    Public ReadOnly Property IsModal As Boolean
        Get
            Return R.Kind = "M"
        End Get
    End Property

    Public ReadOnly Property IsMove As Boolean
        Get
            Return R.Kind = "V"
        End Get
    End Property

    Public ReadOnly Property IsComment As Boolean
        Get
            Return R.Kind = "C"
        End Get
    End Property

    Public ReadOnly Property IsToolkitCommand As Boolean
        Get
            Return R.Kind = "K"
        End Get
    End Property

    Public ReadOnly Property IsActiveTip As Boolean
        Get
            Return R.Kind = "T"
        End Get
    End Property

    Public ReadOnly Property IsConstructedFeature As Boolean
        Get
            Return R.Kind = "X"
        End Get
    End Property

    Public ReadOnly Property IsDCCFeature As Boolean
        Get
            Return R.Kind = "U"
        End Get
    End Property

    Public ReadOnly Property IsFeature As Boolean
        Get
            Return R.Kind <> "" AndAlso "XUF".Contains(R.Kind)
        End Get
    End Property

    Public ReadOnly Property FeatureCommand As FeatCmd
        Get
            If R.Feat Is Nothing Then R.Feat = New FeatCmd(Me)
            Return R.Feat
        End Get
    End Property

    Public ReadOnly Property DimensionCommand As DimensionCmd
        Get
            If R.Dimn Is Nothing Then R.Dimn = New DimensionCmd(Me)
            Return R.Dimn
        End Get
    End Property

    Public ReadOnly Property AlignmentCommand As AlignCmnd
        Get
            If R.Align Is Nothing Then R.Align = New AlignCmnd(Me)
            Return R.Align
        End Get
    End Property

    Public ReadOnly Property MoveCommand As MoveCmd
        Get
            If R.Move Is Nothing Then R.Move = New MoveCmd()
            Return R.Move
        End Get
    End Property

    Public ReadOnly Property FlowControlCommand As FlowControlCmd
        Get
            If R.Flow Is Nothing Then R.Flow = New FlowControlCmd()
            Return R.Flow
        End Get
    End Property

    Public ReadOnly Property CommentCommand As Comment
        Get
            If R.Comm Is Nothing Then R.Comm = New Comment(Me)
            Return R.Comm
        End Get
    End Property

    Public ReadOnly Property ActiveTipCommand As ActiveTipCmd
        Get
            If R.Tip Is Nothing Then R.Tip = New ActiveTipCmd()
            Return R.Tip
        End Get
    End Property

    Public ReadOnly Property ToolkitInternalCommands As ToolkitInternalCommands
        Get
            If R.Inner Is Nothing Then R.Inner = New ToolkitInternalCommands(New Command(Parent, R))
            Return R.Inner
        End Get
    End Property
End Class

Public Class FeatCmd
    Private ReadOnly Owner As Command
    Private ReadOnly Data As New Dictionary(Of String, Double())
    Friend ReadOnly InputOffsets As New Dictionary(Of Integer, Double)

    Friend Sub New(owner As Command)
        Me.Owner = New Command(owner.Parent, owner.R)
    End Sub

    Public ReadOnly Property Parent As Command
        Get
            Return New Command(Owner.Parent, Owner.R)
        End Get
    End Property

    Public Property ID As String
        Get
            Return Owner.ID
        End Get
        Set(value As String)
            Owner.ID = value
        End Set
    End Property

    Public Property NumHits As Integer
    Public Property InitHits As Integer
    Public Property PermHits As Integer
    Public Property NumHitsPerRow As Integer
    Public Property NumRows As Integer
    Public Property Spacer As Double
    Public Property Depth As Double
    Public Property Thickness As Double
    Public Property EdgeThickness As Double
    Public Property Indent As Double
    Public Property AutoMoveDistance As Double
    Public Property StartAngle As Double
    Public Property EndAngle As Double
    Public Property StartAngle2 As Double
    Public Property EndAngle2 As Double
    Public Property TheoAngle As Double
    Public Property TheoDiam As Double
    Public Property TheoHeight As Double
    Public Property TheoLength As Double
    Public Property UsePin As Boolean

    ' One store with the fields: the point (DATA_XYZ, FDATA_CENTROID, PutPoint FPTYP_POINT) is the fields X, Y, Z, the vector (DATA_IJK,
    ' FDATA_VECTOR, PutVector FVTYP_NORMAL or FVECTOR_VECTOR) the fields I, J, K; nominal in eFeatK_Nom*, measured (FDATA_MEAS) in MEAS_*, and a measured
    ' read answers the nominal until measured values are put. Other data is kept apart by type and data set. Coordinate system,
    ' alignment and plane are taken as given.
    Private Shared ReadOnly Nominal As ENUM_FIELD_TYPES()() = {
        ({ENUM_FIELD_TYPES.eFeatK_NomPosX, ENUM_FIELD_TYPES.eFeatK_NomPosY, ENUM_FIELD_TYPES.eFeatK_NomPosz}),
        ({ENUM_FIELD_TYPES.eFeatK_NomI, ENUM_FIELD_TYPES.eFeatK_NomJ, ENUM_FIELD_TYPES.eFeatK_NomK})}
    Private Shared ReadOnly Measured As ENUM_FIELD_TYPES()() = {
        ({ENUM_FIELD_TYPES.MEAS_X, ENUM_FIELD_TYPES.MEAS_Y, ENUM_FIELD_TYPES.MEAS_Z}), ({ENUM_FIELD_TYPES.MEAS_I, ENUM_FIELD_TYPES.MEAS_J, ENUM_FIELD_TYPES.MEAS_K})}

    ' 0 point, 1 vector, -1 other data.
    Private Shared Function Kind(type As FDATA_TYPES) As Integer
        Select Case type
            Case FDATA_TYPES.DATA_XYZ, FDATA_TYPES.FDATA_CENTROID : Return 0
            Case FDATA_TYPES.DATA_IJK, FDATA_TYPES.FDATA_VECTOR : Return 1
        End Select
        Return -1
    End Function

    Private Function IsSet(fields As ENUM_FIELD_TYPES()) As Boolean
        Return fields.Any(Function(f) Owner.GetText(f) <> "")
    End Function

    Private Sub Write(k As Integer, dataSet As FDATA_DATASET, a As Double, b As Double, c As Double)
        Dim f As ENUM_FIELD_TYPES() = If(dataSet = FDATA_DATASET.FDATA_MEAS, Measured(k), Nominal(k))
        Dim v As Double() = {a, b, c}
        For n As Integer = 0 To 2
            Owner.PutText(CStr(v(n)), f(n))
        Next
    End Sub

    Public Function PutData(pd As PointData, type As FDATA_TYPES, dataSet As FDATA_DATASET, coordSys As FDATA_COORDSYS, Optional alignId As String = "", Optional plane As ENUM_PLANE_TYPE = 0) As Boolean
        Select Case Kind(type)
            Case 0 : Write(0, dataSet, pd.X, pd.Y, pd.Z)
            Case 1 : Write(1, dataSet, pd.I, pd.J, pd.K)
            Case Else : Data(CInt(type) & "/" & CInt(dataSet)) = {pd.X, pd.Y, pd.Z, pd.I, pd.J, pd.K}
        End Select
        Return True
    End Function

    Public Function PutDataRelease(pd As PointData, type As FDATA_TYPES, dataSet As FDATA_DATASET, coordSys As FDATA_COORDSYS, alignId As String, plane As ENUM_PLANE_TYPE) As Boolean
        Return PutData(pd, type, dataSet, coordSys, alignId, plane)
    End Function

    ' False, and pd unchanged, when nothing was put for this type and set; a point read sets X, Y, Z, a vector read I, J, K.
    Public Function GetData(ByRef pd As PointData, type As FDATA_TYPES, dataSet As FDATA_DATASET, Optional coordSys As FDATA_COORDSYS = 0, Optional alignId As String = "", Optional plane As ENUM_PLANE_TYPE = 0) As Boolean
        Dim k As Integer = Kind(type)
        Dim v As Double() = Nothing
        If k >= 0 Then
            Dim f As ENUM_FIELD_TYPES() = If(dataSet = FDATA_DATASET.FDATA_MEAS AndAlso IsSet(Measured(k)), Measured(k), Nominal(k))
            If Not IsSet(f) Then Return False
            ' Feature text is written with CStr in the machine's culture (here and by the callers), and read back in it.
            Dim d As Double
            v = f.Select(Function(x) If(Double.TryParse(Owner.GetText(x), d), d, 0)).ToArray()
        ElseIf Not Data.TryGetValue(CInt(type) & "/" & CInt(dataSet), v) Then
            Return False
        End If
        If pd Is Nothing Then pd = New PointDataClass()
        If k <> 1 Then pd.XYZ(v(0), v(1), v(2))
        If k = 1 Then pd.IJK(v(0), v(1), v(2))
        If k < 0 Then pd.IJK(v(3), v(4), v(5))
        Return True
    End Function

    Public Function PutVector(type As FVECTOR_TYPES, dataSet As FDATA_DATASET, i As Double, j As Double, k As Double) As Boolean
        If type = FVECTOR_TYPES.FVTYP_NORMAL OrElse type = FVECTOR_TYPES.FVECTOR_VECTOR Then Write(1, dataSet, i, j, k) Else Data("V" & CInt(type) & "/" & CInt(dataSet)) = {0, 0, 0, i, j, k}
        Return True
    End Function

    Public Function PutPoint(type As FPOINT_TYPES, dataSet As FDATA_DATASET, x As Double, y As Double, z As Double) As Boolean
        If type = FPOINT_TYPES.FPTYP_POINT Then Write(0, dataSet, x, y, z) Else Data("P" & CInt(type) & "/" & CInt(dataSet)) = {x, y, z, 0, 0, 0}
        Return True
    End Function

    Public Sub Evaluate(Optional type As EVALUATION_TYPES = 0)
    End Sub

    ' The input features are the command's REF_ID fields 1, 2, ... in the order added.
    Public Sub AddInputFeatures(ids As String())
        Dim n As Integer = 1
        While Owner.GetText(ENUM_FIELD_TYPES.REF_ID, n) <> "" : n += 1 : End While
        For Each id As String In ids
            Owner.PutText(id, ENUM_FIELD_TYPES.REF_ID, n) : n += 1
        Next
    End Sub

    Public Sub SetInputOffset(index As Integer, value As Double)
        InputOffsets(index) = value
    End Sub
End Class

Public Class DimensionCmd
    Private ReadOnly Owner As Command

    Friend Sub New(owner As Command)
        Me.Owner = owner
    End Sub

    Public Property Id As String
    ' The two features are the command's REF_ID fields 1 and 2.
    Public Property Feat1 As String
        Get
            Return Owner.GetText(ENUM_FIELD_TYPES.REF_ID, 1)
        End Get
        Set(value As String)
            Owner.PutText(value, ENUM_FIELD_TYPES.REF_ID, 1)
        End Set
    End Property
    Public Property Feat2 As String
        Get
            Return Owner.GetText(ENUM_FIELD_TYPES.REF_ID, 2)
        End Get
        Set(value As String)
            Owner.PutText(value, ENUM_FIELD_TYPES.REF_ID, 2)
        End Set
    End Property
    Public Property Nominal As Double
    Public Property Plus As Double
    Public Property Minus As Double
    Public Property Axis As ENUM_DIM_AXISTYPE
    Public Property ParallelPerpendicular As ENUM_DIM_PERP_PARALLEL
    Public Property TruePositionModifier As ENUM_DIM_TP_MODIFIER
End Class

Public Class AlignCmd
    Friend ReadOnly Owner As Command

    Friend Sub New(owner As Command)
        Me.Owner = New Command(owner.Parent, owner.R)
    End Sub

    Public ReadOnly Property ID As String
        Get
            Return Owner.ID
        End Get
    End Property

    Public Property AXIS As ENUM_AXIS_TYPE
    Public Property InitID As String
    Public Property FeatID As String
    Public Property FeatID2 As String
    Public Property ExternalFileID As String
    Public Property ExternalID As String
    Public Property Offset As Double
    Public Property CadToPartMatrix As New DmisMatrix()
    Public Property MachineToPartMatrix As New DmisMatrix()
End Class

Public Class AlignCmnd
    Inherits AlignCmd

    Friend Sub New(owner As Command)
        MyBase.New(owner)
    End Sub
End Class

Public Class MoveCmd
    Public Property XYZ As PointData
    Public Property OldTip As PointData
End Class

Public Class Comment
    Private ReadOnly Owner As Command

    Friend Sub New(owner As Command)
        Me.Owner = New Command(owner.Parent, owner.R)
    End Sub

    Public Property ID As String
        Get
            Return Owner.ID
        End Get
        Set(value As String)
            Owner.ID = value
        End Set
    End Property

    Public Property CommentType As ENUM_PCD_COMMENT_TYPES
    Friend ReadOnly Lines As New Dictionary(Of Integer, String)

    Public Sub SetLine(index As Integer, text As String)
        Lines(index) = text
    End Sub
End Class

Public Class FlowControlCmd
    Private Left As String = ""
    Private Right As String = ""
    Public Property Expression As String = ""
    Public Property Label As String = ""

    Public Sub SetLeftSideOfAssignment(s As String)
        Left = s
    End Sub

    Public Sub SetRightSideOfAssignment(s As String)
        Right = s
    End Sub

    Public Function GetLeftSideOfExpression() As String
        Return Left
    End Function

    Public Function GetRightSideOfExpression() As String
        Return Right
    End Function
End Class

Public Class ActiveTipCmd
    Public Property TipID As String = ""
    Friend Shank As Double()

    ' The host picks the tip whose shank runs along the vector; the stand-in names that tip by the vector.
    Public Sub SetShankVector(i As Double, j As Double, k As Double)
        Shank = {i, j, k}
        TipID = String.Format(Globalization.CultureInfo.InvariantCulture, "SHANK {0:0.####} {1:0.####} {2:0.####}", Math.Round(i, 4) + 0.0, Math.Round(j, 4) + 0.0, Math.Round(k, 4) + 0.0)
    End Sub
End Class

' A variable's value as the program holds it; VariableType 0 (no member) when nothing was found.
Public Class Variable
    Public ReadOnly Property VariableType As VARIABLE_TYPE_TYPES
    Public ReadOnly Property StringValue As String = ""
    Public ReadOnly Property LongValue As Integer
    Public ReadOnly Property DoubleValue As Double

    Friend Sub New()
    End Sub

    Friend Sub New(value As String)
        _StringValue = value
        If Integer.TryParse(value, _LongValue) Then
            _VariableType = VARIABLE_TYPE_TYPES.LONG_VAR
        ElseIf Double.TryParse(value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, _DoubleValue) Then
            _VariableType = VARIABLE_TYPE_TYPES.REAL_VAR
        Else
            _VariableType = VARIABLE_TYPE_TYPES.STRING_VAR
        End If
    End Sub
End Class
