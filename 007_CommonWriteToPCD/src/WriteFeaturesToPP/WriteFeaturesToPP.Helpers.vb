Imports System.Collections.ObjectModel
Imports PCDLRN
Imports Common.BasisKlassen
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR
Imports CSVConverter.Viewmodel.Base

Namespace WriteFeaturesToPP

''' <summary>Unique IDs for the commands a feature adds, and the ID of the current alignment.</summary>
Public Module GetID

    Public Enum ENUM_GETNEXTID_TYPE
        AUSRICHTUNG
        CIRCLE
        LINE
        PLANE
        POINT
        SLOT
    End Enum

    Private ReadOnly Prefix As New Dictionary(Of ENUM_GETNEXTID_TYPE, String) From {
        {ENUM_GETNEXTID_TYPE.AUSRICHTUNG, "A_"}, {ENUM_GETNEXTID_TYPE.CIRCLE, "KR_"}, {ENUM_GETNEXTID_TYPE.LINE, "LN_"},
        {ENUM_GETNEXTID_TYPE.PLANE, "PL_"}, {ENUM_GETNEXTID_TYPE.POINT, "PT_"}, {ENUM_GETNEXTID_TYPE.SLOT, "LL_"}}

    ''' <summary>The counter setting of each ID type (reset by IsResetTheFeatureCounters).</summary>
    Private ReadOnly Counter As New Dictionary(Of ENUM_GETNEXTID_TYPE, String) From {
        {ENUM_GETNEXTID_TYPE.AUSRICHTUNG, "CounterAlignment_L"}, {ENUM_GETNEXTID_TYPE.CIRCLE, "CounterConstCircle_L"}, {ENUM_GETNEXTID_TYPE.LINE, "CounterLine_L"},
        {ENUM_GETNEXTID_TYPE.PLANE, "CounterPlane_L"}, {ENUM_GETNEXTID_TYPE.POINT, "CounterPoint_L"}, {ENUM_GETNEXTID_TYPE.SLOT, "CounterSlot_L"}}

    Private Function CmdsOf(curCSVFeature As ClsCSVFeature) As Commands
        Return If(m_Cmds, curCSVFeature.Cmds)
    End Function

    ''' <summary>Prefix, feature ID and the next count of the type's counter setting not yet used as an ID in the part program.</summary>
    Public Function GetNextID(curCSVFeature As ClsCSVFeature, IDType As ENUM_GETNEXTID_TYPE) As String
        Dim cmds As Commands = CmdsOf(curCSVFeature)
        Dim sID As String
        Do
            My.Settings(Counter(IDType)) = CInt(My.Settings(Counter(IDType))) + 1
            sID = String.Format("{0}{1}_{2}", Prefix(IDType), curCSVFeature.ID, My.Settings(Counter(IDType)))
        Loop While cmds IsNot Nothing AndAlso cmds.Item(sID) IsNot Nothing
        Return sID
    End Function

    Public Function GetCurrentAlignmentID(curCSVFeature As ClsCSVFeature) As String
        Dim aln As Command = CmdsOf(curCSVFeature).CurrentAlignment
        Return If(aln Is Nothing, String.Empty, aln.ID)
    End Function

End Module

''' <summary>One field value for a command: the field, its index and the text.</summary>
Public Class PutTextItem
    Public Property Index As Integer
    Public Property Field As ENUM_FIELD_TYPES
    Public Property Text As String

    Public Sub New(_Index As Integer, _Field As ENUM_FIELD_TYPES, _Text As String)
        Index = _Index
        Field = _Field
        Text = _Text
    End Sub
End Class

''' <summary>Writers used by several strategies: midpoint, contact point, measured plane, IPD feature, cap nut.</summary>
Public Class ClsSharedSchreibeFeature

    Public Shared Function CONST_MID_POINT(ByRef cmd As Command, pt As Point, vec As Vektor3, sID1 As String, sID2 As String, sName As String, arm As ENUM_ARMASSIGNMENT) As Command
        Return Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CONPOINT_MID, pt, vec, New List(Of String) From {sID1, sID2}, arm, sName, Nothing, Nothing, True)
    End Function

    ''' <summary>A measured vector point at vp (part coordinates).</summary>
    Public Shared Function ContactVectorPoint(ByRef cmd As Command, vp As VectorPoint, arm As ENUM_ARMASSIGNMENT, sID As String) As Command
        NewCmd(cmd, OBTYPE.AUTO_VECTOR_POINT, arm)
        If Not String.IsNullOrEmpty(sID) Then cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
        cmd.FeatureCommand.PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDATA_THEO, vp.Point.X, vp.Point.Y, vp.Point.Z)
        cmd.FeatureCommand.PutVector(FVECTOR_TYPES.FVECTOR_VECTOR, FDATA_DATASET.FDATA_THEO, vp.Vector.I, vp.Vector.J, vp.Vector.K)
        Return Done(cmd)
    End Function

    ''' <summary>The plane on top of the hole from its surface hits; returns the plane ID.</summary>
    Public Shared Function Messung_Ebene(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim ids As New List(Of String)
        For Each h As ClsVWHit In curCSVFeature.Hitpattern.VWLochMessung.GetIstebene1HitsFlipDependent
            ids.Add(ContactVectorPoint(cmd, h.VP.ToLocalCoordinates(cmd), arm, GetNextID(curCSVFeature, ENUM_GETNEXTID_TYPE.POINT)).ID)
        Next
        Schreibe_CONST_FEATURE(cmd, OBTYPE.VIRT_OBJ_BEST_FIT_PLANE, ids, arm, GetNextID(curCSVFeature, ENUM_GETNEXTID_TYPE.PLANE), curCSVFeature, Nothing, False)
        Return cmd.ID
    End Function

    ''' <summary>An auto feature of the given type at the nominal point and vector of the feature.</summary>
    Public Shared Function Schreibe_FeatureWithIPDefaults(curCSVFeature As ClsCSVFeature, obType As OBTYPE, ByRef cmd As Command) As Command
        NewCmd(cmd, obType, curCSVFeature.ArmAssignment)
        cmd.PutText(curCSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.ID, 0)
        Dim p As Point = curCSVFeature.Point
        Dim v As Vektor3 = curCSVFeature.Vector
        cmd.FeatureCommand.PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDATA_THEO, p.X, p.Y, p.Z)
        cmd.FeatureCommand.PutVector(FVECTOR_TYPES.FVECTOR_VECTOR, FDATA_DATASET.FDATA_THEO, v.I, v.J, v.K)
        Return Done(cmd)
    End Function

    ''' <summary>Cap nut: a cylinder of the standard part's height along the feature vector.</summary>
    Public Shared Function Schreibe_VWG_Hutmutter(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Command
        Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_CYLINDER, cmd)
        cmd.FeatureCommand.Depth = curCSVFeature.Normteil.Hutmutter.H2
        Return Done(cmd)
    End Function
End Class

Public Module Module_WriteMoves
    ''' <summary>Move to the approach point of a hit, dOffset along its vector.</summary>
    Public Function Move_ToApproachHit_ByOffset(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, vp As VectorPoint, dOffset As Double) As Command
        NewCmd(cmd, OBTYPE.PCD_ESTUP_MOVE, curCSVFeature.ArmAssignment)
        cmd.MoveCommand.XYZ = (vp.Point + vp.Vector * dOffset).ToLocalCoordinates(cmd).ToPCDPointData
        Return Done(cmd)
    End Function
End Module

Public Module Module_AusrichtungTransOffset_VW_HIT
    Public Enum TRANS_OFFSET_MODE
        CIRCLE_MODE
    End Enum

    ''' <summary>Levels on the hit's feature and moves the origin into it: CIRCLE_MODE translates the two axes across the hole direction.</summary>
    Public Function Schreibe_AusrichtungTransOffset_VW_HIT(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, hit As ClsVWHit, mode As TRANS_OFFSET_MODE) As String
        Dim arm As ENUM_ARMASSIGNMENT = curCSVFeature.ArmAssignment
        Dim sID As String = GetNextID(curCSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
        Dim level As Integer = AxisToggle(hit.Vector.GetPCDLevelAxisForVW(False))
        Dim cur As Command = cmd.Parent.CurrentAlignment
        NewCmd(cmd, OBTYPE.START_ALIGN, arm)
        cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
        If cur IsNot Nothing Then cmd.PutText(cur.ID, ENUM_FIELD_TYPES.REF_ID, 1)
        Done(cmd)
        NewCmd(cmd, OBTYPE.LEVEL_ALIGN, arm)
        cmd.SetToggleString(level, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
        cmd.PutText(hit.ID, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        For Each t As Integer In {2, 3, 1}
            If t = level Then Continue For
            NewCmd(cmd, OBTYPE.TRANS_ALIGN, arm)
            cmd.SetToggleString(t, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText(hit.ID, ENUM_FIELD_TYPES.REF_ID, 0)
            Done(cmd)
        Next
        NewCmd(cmd, OBTYPE.END_ALIGN, arm)
        Done(cmd)
        Return sID
    End Function
End Module

Public Module Module_Ausrichtung_Lochnebenachse
    ''' <summary>Rotates the secondary axis onto the nominal orient direction of the hole; only where the current alignment has the level step that rotation builds on.</summary>
    Public Function Schreibe_Ausrichtung_Lochnebenachse(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As String
        Dim c As Command = cmd.Parent.CurrentAlignment
        Do While c IsNot Nothing AndAlso c.Type <> OBTYPE.LEVEL_ALIGN AndAlso c.Type <> OBTYPE.END_ALIGN AndAlso c.Next()
        Loop
        If c Is Nothing OrElse c.Type <> OBTYPE.LEVEL_ALIGN Then Return String.Empty
        Return New ClsWriteAlignment(curCSVFeature).EindrehenAufSollLochrichtungNebenachse(cmd)
    End Function
End Module

''' <summary>Pre-alignment of a hole from its position hits: a circle from the hits, origin in its centre.</summary>
Public Class ClsVorausrichtungÜberLochmessung
    Public Function Schreibe_Ausrichtung_VorausrichtungÜberLochmessung(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, hits As ClsVWHits) As String
        Return New NS_WritePCDCommandsFromCSVFeature.ClsSchreibeMeasCircle(curCSVFeature).VorausrichtungNachVW10126(cmd, hits)
    End Function
End Class

''' <summary>VW standard parts (VWG_L*): variable, auto feature, then the quality criterion.</summary>
Public Class ClsSchreibeStandardpart
    Public Function Schreibe_VWG_Standardpart(ByRef cmd As Command, curCSVFeature As ClsCSVFeature) As Boolean
        If curCSVFeature.Normteil IsNot Nothing Then Schreibe_Variable_VWGStandardPart(cmd, curCSVFeature)
        ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_CYLINDER, cmd)
        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PIA_DO_DIST, Nothing)
        Return True
    End Function
End Class

''' <summary>Writes one CSV feature through its measuring principle; the commands it wrote go to its RecentAddedCommandsList.</summary>
Public Class ClsSchreibeCSVFeature
    Public Function Schreibe_CSVFeature(item As ViewModelBase_Feature, curCSVFeature As ClsCSVFeature, ByRef cmd As Command, IsReplace As Boolean, StatusbarInfo As ClsStatusBarInfo, progress As IProgress(Of ClsStatusBarInfo)) As Boolean
        Dim before As HashSet(Of Long) = CommandUIDs(cmd.Parent)
        Dim wrapper As New ClsCommandWrapper(cmd, Nothing)
        ' The IDs of search run 1 and of the measured plane belong to the feature written before.
        m_RefAlignmentID_SL1 = String.Empty : m_AlignmentID_SL1_1 = String.Empty : m_AlignmentID_SL1_2 = String.Empty : m_IDMeasPlane = String.Empty
        Dim bRet As Boolean = New ClsMessprinzipInEinzelschritten(progress).InEinzelschritten(cmd, curCSVFeature, wrapper, m_AsyncWorker)
        AddWrittenCommands(cmd.Parent, before, curCSVFeature.RecentAddedCommandsList)
        item.IsFeatureCouldNotBeWritten = Not bRet
        Return bRet
    End Function

    ''' <summary>The unique ID of a command, hi and lo in one number.</summary>
    Friend Shared Function UID(c As Command) As Long
        Dim hi, lo As Integer
        c.GetUniqueID(hi, lo)
        Return (CLng(hi) << 32) Or (lo And &HFFFFFFFFL)
    End Function

    Friend Shared Function CommandUIDs(cmds As Commands) As HashSet(Of Long)
        Return New HashSet(Of Long)(Enumerable.Range(1, cmds.Count).Select(Function(i) UID(cmds.Item(i))))
    End Function

    ''' <summary>The commands written since the UIDs before were taken; those the list does not hold yet (a probe tip adds itself) are added to it.</summary>
    Friend Shared Function AddWrittenCommands(cmds As Commands, before As HashSet(Of Long), list As ObservableCollection(Of ClsCommandWrapper)) As List(Of Command)
        Dim held As New HashSet(Of Long)(list.Select(Function(w) UID(w.Cmd)))
        Dim written As New List(Of Command)
        For i As Integer = 1 To cmds.Count
            Dim c As Command = cmds.Item(i)
            If before.Contains(UID(c)) Then Continue For
            written.Add(c)
            If Not held.Contains(UID(c)) Then list.Add(New ClsCommandWrapper(c, cmds, i))
        Next
        Return written
    End Function
End Class

''' <summary>
''' Writes one operation (OPR) by its operation type, after the probe tip for it (ClsSchreibeTip). Its features the
''' part program does not hold yet are written first, each as a feature is written (VWG_EDGE writes its pairs itself).
''' </summary>
Public Class ClsSchreibeOPR
    Public Function Schreibe_OPR(item As ViewModelBase_Feature, curOPR As CSV_OPR, ByRef cmd As Command, IsReplace As Boolean, StatusbarInfo As ClsStatusBarInfo, progress As IProgress(Of ClsStatusBarInfo)) As Boolean
        Dim cmds As Commands = cmd.Parent
        Dim before As HashSet(Of Long) = ClsSchreibeCSVFeature.CommandUIDs(cmds)
        For Each f As ClsCSVFeature In curOPR.FeatureInExecutionOrder
            If curOPR.OperationType = "VWG_EDGE" OrElse Not f.IsFeatureSupported OrElse cmds.Item(f.IDFullNameInPP(cmds)) IsNot Nothing Then Continue For
            f.IsWrittenAs = New ClsWriteMode(f, cmd)
            f.AutoMoveType = If(My.Settings.IsMoveAfter, ENUM_AUTOMOVE.AfterEnd, ENUM_AUTOMOVE.BeforeStart)
            f.AutoMoveDistance = My.Settings.MoveDistance
            Call New ClsSchreibeCSVFeature().Schreibe_CSVFeature(New ViewModelBase_Feature With {.FeatureOrOperation = f, .ID = f.ID}, f, cmd, IsReplace, StatusbarInfo, progress)
        Next
        Dim beforeOPR As HashSet(Of Long) = ClsSchreibeCSVFeature.CommandUIDs(cmds)
        ClsWriteFeaturesToPP.Write_AvoidanceMove(cmd, curOPR, ENUM_AUTOMOVE.BeforeStart)
        Call New ClsSchreibeTip().BasedOnOPR(m_AllCSVFeatures, cmd, curOPR)
        Dim sName As String = curOPR.Name
        Select Case True
            Case curOPR.OperationType = "PIT" : ClsWriteFeaturesToPP.Schreibe_PitchPunkt(cmd, curOPR)
            Case curOPR.OperationType = "FRM" : ClsWriteFeaturesToPP.Schreibe_FRMFeatureForIXVIVAN(cmd, curOPR)
            Case curOPR.OperationType = "VWG_EDGE"
                ' One contour point a pair, each measured relative to the one before.
                Dim sRmeas As String = String.Empty
                For Each p As oPair In curOPR.Pairs
                    ClsWriteFeaturesToPP.SchreibeAutoSurfaceFeatureForVWContourPoint(cmd, sRmeas, p, curOPR.ArmAssignment)
                Next
            Case sName.Contains("_VA") : ClsWriteFeaturesToPP.Schreibe_VA_AlsGenericFeature(cmd, curOPR)
            Case sName.Contains("_VH") : ClsWriteFeaturesToPP.Schreibe_VH(cmd, curOPR)
            Case sName.Contains("_VB") : ClsWriteFeaturesToPP.Schreibe_VB(cmd, curOPR)
            Case sName.Contains("_VE") : ClsWriteFeaturesToPP.Schreibe_VE(cmd, curOPR)
            Case curOPR.OperationType = "DIST" AndAlso curOPR.CSVFeature?.CSVSettings?.Firma.ToString.StartsWith("IXVIVAN")
                ClsWriteFeaturesToPP.Schreibe_DistanceDimensionIXVIVAN(cmd, curOPR)
            Case Else : ClsWriteFeaturesToPP.Schreibe_VA_VB_VC(cmd, curOPR)
        End Select
        ClsWriteFeaturesToPP.Write_AvoidanceMove(cmd, curOPR, ENUM_AUTOMOVE.AfterEnd)
        ' Written when a command the operation itself wrote carries its name, or that of a feature (VWG_EDGE's contour points);
        ' moves and the tip carry none.
        Dim bRet As Boolean = ClsSchreibeCSVFeature.AddWrittenCommands(cmds, before, curOPR.RecentAddedCommandsList).
            Any(Function(c) Not beforeOPR.Contains(ClsSchreibeCSVFeature.UID(c)) AndAlso (If(c.ID, "").Contains(curOPR.Name) OrElse curOPR.Features.Contains(c.ID)))
        item.IsFeatureCouldNotBeWritten = Not bRet
        Return bRet
    End Function
End Class

End Namespace
