Imports PCDLRN
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature

Namespace WriteFeaturesToPP

''' <summary>
''' The DMIS-like building blocks: each writer adds its commands after the cursor command and
''' leaves the cursor on the last command written.
''' </summary>
Public Module Schreibe_DMISLikeToPP

    Public SchreibeAusrichtung As New ClsWriteAlignment()

#Region "Helpers"
    ''' <summary>
    ''' Inserts a new command of obType directly after cmd and repoints the caller's cmd at it
    ''' through ByRef. This is how every writer in the module moves its cursor forward. The new
    ''' command gets the arm assignment and is marked. Its fields are still empty, so the caller
    ''' fills them and then calls Done.
    ''' </summary>
    Friend Function NewCmd(ByRef cmd As Command, obType As OBTYPE, arm As ENUM_ARMASSIGNMENT) As Command
        Dim cmds As Commands = cmd.Parent
        cmds.InsertionPointAfter(cmd)
        cmd = cmds.Add(obType, True)
        Sub_AssignArm(cmd, arm, False)
        cmd.Marked = True
        Return cmd
    End Function

    ''' <summary>
    ''' Closes a write by redrawing the command and moving the insertion point behind it. The next
    ''' Add of the command list therefore lands after it, and a run of writes keeps its order even
    ''' for callers that add without NewCmd.
    ''' </summary>
    Friend Function Done(cmd As Command) As Command
        cmd.ReDraw()
        cmd.Parent.InsertionPointAfter(cmd)
        Return cmd
    End Function

    Friend Sub Fehler(ex As Exception, sName As String)
        MessageBox.Show(ex.Message, "Schreibe_DMISLikeToPP - " & sName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>The exception message of the writers beside ClsWriteFeaturesToPP (ClsSchreibeSuchlauf1), as that class shows its own.</summary>
    Friend Sub GenericExeptionMessage(ex As Exception, sSubOrFunctionName As String)
        Fehler(ex, sSubOrFunctionName)
    End Sub

    ''' <summary>The nearest command of the given type at or before cmd, or Nothing.</summary>
    Private Function FindBack(cmd As Command, obType As OBTYPE) As Command
        Dim cmds As Commands = cmd.Parent
        ' Walks backwards from cmd's own index down to index 1, so a command of the searched type
        ' at cmd itself counts. The nearest earlier one wins over any further up.
        For i As Integer = cmds.IndexOf(cmd) To 1 Step -1
            Dim c As Command = cmds.Item(i)
            If c.Type = obType Then Return c
        Next
        Return Nothing
    End Function

    Private Function ModalDistance(cmd As Command, obType As OBTYPE, dDefault As Double) As Double
        Dim c As Command = FindBack(cmd, obType)
        ' With no such command before cmd, the caller's default is used. A command that is found
        ' but whose distance text does not parse yields 0, not the default.
        If c Is Nothing Then Return dDefault
        Dim d As Double ' the text as written, in the machine's culture
        Return If(Double.TryParse(c.GetText(ENUM_FIELD_TYPES.FLD_DISTANCE, 0), d), d, 0)
    End Function

    Private Function WriteModalDistance(ByRef cmd As Command, obType As OBTYPE, dValue As Double, arm As ENUM_ARMASSIGNMENT) As Command
        NewCmd(cmd, obType, arm)
        ' The value is written with the invariant culture, so 2.5 always becomes "2.5" whatever
        ' the machine's decimal separator.
        cmd.PutText(dValue.ToString(Globalization.CultureInfo.InvariantCulture), ENUM_FIELD_TYPES.FLD_DISTANCE, 0)
        Return Done(cmd)
    End Function

    Private Function WriteMove(ByRef cmd As Command, pt As Point, arm As ENUM_ARMASSIGNMENT) As Command
        NewCmd(cmd, OBTYPE.PCD_ESTUP_MOVE, arm)
        cmd.MoveCommand.XYZ = pt.ToPCDPointData
        Return Done(cmd)
    End Function

    Private Function AlignBlock(ByRef cmd As Command, sID As String, arm As ENUM_ARMASSIGNMENT) As Command
        Dim sRef As String = String.Empty
        ' The current alignment is read before the START_ALIGN is added, so the new block refers
        ' to the system that was active at cmd. With no current alignment the reference stays an
        ' empty string.
        Dim cur As Command = cmd.Parent.CurrentAlignment
        If cur IsNot Nothing Then sRef = cur.ID
        NewCmd(cmd, OBTYPE.START_ALIGN, arm)
        cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
        cmd.PutText(sRef, ENUM_FIELD_TYPES.REF_ID, 1)
        ' Stores the unique ID of the new alignment command in the module's m_LastAlignmentUID,
        ' overwriting the one from any earlier block.
        cmd.GetUniqueID(m_LastAlignmentUID.Hi, m_LastAlignmentUID.Lo)
        Return Done(cmd)
    End Function

    Private Function EndAlign(ByRef cmd As Command, arm As ENUM_ARMASSIGNMENT) As Command
        NewCmd(cmd, OBTYPE.END_ALIGN, arm)
        Return Done(cmd)
    End Function

    ''' <summary>Toggle 1 = Z, 2 = X, 3 = Y, as the alignment writers of this part set FIELD_TOGGLES17.</summary>
    Friend Function AxisToggle(axis As AXIS_TYPE) As Integer
        ' Both the plain and the P variant of an axis map to the same toggle. Z and any value not
        ' listed fall to toggle 1.
        Select Case axis
            Case AXIS_TYPE.X_AXIS, AXIS_TYPE.XP_AXIS : Return 2
            Case AXIS_TYPE.Y_AXIS, AXIS_TYPE.YP_AXIS : Return 3
            Case Else : Return 1
        End Select
    End Function

    Private Function Inv(d As Double) As String
        Return d.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function PutXYZ(cmd As Command, pt As Point, vec As Vektor3) As Command
        ' A Nothing point or vector leaves that field of the feature unchanged. Both are written
        ' as nominal data in the parent's coordinate system.
        If pt IsNot Nothing Then cmd.FeatureCommand.PutData(pt.ToPCDPointData, FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.CS_USE_PARENT)
        If vec IsNot Nothing Then cmd.FeatureCommand.PutData(vec.ToPCDPointData, FDATA_TYPES.DATA_IJK, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.CS_USE_PARENT)
        Return cmd
    End Function

    ''' <summary>The location axis of each tolerance type, as 006 and ClsWriteFeaturesToPP.AbstandIXVIVANUndVx read them: 10/11/12 X/Y/Z, 4 the diameter (a slot's width), 13 a slot's length, 2 the surface.</summary>
    Private ReadOnly TolAxis As New Dictionary(Of String, OBTYPE) From {
        {"10", OBTYPE.DIMENSION_X_LOCATION}, {"11", OBTYPE.DIMENSION_Y_LOCATION}, {"12", OBTYPE.DIMENSION_Z_LOCATION},
        {"4", OBTYPE.DIMENSION_D_LOCATION}, {"13", OBTYPE.DIMENSION_L_LOCATION}, {"2", OBTYPE.DIMENSION_T_LOCATION}}

    Private Function HitIDs(hits As IEnumerable(Of ClsVWHit)) As List(Of String)
        ' Keeps the order of the hits, so the input list of a construction matches the order in
        ' which they were measured.
        Return hits.Select(Function(h) h.ID).ToList
    End Function
#End Region

#Region "State and transformation"
    Public Sub Sub_AssignArm(cmd As Command, arm As ENUM_ARMASSIGNMENT, IsForceMasterArm As Boolean)
        ' Arm values that are neither master nor slave leave the command's arm as it is, unless
        ' IsForceMasterArm asks for the master arm.
        Select Case arm
            Case ENUM_ARMASSIGNMENT.arm2, ENUM_ARMASSIGNMENT.Slave, ENUM_ARMASSIGNMENT.ARM_SLAVE
                cmd.SetSlaveArm()
            Case ENUM_ARMASSIGNMENT.arm1, ENUM_ARMASSIGNMENT.ARM_MASTER
                cmd.SetMasterArm()
            Case Else
                If IsForceMasterArm Then cmd.SetMasterArm()
        End Select
    End Sub

    Public Function GetCurrentPrehit(cmd As Command) As Double
        Return New ClsCommandWrapper(cmd).GetCurrentPrehit
    End Function

    Public Function GetCurrentRetract(cmd As Command) As Double
        ' Falls back to the module's last m_Retract when no retract modal exists before cmd. After
        ' the first initialisation a missing modal therefore keeps the previous value rather than
        ' resetting it.
        Return ModalDistance(cmd, OBTYPE.MODAL_RETRACTDIST, m_Retract)
    End Function

    Public Function GetCurrentTheoProbeRad(cmd As Command) As Double
        Dim c As Command = FindBack(cmd, OBTYPE.ACTIVE_TIP)
        If c Is Nothing Then Return m_TheoProbeRad
        Dim d As Double ' the text as written, in the machine's culture
        ' The tip's theoretical diameter is halved, so a tip with diameter text "4" gives a radius
        ' of 2. Text that does not parse gives 0, and no tip before cmd gives the stored
        ' m_TheoProbeRad.
        Return If(Double.TryParse(c.GetText(ENUM_FIELD_TYPES.THEO_DIA_FIELD, 0), d), d, 0) / 2
    End Function

    ''' <summary>Takes the nominal geometry of the feature and the probe values at the cursor into the module state.</summary>
    Public Sub Initialize_GlobalObjects(curCSVFeature As ClsCSVFeature, cmd As Command)
        Try
            ' The MTA attributes take precedence over the CSV feature's own vectors. In the
            ' fallback the plane's orient vector is the feature's orient vector, since the CSV
            ' feature offers only one.
            Dim mta = curCSVFeature.MathAttibutesMTA
            If mta IsNot Nothing Then
                m_FeatureCenter = mta.FeatureCenterCAD
                m_FeatureNormalVector = mta.FeatureVektorCAD
                m_FeatureOrientVector = mta.FeatureOrientVektorCAD
                m_PlaneNormalVector = mta.PlaneVektorCAD
                m_PlaneOrientVector = mta.PlaneOrientVektorCAD
            Else
                m_FeatureCenter = curCSVFeature.Point
                m_FeatureNormalVector = curCSVFeature.Vector
                m_FeatureOrientVector = curCSVFeature.OrientVector
                m_PlaneNormalVector = curCSVFeature.PlaneVector
                m_PlaneOrientVector = curCSVFeature.OrientVector
            End If
            ' The level axis is only refreshed when a normal vector exists. Otherwise it keeps the
            ' axis of the feature initialised before.
            If m_FeatureNormalVector IsNot Nothing Then m_FeaturePCDLevelAxis = m_FeatureNormalVector.GetPCDLevelAxisForVW(False)
            Dim aln As Command = cmd.Parent.CurrentAlignment
            ' The CAD-to-part matrix (and m_CADKS with it) changes only when cmd has a current
            ' alignment with alignment data. Otherwise the matrix of the previous call stays in
            ' use.
            If aln IsNot Nothing AndAlso aln.AlignmentCommand IsNot Nothing Then
                m_CadToPartDMISMatrix = aln.AlignmentCommand.CadToPartMatrix
                m_CADKS = m_CadToPartDMISMatrix
            End If
            m_Prehit = GetCurrentPrehit(cmd)
            ' The retract must be read before m_Retract is overwritten, because GetCurrentRetract
            ' uses the old value as its fallback.
            m_Retract = GetCurrentRetract(cmd)
            m_TheoProbeRad = GetCurrentTheoProbeRad(cmd)
            m_ArmAssignment = curCSVFeature.ArmAssignment
        Catch ex As Exception
            ' An exception shows a message and leaves the state partly updated. Fields assigned
            ' before the failing step hold the new feature's values, while the rest keep the old
            ' ones.
            Fehler(ex, NameOf(Initialize_GlobalObjects))
        End Try
    End Sub

    Public Function Transform_PointForward_CADToPart(mtx As DmisMatrix, pt As Point) As Point
        Dim pd As PointData = pt.ToPCDPointData
        ' A Nothing matrix leaves the coordinates as they are, so the point comes back as an
        ' unchanged new Point.
        If mtx IsNot Nothing Then mtx.TransformDataForward(pd, ENUM_TRANSFORMATION_TYPES.TRANSFORM_POINT, ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
        Return New Point(pd.X, pd.Y, pd.Z)
    End Function

    Public Function Transform_VectorForward_CADToPart(mtx As DmisMatrix, v As Vektor3) As Vektor3
        ' A vector carries no position. Transforming the origin and the vector's tip and then
        ' subtracting cancels the translation and leaves only the rotation. For example, a pure
        ' shift by (10,0,0) maps (1,0,0) to (11,0,0) and the origin to (10,0,0), which gives
        ' (1,0,0) again.
        Dim p0 As Point = Transform_PointForward_CADToPart(mtx, New Point(0, 0, 0))
        Dim p1 As Point = Transform_PointForward_CADToPart(mtx, v.ToPoint)
        Return (p1 - p0).ToVector
    End Function

    Public Function Transform_VectorPointForward_CADToPart(mtx As DmisMatrix, vp As VectorPoint) As VectorPoint
        Return New VectorPoint(Transform_PointForward_CADToPart(mtx, vp.Point), Transform_VectorForward_CADToPart(mtx, vp.Vector))
    End Function
#End Region

#Region "Comments, labels, variables"
    Public Function Schreibe_KommentarNoReport(ByRef cmd As Command, sLines As String(), arm As ENUM_ARMASSIGNMENT) As Command
        Try
            ' NewCmd already repoints cmd, so after a failure further down the caller's cursor is
            ' on the new, partly filled comment. The Return at the end then hands back that
            ' command.
            NewCmd(cmd, OBTYPE.CO_COMMENT, arm)
            cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.PCT_COMMENT_NORMAL
            ' Comment lines in the command are numbered from 1, so array element i goes to line i
            ' + 1.
            For i As Integer = 0 To sLines.Length - 1
                cmd.CommentCommand.SetLine(i + 1, sLines(i))
            Next
            Return Done(cmd)
        Catch ex As Exception
            Fehler(ex, NameOf(Schreibe_KommentarNoReport))
        End Try
        Return cmd
    End Function

    Public Function Schreibe_KommentarNoReport(ByRef cmd As Command, sLine As String, arm As ENUM_ARMASSIGNMENT) As Command
        Return Schreibe_KommentarNoReport(cmd, {sLine}, arm)
    End Function

    ''' <summary>The comment of a step of the VW norm; the step goes to the feature's step progress bar.</summary>
    Public Function Schreibe_KommentarNoReport(ByRef cmd As Command, sLines As String(), curCSVFeature As ClsCSVFeature, Schritt As ENUM_SCHRITT) As Command
        ' The progress bar takes the step's enum value directly. The report is only sent when the
        ' feature has status info and a progress receiver, and the comment is written in either
        ' case.
        Dim info As Common.BasisKlassen.ClsStatusBarInfo = curCSVFeature.StatusBarInfoTwo
        If info IsNot Nothing Then
            info.ProgressbarTwo.Value = Schritt
            curCSVFeature.Progress?.Report(info)
        End If
        Return Schreibe_KommentarNoReport(cmd, sLines, curCSVFeature.ArmAssignment)
    End Function

    Public Function Schreibe_Sprungmarke(ByRef cmd As Command, sLabel As String, arm As ENUM_ARMASSIGNMENT) As Command
        NewCmd(cmd, OBTYPE.LABELCMD, arm)
        cmd.PutText(sLabel, ENUM_FIELD_TYPES.ID, 0)
        Return Done(cmd)
    End Function

    Public Function Schreibe_Variable_VWGStandardPart(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Command
        Try
            NewCmd(cmd, OBTYPE.CO_ASSIGN, curCSVFeature.ArmAssignment)
            ' Produces an assignment such as NORMTEIL_<feature ID> = "<standard part type>". The
            ' type is wrapped in quotes so the part program reads it as a string, not as a
            ' variable name.
            cmd.FlowControlCommand.SetLeftSideOfAssignment("NORMTEIL_" & curCSVFeature.ID)
            cmd.FlowControlCommand.SetRightSideOfAssignment("""" & curCSVFeature.Normteil.Typ.ToString & """")
            Return Done(cmd)
        Catch ex As Exception
            Fehler(ex, NameOf(Schreibe_Variable_VWGStandardPart))
        End Try
        Return cmd
    End Function
#End Region

#Region "Probe modals and moves"
    Public Function Schreibe_PrehitDistance(ByRef cmd As Command, dValue As Double, arm As ENUM_ARMASSIGNMENT) As Command
        Return WriteModalDistance(cmd, OBTYPE.MODAL_PREHITDIST, dValue, arm)
    End Function

    Public Function Schreibe_RetractDistance(ByRef cmd As Command, dValue As Double, arm As ENUM_ARMASSIGNMENT) As Command
        Return WriteModalDistance(cmd, OBTYPE.MODAL_RETRACTDIST, dValue, arm)
    End Function

    ''' <summary>Lowers the prehit to the largest value the hole allows; True when a command was written.</summary>
    Public Function Schreibe_PrehitToItsMaximumPossibleValueIfNeeded(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Boolean
        ' The limit is the hole-dependent prehit that ClsVWLochMessung works out for the current
        ' flip state, for example the value Berechne_AlleVWLochPunkteInCADReference sets below.
        Dim dMax As Double = curCSVFeature.Hitpattern.VWLochMessung.GetPrehitDistanceFlipDependent
        ' Nothing is written when the active prehit already fits. With a current prehit of 3 and a
        ' limit of 2.5, a prehit command of 2.5 is added and True is returned.
        If GetCurrentPrehit(cmd) <= dMax Then Return False
        Schreibe_PrehitDistance(cmd, dMax, curCSVFeature.ArmAssignment)
        Return True
    End Function

    Public Function Schreibe_RetractToItsMaximumPossibleValueIfNeeded(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Boolean
        Dim dMax As Double = curCSVFeature.Hitpattern.VWLochMessung.GetPrehitDistanceFlipDependent
        ' The retract is compared with the same flip-dependent value as the prehit above, and a
        ' retract modal is only added when the current retract exceeds it.
        If GetCurrentRetract(cmd) <= dMax Then Return False
        Schreibe_RetractDistance(cmd, dMax, curCSVFeature.ArmAssignment)
        Return True
    End Function

    Public Function Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVectorWithDistance(ByRef cmd As Command, dDistance As Double, curCSVFeature As ClsCSVFeature) As Command
        ' Refreshes the module state first, so the centre and normal belong to this feature and
        ' not to the one written before.
        Initialize_GlobalObjects(curCSVFeature, cmd)
        ' Both the centre and the normal are converted into the coordinates of the alignment
        ' active at cmd. With centre (100,0,0), normal (0,0,1) and distance 3 the move goes to
        ' (100,0,3) in those coordinates.
        Dim pt As Point = m_FeatureCenter.ToLocalCoordinates(cmd) + m_FeatureNormalVector.ToLocalCoordinates(cmd) * dDistance
        Return WriteMove(cmd, pt, curCSVFeature.ArmAssignment)
    End Function

    Public Function Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(ByRef cmd As Command, arm As ENUM_ARMASSIGNMENT, curCSVFeature As ClsCSVFeature) As Command
        ' The clearance is the prehit plus the theoretical probe radius found at cmd, so prehit 2
        ' and a 3 mm tip give 2 + 1.5 = 3.5 along the normal.
        Return Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVectorWithDistance(cmd, GetCurrentPrehit(cmd) + GetCurrentTheoProbeRad(cmd), curCSVFeature)
    End Function

    Public Function Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVectorWithDistance(ByRef cmd As Command, dDistance As Double, arm As ENUM_ARMASSIGNMENT) As Command
        ' Unlike the feature-normal variant, this one does not initialise the module state, so the
        ' centre and plane normal are those of the last Initialize_GlobalObjects call.
        Dim pt As Point = m_FeatureCenter.ToLocalCoordinates(cmd) + m_PlaneNormalVector.ToLocalCoordinates(cmd) * dDistance
        Return WriteMove(cmd, pt, arm)
    End Function

    Public Function Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(ByRef cmd As Command, arm As ENUM_ARMASSIGNMENT, curCSVFeature As ClsCSVFeature) As Command
        Initialize_GlobalObjects(curCSVFeature, cmd)
        Return Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVectorWithDistance(cmd, GetCurrentPrehit(cmd) + GetCurrentTheoProbeRad(cmd), arm)
    End Function

    Public Function Schreibe_MoveCommandVWEdgePoint(ByRef cmd As Command, move As ClsMove, arm As ENUM_ARMASSIGNMENT) As Command
        ' The move object inserts its own command at cmd. The arm and Done are then applied to
        ' whatever cmd refers to after that call.
        move.WriteMove(cmd)
        Sub_AssignArm(cmd, arm, False)
        Return Done(cmd)
    End Function

    ''' <summary>Move above the first search point on the circle, coming from the VAP.</summary>
    Public Function Schreibe_MoveCommand_LB_BetweenVAPAnd1stLageerkennungspunktOnCircle(ByRef cmd As Command, LagebestHits As ClsVWHits, VapHits As ClsVWHits, curCSVFeature As ClsCSVFeature) As Command
        Dim vap As ClsVWHit = VapHits.Item(0)
        Dim hit As ClsVWHit = LagebestHits.Item(0)
        ' Starts from the VAP lifted by prehit plus probe radius along its vector, so the midpoint
        ' below stays clear of the surface on the VAP side.
        Dim pt As Point = vap.Point + vap.Vector * (GetCurrentPrehit(cmd) + GetCurrentTheoProbeRad(cmd))
        ' Averages all three coordinates with the first search hit. For example, VAP (0,0,0) with
        ' vector (0,0,1) and a clearance of 4 gives (0,0,4), and with a hit at (10,0,-2) the move
        ' goes to (5,0,1).
        pt = New Point((pt.X + hit.Point.X) / 2, (pt.Y + hit.Point.Y) / 2, (pt.Z + hit.Point.Z) / 2)
        Return WriteMove(cmd, pt.ToLocalCoordinates(cmd), curCSVFeature.ArmAssignment)
    End Function

    Public Function Schreibe_MoveCommand_LB_Between3rdstLageerkennungspunktOnCircleAndPlaneOnTop(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, LagebestHits As ClsVWHits, PlaneOnTopHits As ClsVWHits, IsLocal As Boolean) As Command
        ' Uses the last search hit of the list, whatever its count, as the starting side of the
        ' move.
        Dim hit As ClsVWHit = LagebestHits.Item(LagebestHits.Count - 1)
        Dim top As ClsVWHit = PlaneOnTopHits.Item(0)
        Dim pt As Point = top.Point + top.Vector * (GetCurrentPrehit(cmd) + GetCurrentTheoProbeRad(cmd))
        ' Only X and Y are averaged; Z is kept from the lifted top point, so the move stays at the
        ' clearance height of the plane. Top (0,0,5) lifted by 3 and a last hit at (8,4,-1) give
        ' (4,2,8).
        pt = New Point((pt.X + hit.Point.X) / 2, (pt.Y + hit.Point.Y) / 2, pt.Z)
        ' IsLocal tells that the hits are already in the coordinates at cmd, so no second
        ' conversion is applied.
        If Not IsLocal Then pt = pt.ToLocalCoordinates(cmd)
        Return WriteMove(cmd, pt, curCSVFeature.ArmAssignment)
    End Function

    ''' <summary>The point and vector of the operation's first feature; Write_AvoidanceMove moves the auto-move distance along the vector from it.</summary>
    Public Function Berechne_BewegungspunktFürVWG_EDGE(curOPR As CSV_OPR) As VectorPoint
        Dim feats = curOPR.FeatureInExecutionOrder
        ' Returns Nothing for an operation without features, so callers have to check before
        ' moving.
        If feats Is Nothing OrElse feats.Count = 0 Then Return Nothing
        Return New VectorPoint(feats(0).Point, feats(0).Vector)
    End Function
#End Region

#Region "Alignments"
    Public Function Schreibe_Ausrichtung_WKSMitNullverschiebung(ByRef cmd As Command, sAlignID As String) As Command
        ' Uses the module's arm assignment, which is the one Initialize_GlobalObjects last took
        ' from a feature.
        AlignBlock(cmd, sAlignID, m_ArmAssignment)
        ' Writes zero translations for X, Y and then Z (toggles 2, 3, 1), which puts the origin of
        ' the new system at that of the referenced one.
        For Each t As Integer In {2, 3, 1}
            NewCmd(cmd, OBTYPE.TRANS_OFFSET_ALIGN, m_ArmAssignment)
            cmd.SetToggleString(t, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText("0", ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            Done(cmd)
        Next
        Return EndAlign(cmd, m_ArmAssignment)
    End Function

    Public Function Schreibe_RecallAlignmentInternal(ByRef cmd As Command, sAlignID As String, curCSVFeature As ClsCSVFeature) As Command
        NewCmd(cmd, OBTYPE.RECALL_ALIGN, curCSVFeature.ArmAssignment)
        cmd.PutText(sAlignID, ENUM_FIELD_TYPES.ID, 0)
        Return Done(cmd)
    End Function

    ''' <summary>Recalls WKS from its alignment file before cmd; the recall command is returned.</summary>
    Public Function Schreibe_WKS_RecallAlignmentExternal(cmd As Command) As Command
        Dim cmds As Commands = cmd.Parent
        ' Requires a command before cmd in the list. The recall goes after that predecessor, so it
        ' ends up directly in front of cmd.
        Dim prev As Command = cmds.Item(cmds.IndexOf(cmd) - 1)
        cmds.InsertionPointAfter(prev)
        Dim res As Command = cmds.Add(OBTYPE.RECALL_ALIGN, True)
        res.PutText("WKS", ENUM_FIELD_TYPES.ID, 0)
        res.PutText("WKS.aln", ENUM_FIELD_TYPES.ALIGNNAME_FIELD, 0)
        ' Done puts the insertion point after the recall, and so in front of cmd, not after it.
        res.SetToggleString(2, ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
        Return Done(res)
    End Function

    Public Function Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Boolean
        ' False means nothing was written because neither a reference alignment of search run 1
        ' nor a start alignment is known.
        If String.IsNullOrEmpty(m_RefAlignmentID_SL1) AndAlso m_StartAlnCmd Is Nothing Then Return False
        ' The search-run reference alignment takes precedence. The start alignment's ID is only
        ' used when that reference is empty.
        Schreibe_RecallAlignmentInternal(cmd, If(String.IsNullOrEmpty(m_RefAlignmentID_SL1), m_StartAlnCmd.ID, m_RefAlignmentID_SL1), curCSVFeature)
        Return True
    End Function

    Public Function Schreibe_ActiveWorkplane(ByRef cmd As Command, AxisType As ENUM_AXIS_TYPE, arm As ENUM_ARMASSIGNMENT) As Command
        NewCmd(cmd, OBTYPE.SET_WORKPLANE, arm)
        ' The workplane toggle is one more than the enum value, so an axis type of value 0 sets
        ' toggle 1.
        cmd.SetToggleString(CInt(AxisType) + 1, ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
        Return Done(cmd)
    End Function

    ''' <summary>Translation of the origin into the nominal centre of the feature (zero point shift).</summary>
    Public Function Schreibe_NPVerschiebungInDenSollmittelpunktDesFeatures(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Initialize_GlobalObjects(curCSVFeature, cmd)
        Dim sID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        AlignBlock(cmd, sID, curCSVFeature.ArmAssignment)
        ' The centre is taken in the coordinates of the alignment active at cmd. That is the
        ' system the offsets below are written into, and AlignBlock has just made it the reference
        ' of the new block.
        Dim c As Point = m_FeatureCenter.ToLocalCoordinates(cmd)
        ' Each axis is shifted by the negated centre coordinate, X, Y, then Z. A centre at (120,
        ' -30, 15) gives offsets -120, 30 and -15.
        For Each t In {Tuple.Create(2, -c.X), Tuple.Create(3, -c.Y), Tuple.Create(1, -c.Z)}
            NewCmd(cmd, OBTYPE.TRANS_OFFSET_ALIGN, curCSVFeature.ArmAssignment)
            cmd.SetToggleString(t.Item1, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText(Inv(t.Item2), ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            Done(cmd)
        Next
        EndAlign(cmd, curCSVFeature.ArmAssignment)
        ' Read after EndAlign, when the block just written is the current alignment. m_FeatureKS
        ' therefore holds the shifted system.
        m_FeatureKS = cmd.Parent.CurrentAlignment.AlignmentCommand.CadToPartMatrix
        Return sID
    End Function

    ''' <summary>Rotates from the system of matrix 1 to that of matrix 2 by the angle between their primary axes about the level axis.</summary>
    Public Function Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(ByRef cmd As Command, ks1 As DmisMatrix, ks2 As DmisMatrix, curCSVFeature As ClsCSVFeature, sAlignID As String) As String
        Try
            ' The X axes of both systems and the Z axis of the second are mapped through their
            ' matrices. The angle is then measured between the two X directions about that Z.
            Dim x1 As Vektor3 = Transform_VectorForward_CADToPart(ks1, New Vektor3(1, 0, 0))
            Dim x2 As Vektor3 = Transform_VectorForward_CADToPart(ks2, New Vektor3(1, 0, 0))
            Dim z As Vektor3 = Transform_VectorForward_CADToPart(ks2, New Vektor3(0, 0, 1))
            Dim dAngle As Double = Common.Math.Winkel.GetWinkelToVector(z, x1, x2)
            ' An ID is only drawn when the caller passes none, so a caller-given ID is kept as it
            ' is.
            If String.IsNullOrEmpty(sAlignID) Then sAlignID = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            AlignBlock(cmd, sAlignID, curCSVFeature.ArmAssignment)
            NewCmd(cmd, OBTYPE.ROTATE_OFFSET_ALIGN, curCSVFeature.ArmAssignment)
            ' The rotation axis is the feature's level axis from the last
            ' Initialize_GlobalObjects, not the Z axis derived above.
            cmd.SetToggleString(AxisToggle(m_FeaturePCDLevelAxis), ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText(Inv(dAngle), ENUM_FIELD_TYPES.ANGLE_FIELD, 0)
            Done(cmd)
            EndAlign(cmd, curCSVFeature.ArmAssignment)
        Catch ex As Exception
            Fehler(ex, NameOf(Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike))
        End Try
        ' After an exception the ID is still returned, even though the alignment block may be
        ' incomplete.
        Return sAlignID
    End Function

    ''' <summary>Levels onto a generic feature in the given direction, then rotates onto a second one along the orient vector.</summary>
    Private Function EindrehenÜberGenericFeatures(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, vLevel As Vektor3, vOrient As Vektor3) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim pt As Point = m_FeatureCenter.ToLocalCoordinates(cmd)
        ' Both generic features carry only a position and a direction and have no inputs. They sit
        ' at the feature centre, one along the levelling direction and one along the orient
        ' direction. The plane ID is drawn before the line ID.
        Dim gLevel As Command = Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, pt, vLevel.ToLocalCoordinates(cmd), New List(Of String), arm, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE), curCSVFeature, Nothing, False)
        Dim gLine As Command = Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, pt, vOrient.ToLocalCoordinates(cmd), New List(Of String), arm, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.LINE), curCSVFeature, Nothing, False)
        Dim sID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        AlignBlock(cmd, sID, arm)
        NewCmd(cmd, OBTYPE.LEVEL_ALIGN, arm)
        ' The level axis toggle is the feature's own level axis from the last initialisation, also
        ' when the plane's vectors are passed in.
        cmd.SetToggleString(AxisToggle(m_FeaturePCDLevelAxis), ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
        cmd.PutText(gLevel.ID, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        ' Rotation follows levelling inside the same block. The line's direction is then applied
        ' within the plane already levelled.
        NewCmd(cmd, OBTYPE.ROTATE_ALIGN, arm)
        cmd.PutText(gLine.ID, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        EndAlign(cmd, arm)
        m_FeatureKS = cmd.Parent.CurrentAlignment.AlignmentCommand.CadToPartMatrix
        Return sID
    End Function

    Public Function Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufLochrichtung_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Return EindrehenÜberGenericFeatures(cmd, curCSVFeature, m_FeatureNormalVector, m_FeatureOrientVector)
    End Function

    Public Function Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufPlane_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Dim sID As String = EindrehenÜberGenericFeatures(cmd, curCSVFeature, m_PlaneNormalVector, m_PlaneOrientVector)
        ' The plane variant shares the same helper, so its result is copied from m_FeatureKS.
        ' After this call both fields hold the same system.
        m_PlaneKS = m_FeatureKS
        Return sID
    End Function

    Public Function Schreibe_Ausrichtung_ErstelleFeatureKS_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Return Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufLochrichtung_DMISLike(cmd, curCSVFeature)
    End Function

    ''' <summary>Levels onto the measured plane, keeps the rotation and origin of the current system.</summary>
    Public Function Schreibe_Ausrichtung_ErstellePlaneKS_DMISLike(ByRef cmd As Command, sPlaneID As String, curCSVFeature As ClsCSVFeature) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim sID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        AlignBlock(cmd, sID, arm)
        NewCmd(cmd, OBTYPE.LEVEL_ALIGN, arm)
        ' The level axis comes from the plane normal, so a plane facing mainly along X levels on
        ' X, for example.
        cmd.SetToggleString(AxisToggle(m_PlaneNormalVector.GetPCDLevelAxisForVW(False)), ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
        cmd.PutText(sPlaneID, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        EndAlign(cmd, arm)
        ' Only the levelling changes. The rotation and origin of the system referenced by
        ' AlignBlock are kept, and the result is stored as the plane system.
        m_PlaneKS = cmd.Parent.CurrentAlignment.AlignmentCommand.CadToPartMatrix
        Return sID
    End Function

    ''' <summary>Offsets the origin along the level axis by the sheet thickness (bIsStart) or back to the top side.</summary>
    Public Function Schreibe_Ausrichtung_Offset_Thickness(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, bIsStart As Boolean, bWithThickness As Boolean, bTwoWay As Boolean) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim dOffset As Double = ClsCSVFeatures.ToDouble(curCSVFeature.Thick)
        ' A two-way offset uses half the thickness. For example, thickness "2" gives 1, and when
        ' bIsStart is False this becomes -1, moving back.
        If bTwoWay Then dOffset /= 2
        If Not bIsStart Then dOffset = -dOffset
        Dim sID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        AlignBlock(cmd, sID, arm)
        NewCmd(cmd, OBTYPE.TRANS_OFFSET_ALIGN, arm)
        cmd.SetToggleString(AxisToggle(m_FeaturePCDLevelAxis), ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
        cmd.PutText(Inv(dOffset), ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
        Done(cmd)
        EndAlign(cmd, arm)
        Return sID
    End Function

    ''' <summary>Pre-alignment: level onto the plane measured on top of the hole, origin in it.</summary>
    Public Function Schreibe_Ausrichtung_VorausrichtungÜberEbenenMessung_LB(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, PlaneOnTopHits As ClsVWHits, sPlaneID As String) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim hits As New List(Of String)
        For Each h As ClsVWHit In PlaneOnTopHits
            ' Each top hit is mapped from CAD into part coordinates with the stored matrix and
            ' written as a contact point under the hit's own ID. Its command ID becomes an input
            ' of the plane.
            hits.Add(ClsSharedSchreibeFeature.ContactVectorPoint(cmd, Transform_VectorPointForward_CADToPart(m_CadToPartDMISMatrix, h.VP), arm, h.ID).ID)
        Next
        ' The best-fit plane is built from all top hits. The level alignment then refers to it
        ' under sPlaneID.
        Schreibe_CONST_FEATURE(cmd, OBTYPE.VIRT_OBJ_BEST_FIT_PLANE, hits, arm, sPlaneID, curCSVFeature, Nothing, False)
        Return Schreibe_Ausrichtung_ErstellePlaneKS_DMISLike(cmd, sPlaneID, curCSVFeature)
    End Function

    Public Function Schreibe_ConstructedAlignment_Plane(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        ' Uses the measured plane's ID held by the module, so that plane must have been written
        ' under it before.
        Return Schreibe_Ausrichtung_ErstellePlaneKS_DMISLike(cmd, m_IDMeasPlane, curCSVFeature)
    End Function
#End Region

#Region "Constructions"
    ''' <summary>Adds a constructed feature of the given type from the input IDs; items fill further fields.</summary>
    Public Function Schreibe_CONST_FEATURE(ByRef cmd As Command, obType As OBTYPE, sInputIDs As List(Of String), arm As ENUM_ARMASSIGNMENT, sID As String, curCSVFeature As ClsCSVFeature, PutTextItems As List(Of PutTextItem), IsShowIDOnCad As Boolean) As Command
        Try
            ' With no ID given, the next point ID of the feature is used. With neither an ID nor a
            ' feature, the command keeps the ID the part program assigns.
            If String.IsNullOrEmpty(sID) AndAlso curCSVFeature IsNot Nothing Then sID = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
            NewCmd(cmd, obType, arm)
            If Not String.IsNullOrEmpty(sID) Then cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
            ' Inputs are only added to commands that have feature data. Other types ignore
            ' sInputIDs.
            If cmd.FeatureCommand IsNot Nothing AndAlso sInputIDs IsNot Nothing Then cmd.FeatureCommand.AddInputFeatures(sInputIDs.ToArray)
            If PutTextItems IsNot Nothing Then
                For Each item As PutTextItem In PutTextItems
                    ' Extra fields are written after the inputs and before evaluation, so offsets
                    ' and similar values take part in the evaluation.
                    cmd.PutText(item.Text, item.Field, item.Index)
                Next
            End If
            cmd.ShowIDOnCad = IsShowIDOnCad
            If cmd.FeatureCommand IsNot Nothing Then cmd.FeatureCommand.Evaluate(EVALUATION_TYPES.PCD_EVAL_LASTVERSION)
            Return Done(cmd)
        Catch ex As Exception
            ' After a failure cmd may already point at the partly filled new command, because
            ' NewCmd has repointed it. That command is returned.
            Fehler(ex, NameOf(Schreibe_CONST_FEATURE))
        End Try
        Return cmd
    End Function

    Public Function Schreibe_CONST_FEATURE_2(ByRef cmd As Command, obType As OBTYPE, pt As Point, vec As Vektor3, sInputIDs As List(Of String), arm As ENUM_ARMASSIGNMENT, sID As String, curCSVFeature As ClsCSVFeature, PutTextItems As List(Of PutTextItem), IsShowIDOnCad As Boolean) As Command
        Schreibe_CONST_FEATURE(cmd, obType, sInputIDs, arm, sID, curCSVFeature, PutTextItems, IsShowIDOnCad)
        ' The nominal point and vector are written after Schreibe_CONST_FEATURE has evaluated the
        ' feature. The second Done then redraws the command with them.
        PutXYZ(cmd, pt, vec)
        Return Done(cmd)
    End Function

    Public Function Schreibe_CONST_OFFSET_POINT(ByRef cmd As Command, sInputIDs As List(Of String), arm As ENUM_ARMASSIGNMENT, sID As String, curCSVFeature As ClsCSVFeature, Delta As Point, PutTextItems As List(Of PutTextItem)) As Command
        ' Appends to the caller's list, so the list must not be Nothing and will hold these three
        ' items afterwards. A delta of (5,-2.5,0) gives "5", "-2.5" and "0".
        PutTextItems.Add(New PutTextItem(1, ENUM_FIELD_TYPES.FT_TX, Inv(Delta.X)))
        PutTextItems.Add(New PutTextItem(1, ENUM_FIELD_TYPES.FT_TY, Inv(Delta.Y)))
        PutTextItems.Add(New PutTextItem(1, ENUM_FIELD_TYPES.FT_TZ, Inv(Delta.Z)))
        Return Schreibe_CONST_FEATURE(cmd, OBTYPE.CONPOINT, sInputIDs, arm, sID, curCSVFeature, PutTextItems, False)
    End Function

    Public Function Schreibe_CONST_CAST_PLANE(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, arm As ENUM_ARMASSIGNMENT) As Command
        ' The input is the feature as it is named in the part program, and the new plane's ID is
        ' CP_ followed by the CSV feature name.
        Dim sIn As String = GiveMe.TheFeatureNameFromPartProgram(curCSVFeature, cmd.Parent)
        Return Schreibe_CONST_FEATURE(cmd, OBTYPE.VIRT_OBJ_PLANE, New List(Of String) From {sIn}, arm, "CP_" & curCSVFeature.CSVFeatureName, curCSVFeature, Nothing, False)
    End Function

    Public Function Schreibe_CONST_BF_PLANE(ByRef cmd As Command, curOPR As CSV_OPR, arm As ENUM_ARMASSIGNMENT) As Command
        Dim cmds As Commands = cmd.Parent
        ' Every feature of the operation, in execution order, becomes an input of the best-fit
        ' plane. The plane's ID is the operation's name.
        Dim ids As List(Of String) = curOPR.FeatureInExecutionOrder.Select(Function(f) GiveMe.TheFeatureNameFromPartProgram(f, cmds)).ToList
        Return Schreibe_CONST_FEATURE(cmd, OBTYPE.VIRT_OBJ_BEST_FIT_PLANE, ids, arm, curOPR.Name, curOPR.CSVFeature, Nothing, False)
    End Function

    ''' <summary>VWG_ZZ: the feature point offset from the reference feature by the nominal difference (a point ID; the feature's name goes to its distance).</summary>
    Public Function Schreibe_ConstructedPoint_Offset_VWG_ZZ(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, RefCSVFeature As ClsCSVFeature) As Command
        ' The offset is the nominal difference: a feature at (105,20,0) with its reference at
        ' (100,20,0) gives (5,0,0).
        Dim d As Point = curCSVFeature.Point - RefCSVFeature.Point
        Dim sRef As String = GiveMe.TheFeatureNameFromPartProgram(RefCSVFeature, cmd.Parent)
        ' The empty ID makes Schreibe_CONST_FEATURE draw the next point ID for this feature.
        Return Schreibe_CONST_OFFSET_POINT(cmd, New List(Of String) From {sRef}, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, d, New List(Of PutTextItem))
    End Function

    Private Function Festfit3D(ByRef cmd As Command, obType As OBTYPE, sID As String, curCSVFeature As ClsCSVFeature, hits As List(Of String)) As String
        Schreibe_CONST_FEATURE(cmd, obType, hits, curCSVFeature.ArmAssignment, sID, curCSVFeature, Nothing, False)
        ' Returns the ID of the command just constructed, which is the one cmd now points at.
        Return cmd.ID
    End Function

    Public Function Schreibe_ConstructedCircle_Festfit3D(ByRef cmd As Command, sID As String, curCSVFeature As ClsCSVFeature, hits As List(Of String)) As String
        Return Festfit3D(cmd, OBTYPE.CONCIRCLE, sID, curCSVFeature, hits)
    End Function

    Public Function Schreibe_ConstructedRoundSlot_Festfit3D(ByRef cmd As Command, sID As String, curCSVFeature As ClsCSVFeature, hits As List(Of String)) As String
        Return Festfit3D(cmd, OBTYPE.CONROUND_SLOT, sID, curCSVFeature, hits)
    End Function

    Public Function Schreibe_ConstructedSquareSlot_Festfit3D(ByRef cmd As Command, sID As String, curCSVFeature As ClsCSVFeature, hits As List(Of String)) As String
        Return Festfit3D(cmd, OBTYPE.CONSQUARE_SLOT, sID, curCSVFeature, hits)
    End Function

    Public Function Schreibe_ConstructedCircle_Projection(ByRef cmd As Command, sFeatureID As String, curCSVFeature As ClsCSVFeature, sPlaneID As String) As String
        ' Inputs are the fitted feature first, then the plane. The result takes the CSV feature's
        ' name and is shown on the CAD.
        Schreibe_CONST_FEATURE(cmd, OBTYPE.PCD_FEAT_CIRCLE, New List(Of String) From {sFeatureID, sPlaneID}, curCSVFeature.ArmAssignment, curCSVFeature.CSVFeatureName, curCSVFeature, Nothing, True)
        Return cmd.ID
    End Function

    Public Function Schreibe_ConstructedRoundSlot_Projection(ByRef cmd As Command, sFeatureID As String, curCSVFeature As ClsCSVFeature, sPlaneID As String) As String
        Schreibe_CONST_FEATURE(cmd, OBTYPE.PCD_FEAT_DSLOT, New List(Of String) From {sFeatureID, sPlaneID}, curCSVFeature.ArmAssignment, curCSVFeature.CSVFeatureName, curCSVFeature, Nothing, True)
        Return cmd.ID
    End Function

    ''' <summary>Projects the measured hole points into the nominal plane (or sPlaneID); returns the IDs of the projected points, which are also the feature's projected hits from then on.</summary>
    Public Function Schreibe_ProjektionDerLochGruenPunkteInSollebene(ByRef cmd As Command, sComment As String, curCSVFeature As ClsCSVFeature, hits As ClsVWHits, sPlaneID As String) As List(Of String)
        ' Cleared first so that the projected IDs collected for this feature come only from this
        ' projection.
        curCSVFeature.Hitpattern.VWLochMessung.ProjectedPointsOnPlaneID.Clear()
        Schreibe_KommentarNoReport(cmd, sComment & " " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
        ' Without a given plane, a nominal plane through the feature centre along the plane normal
        ' is written under the next plane ID.
        If String.IsNullOrEmpty(sPlaneID) Then
            sPlaneID = Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, m_FeatureCenter.ToLocalCoordinates(cmd), m_PlaneNormalVector.ToLocalCoordinates(cmd), New List(Of String), curCSVFeature.ArmAssignment, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE), curCSVFeature, Nothing, False).ID
        End If
        Return New oProjektion(curCSVFeature).PunkteInEbene(cmd, HitIDs(hits), sPlaneID)
    End Function

    Public Function Schreibe_ProjektionAllerVWEdgePunkteInSollebene(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As List(Of String)
        ' The projected points are the feature hits of the edge points as the module holds them,
        ' not the hits passed to the other projection method.
        Dim ids As List(Of String) = m_VW_PointsForFeatureMeasurement.Select(Function(p) p.HitOnFeatureID).ToList
        ' A new nominal plane is written on every call, each under a fresh plane ID.
        Dim sPlane As String = Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, m_FeatureCenter.ToLocalCoordinates(cmd), m_PlaneNormalVector.ToLocalCoordinates(cmd), New List(Of String), curCSVFeature.ArmAssignment, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE), curCSVFeature, Nothing, False).ID
        Return New oProjektion(curCSVFeature).PunkteInEbene(cmd, ids, sPlane)
    End Function

    ''' <summary>Second nominal plane: parallel to the nominal plane, through the centre of the fitted feature.</summary>
    Public Function Schreibe_Sollebene2Festlegen(ByRef cmd As Command, sFeatureID As String, ProjectedHits As List(Of String), curCSVFeature As ClsCSVFeature, sPlaneID As String) As String
        Dim cmdFeat As Command = cmd.Parent.Item(sFeatureID)
        ' A fitted feature found under sFeatureID gives the plane's position. Without one, the
        ' nominal centre at cmd is used instead.
        Dim pt As Point = If(cmdFeat Is Nothing, m_FeatureCenter.ToLocalCoordinates(cmd), New Point(cmdFeat))
        ' The plane's direction is always the nominal plane normal, so the new plane stays
        ' parallel to the first nominal plane.
        If String.IsNullOrEmpty(sPlaneID) Then sPlaneID = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)
        Return Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, pt, m_PlaneNormalVector.ToLocalCoordinates(cmd), New List(Of String), curCSVFeature.ArmAssignment, sPlaneID, curCSVFeature, Nothing, False).ID
    End Function
#End Region

#Region "Measurements"
    Public Function Schreibe_AutoVectorFeature(curCSVFeature As ClsCSVFeature, ByRef cmd As Command, X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double, sRmeas As String, sID As String) As Command
        Try
            NewCmd(cmd, OBTYPE.AUTO_VECTOR_POINT, curCSVFeature.ArmAssignment)
            If Not String.IsNullOrEmpty(sID) Then cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
            ' The point and vector are written as theoretical values as given, without any
            ' transformation.
            cmd.FeatureCommand.PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDATA_THEO, X, Y, Z)
            cmd.FeatureCommand.PutVector(FVECTOR_TYPES.FVECTOR_VECTOR, FDATA_DATASET.FDATA_THEO, I, J, K)
            ' Rmeas is only set when a value is given. Otherwise the field keeps the default of
            ' the new command.
            If Not String.IsNullOrEmpty(sRmeas) Then cmd.PutText(sRmeas, ENUM_FIELD_TYPES.field_Rmeas, 0)
            Return Done(cmd)
        Catch ex As Exception
            Fehler(ex, NameOf(Schreibe_AutoVectorFeature))
        End Try
        Return cmd
    End Function

    Public Function Schreibe_AutoVectorFeature_WithACTLThickness(curCSVFeature As ClsCSVFeature, ByRef cmd As Command, X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double, sRmeas As String, sID As String) As Command
        Schreibe_AutoVectorFeature(curCSVFeature, cmd, X, Y, Z, I, J, K, sRmeas, sID)
        ' The thickness is set after the first Done, so Done is called again to redraw the command
        ' with it.
        cmd.FeatureCommand.Thickness = ClsCSVFeatures.ToDouble(curCSVFeature.Thick)
        Return Done(cmd)
    End Function

    ''' <summary>Measures the hole edge points of a blue hole (surface hit, then hole hit) as vector points under the IDs kept on the edge points.</summary>
    Public Function Schreibe_VWEdgePointMessung_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As List(Of String)
        Dim ids As New List(Of String)
        For Each p As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement
            ' The surface hit is optional and is measured before the hole hit. Its ID is not
            ' returned.
            If p.HitOnSurface IsNot Nothing Then ClsSharedSchreibeFeature.ContactVectorPoint(cmd, Transform_VectorPointForward_CADToPart(m_CadToPartDMISMatrix, p.HitOnSurface.VP), curCSVFeature.ArmAssignment, p.HitOnSurface.ID)
            ' Both hits are mapped from CAD into part coordinates with the matrix stored at the
            ' last initialisation.
            Dim vp As VectorPoint = Transform_VectorPointForward_CADToPart(m_CadToPartDMISMatrix, p.HitOnFeature.VP)
            Dim c As Command = ClsSharedSchreibeFeature.ContactVectorPoint(cmd, vp, curCSVFeature.ArmAssignment, p.HitOnFeature.ID)
            ' Only the hole hits' IDs are collected, in edge-point order, for the construction
            ' that follows.
            ids.Add(c.ID)
        Next
        Return ids
    End Function

    Public Function Berechne_DieVWEdgePointsForLochBlauMeasurment(cmd As Command, curCSVFeature As ClsCSVFeature) As List(Of ClsVWEdgePoint)
        Return curCSVFeature.Hitpattern.VWLochMessung.MP.VWEdgePoints.GetVWGEdgePointHitsListFlipDependent.ToList
    End Function

    ''' <summary>The hit pattern of the feature; its prehit limit is the hole's radius (a slot's half width) less the probe radius at cmd.</summary>
    Public Function Berechne_AlleVWLochPunkteInCADReference(curCSVFeature As ClsCSVFeature, cmd As Command) As ClsVWLochMessung
        Initialize_GlobalObjects(curCSVFeature, cmd)
        Dim m As ClsVWLochMessung = curCSVFeature.Berechne_AlleVWLochPunkteInCADReference(New ClsCommandWrapper(cmd, Nothing))
        ' Slots use their width (Var2), other features Var1 as the diameter. For example, diameter
        ' "10" with a 1.5 mm probe radius gives a prehit of 10 / 2 - 1.5 = 3.5.
        m.PrehitDistance = ClsCSVFeatures.ToDouble(If(curCSVFeature.PCDType = "SLOT", curCSVFeature.Var2, curCSVFeature.Var1)) / 2 - m_TheoProbeRad
        ' The flipped value is the same, so the limit does not depend on the flip state here.
        m.PrehitDistanceFlipped = m.PrehitDistance
        Return m
    End Function

    ''' <summary>Dark green hole: measures the hole hits at measuring depth under their IDs and fits a circle from them under the next circle ID;
    ''' with sID (the search run's circle) the hits get new point IDs.</summary>
    Public Function Schreibe_FeatureMessungLochDunkelgruen_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, Optional sID As String = Nothing) As String
        Dim ids As New List(Of String)
        For Each h As ClsVWHit In curCSVFeature.Hitpattern.VWLochMessung.FeatHits
            ' Hits are converted into the coordinates active at cmd. Without sID they keep their
            ' stored IDs, and with it each gets the next point ID.
            ids.Add(ClsSharedSchreibeFeature.ContactVectorPoint(cmd, h.VP.ToLocalCoordinates(cmd), curCSVFeature.ArmAssignment, If(sID Is Nothing, h.ID, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT))).ID)
        Next
        ' If(sID, ...) only falls back on Nothing, so an empty sID is kept as the circle's ID.
        Return Schreibe_ConstructedCircle_Festfit3D(cmd, If(sID, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE)), curCSVFeature, ids)
    End Function

    ''' <summary>Search run 2: CNC search for the hole centre, a circle from the feature hits, then an alignment levelled on the measured
    ''' plane (which the secondary-axis alignment needs) with its origin in the circle.</summary>
    Public Function Schreibe_Suchlauf2_CNCSucheLochmitte_DMISLike(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        ' The circle ID is drawn before the alignment ID, so the hits get new point IDs and the
        ' circle gets that ID.
        Dim sCircle As String = Schreibe_FeatureMessungLochDunkelgruen_DMISLike(cmd, curCSVFeature, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE))
        Dim sID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        AlignBlock(cmd, sID, curCSVFeature.ArmAssignment)
        NewCmd(cmd, OBTYPE.LEVEL_ALIGN, curCSVFeature.ArmAssignment)
        ' Levelling uses the measured plane written earlier under m_IDMeasPlane, and its axis
        ' comes from the nominal plane normal.
        cmd.SetToggleString(AxisToggle(m_PlaneNormalVector.GetPCDLevelAxisForVW(False)), ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
        cmd.PutText(m_IDMeasPlane, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        ' Translates X and Y (toggles 2, 3) onto the circle's centre. The Z origin stays as the
        ' levelled system has it.
        For Each t As Integer In {2, 3}
            NewCmd(cmd, OBTYPE.TRANS_ALIGN, curCSVFeature.ArmAssignment)
            cmd.SetToggleString(t, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText(sCircle, ENUM_FIELD_TYPES.REF_ID, 0)
            Done(cmd)
        Next
        EndAlign(cmd, curCSVFeature.ArmAssignment)
        ' Stored so later writers can refer to this search-run alignment.
        m_AlignmentID_SL1_2 = sID
        Return sID
    End Function

    ''' <summary>
    ''' The quality criterion of the feature: a location dimension of it (ID sDimensionID, else DIM_ and
    ''' the feature name), one axis a tolerance with its bounds; X, Y and Z without bounds when it has none.
    ''' </summary>
    Public Function Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, VWFeature As ClsVWFeature, OutputType As ENUM_DIM_OUTPUTTYPE, sDimensionID As String) As Command
        Try
            NewCmd(cmd, OBTYPE.DIMENSION_START_LOCATION, curCSVFeature.ArmAssignment)
            ' The start command is handed to the VW feature's change manager before it is filled.
            If VWFeature IsNot Nothing Then VWFeature.ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION = cmd
            cmd.PutText(If(String.IsNullOrEmpty(sDimensionID), "DIM_" & curCSVFeature.CSVFeatureName, sDimensionID), ENUM_FIELD_TYPES.ID, 0)
            cmd.PutText(curCSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.REF_ID, 1)
            ' The output type's enum value is written directly as the toggle value.
            cmd.SetToggleString(CInt(OutputType), ENUM_FIELD_TYPES.FIELD_TOGGLES6, 0)
            Done(cmd)
            ' Only tolerance types that have a location axis in TolAxis are kept. A missing
            ' tolerance group counts as empty, and duplicate types give duplicate axis lines.
            Dim tols As List(Of CSV_TOL) = If(curCSVFeature.TG?.TolItems, New CSV_TOLS).Where(Function(t) TolAxis.ContainsKey(t.Type)).ToList
            ' Without usable tolerances, X, Y and Z are written with no bounds, so the dimension
            ' still reports the location.
            If tols.Count = 0 Then tols.AddRange({"10", "11", "12"}.Select(Function(t) New CSV_TOL With {.Type = t}))
            For Each tol As CSV_TOL In tols
                NewCmd(cmd, TolAxis(tol.Type), curCSVFeature.ArmAssignment)
                ' Decimal commas are replaced, so "0,5" becomes "0.5" as the command expects.
                If Not String.IsNullOrEmpty(tol.Upper) Then cmd.PutText(tol.Upper.Replace(","c, "."c), ENUM_FIELD_TYPES.UPPER_TOLERANCE, 0)
                If Not String.IsNullOrEmpty(tol.Lower) Then cmd.PutText(tol.Lower.Replace(","c, "."c), ENUM_FIELD_TYPES.LOWER_TOLERANCE, 0)
                Done(cmd)
            Next
            ' NewCmd repoints cmd at the end command, so Done returns it and the caller's cursor
            ' stays there.
            Return Done(NewCmd(cmd, OBTYPE.DIMENSION_END_LOCATION, curCSVFeature.ArmAssignment))
        Catch ex As Exception
            Fehler(ex, NameOf(Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature))
        End Try
        Return cmd
    End Function

    Public Function Schreibe_Abstand(ByRef cmd As Command, sLabel As String, sRef1 As String, sRef2 As String, curCSVFeature As ClsCSVFeature, s2D3D As String, sAxis As String) As Command
        ' Only the exact text "2D" selects a 2D distance. Anything else gives a 3D distance.
        NewCmd(cmd, If(s2D3D = "2D", OBTYPE.DIMENSION_2D_DISTANCE, OBTYPE.DIMENSION_3D_DISTANCE), curCSVFeature.ArmAssignment)
        cmd.PutText(sLabel, ENUM_FIELD_TYPES.ID, 0)
        With cmd.DimensionCommand
            .Feat1 = sRef1
            .Feat2 = sRef2
            Select Case sAxis
                Case "X" : .Axis = ENUM_DIM_AXISTYPE.AXISTYPE_XAXIS
                Case "Y" : .Axis = ENUM_DIM_AXISTYPE.AXISTYPE_YAXIS
                Case "Z" : .Axis = ENUM_DIM_AXISTYPE.AXISTYPE_ZAXIS
                ' Axis texts other than X, Y and Z give a distance without an axis.
                Case Else : .Axis = ENUM_DIM_AXISTYPE.AXISTYPE_NONE
            End Select
        End With
        Return Done(cmd)
    End Function

    ''' <summary>The X, Y, Z and 3D distances between the two features of a DIST operation, with the bounds of the feature's
    ''' tolerances 10, 11, 12 and 4 (the types ClsWriteFeaturesToPP.AbstandIXVIVANUndVx reads for them).</summary>
    Public Function Schreibe_AlleVierAbstandMerkmale(ByRef cmd As Command, curOPR As CSV_OPR, curCSVFeature As ClsCSVFeature, Is2D As Boolean) As Command
        ' Needs at least two features in execution order. The first two are the distance's
        ' features.
        Dim f1 As String = GiveMe.TheFeatureNameFromPartProgram(curOPR.FeatureInExecutionOrder(0), cmd.Parent)
        Dim f2 As String = GiveMe.TheFeatureNameFromPartProgram(curOPR.FeatureInExecutionOrder(1), cmd.Parent)
        ' Each entry holds the label prefix, the axis and the tolerance type. The 3D distance has
        ' no axis and takes its bounds from type 4.
        For Each a In {({"X", "X", "10"}), ({"Y", "Y", "11"}), ({"Z", "Z", "12"}), ({"3D", "NONE", "4"})}
            Schreibe_Abstand(cmd, a(0) & "_" & curOPR.Name, f1, f2, curCSVFeature, If(Is2D, "2D", "3D"), a(1))
            ' Distances are written even without a tolerance. Only the bounds are skipped.
            Dim tol As CSV_TOL = curCSVFeature.TG?.TolItems?.FindByType(a(2))
            If tol Is Nothing Then Continue For
            ' The bounds go on the distance just written, since Schreibe_Abstand has repointed cmd
            ' at it.
            If Not String.IsNullOrEmpty(tol.Upper) Then cmd.PutText(tol.Upper.Replace(","c, "."c), ENUM_FIELD_TYPES.UPPER_TOLERANCE, 0)
            If Not String.IsNullOrEmpty(tol.Lower) Then cmd.PutText(tol.Lower.Replace(","c, "."c), ENUM_FIELD_TYPES.LOWER_TOLERANCE, 0)
        Next
        ' Returns the last distance written, the 3D one, which is also where the caller's cursor
        ' is.
        Return cmd
    End Function
#End Region

#Region "Copies of part program commands (part 004)"
    ''' <summary>Adds at the insertion point (the caller sets it after cmdAfter; Done moves it on), so a run of copies keeps its order.</summary>
    Friend Function CopyCmd(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT, Optional obType As OBTYPE? = Nothing) As Command
        ' Unlike NewCmd, this does not set the insertion point. The command lands wherever the
        ' last Done or the caller left it.
        Dim c As Command = cmdAfter.Parent.Add(If(obType, src.Type), True)
        Sub_AssignArm(c, arm, False)
        c.Marked = True
        c.ID = src.ID
        ' Only non-empty fields are copied, so fields without text in the source keep the new
        ' command's defaults.
        For Each f As ENUM_FIELD_TYPES In {ENUM_FIELD_TYPES.REF_ID, ENUM_FIELD_TYPES.THEO_X, ENUM_FIELD_TYPES.THEO_Y, ENUM_FIELD_TYPES.THEO_Z, ENUM_FIELD_TYPES.THEO_I, ENUM_FIELD_TYPES.THEO_J, ENUM_FIELD_TYPES.THEO_K, ENUM_FIELD_TYPES.FLD_DISTANCE, ENUM_FIELD_TYPES.FIELD_TEXT3}
            Dim s As String = src.GetText(f, 0)
            If Not String.IsNullOrEmpty(s) Then c.PutText(s, f, 0)
        Next
        Return Done(c)
    End Function

    Public Function Schreibe_FlowControlCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Dim c As Command = CopyCmd(cmdAfter, src, arm)
        If src.FlowControlCommand IsNot Nothing Then
            ' The assignment's two sides are copied as expressions, so the copy evaluates the same
            ' text as the source.
            c.FlowControlCommand.SetLeftSideOfAssignment(src.FlowControlCommand.GetLeftSideOfExpression)
            c.FlowControlCommand.SetRightSideOfAssignment(src.FlowControlCommand.GetRightSideOfExpression)
        End If
        Return c
    End Function

    Public Function Schreibe_AlignmentCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Return CopyCmd(cmdAfter, src, arm)
    End Function

    Public Function Schreibe_FeatureCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Dim c As Command = CopyCmd(cmdAfter, src, arm)
        If src.FeatureCommand IsNot Nothing Then
            Dim pd As PointData = Nothing
            ' The theoretical centroid and vector are each copied only when the source returns
            ' data for them. They are written back in part coordinates.
            src.FeatureCommand.GetData(pd, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO)
            If pd IsNot Nothing Then c.FeatureCommand.PutData(pd, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
            pd = Nothing
            src.FeatureCommand.GetData(pd, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO)
            If pd IsNot Nothing Then c.FeatureCommand.PutData(pd, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
        End If
        Return c
    End Function

    Public Function Schreibe_ModalCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Return CopyCmd(cmdAfter, src, arm)
    End Function

    Public Function Schreibe_MoveCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Dim c As Command = CopyCmd(cmdAfter, src, arm)
        ' The copy gets the same target position as the source.
        If src.MoveCommand IsNot Nothing Then c.MoveCommand.XYZ = src.MoveCommand.XYZ
        Return c
    End Function

    Public Function Schreibe_DimensionCommand(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Dim c As Command = CopyCmd(cmdAfter, src, arm)
        If src.DimensionCommand IsNot Nothing Then
            With c.DimensionCommand
                ' All dimension values are taken over, so the copy measures the same features with
                ' the same nominal value and bounds.
                .Feat1 = src.DimensionCommand.Feat1
                .Feat2 = src.DimensionCommand.Feat2
                .Nominal = src.DimensionCommand.Nominal
                .Plus = src.DimensionCommand.Plus
                .Minus = src.DimensionCommand.Minus
                .Axis = src.DimensionCommand.Axis
            End With
        End If
        Return c
    End Function
#End Region

End Module

End Namespace
