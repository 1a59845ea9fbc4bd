' Adds one hole or part feature, with its touch hits, to a PCDLRN part program, using a CSV
' feature and a list of CAD hits. SchreibeMeasFeature picks a CAD-to-part matrix and transforms
' the feature normal, orientation and centre with it. It then chooses the feature command type
' from the point type, strategy name and part type, and appends one PntMeas command per hit, with
' ptarget commands between hits in trajectory mode. After the hits it finds the feature again by
' its unique ID to write centre, vectors, diameter and angle, adds a feature-name command and sets
' the plane type through GetToggleIndexFromAxisType. Prehit and retract limits lowered at the
' start are written back at the end, tracked by the m_IsPrehitWasSetToASmalerValue and
' m_IsRetractWasSetToASmalerValue flags, which outlive a single call.
Imports System.Windows
Imports Common.Math
Imports Common.Math.WAI
Imports Point = Common.Math.WAI.Point
Imports Common.ProcessThePPCommands
Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile

Namespace WriteFeaturesToPP
''' <summary>
''' Declares no fields here; SchreibeMeasFeature works on the m_-prefixed members it references: the
''' feature vectors and centre, the stored CAD-to-part matrix, the added-feature list and the limit
''' flags.
''' </summary>
Public Class ClsFeatureMessungLochHellgruen
    ''' <summary>
    ''' Sets up no state, so SchreibeMeasFeature can be called right after construction.
    ''' </summary>
    Sub New()
        Dim Prozedur As String = String.Format("{0} - Sub New()", NameOf(ClsFeatureMessungLochHellgruen))
    End Sub

    ''' <summary>
    ''' Returns sMeasFeatureID on success, and an empty string after any exception or when no
    ''' feature is written for the standard part type. cmd is ByRef, so
    ''' on success the caller's cmd ends on the feature-name command added at the end. Depth is
    ''' ByVal, so a depth computed here does not reach the caller.
    ''' </summary>
    Public Function SchreibeMeasFeature(ByRef cmd As PCDLRN.Command,
                                        ByRef curCSVFeature As ProcessINSFile.ProcessINSFile.ClsCSVFeature,
                                        ByVal Depth As Double,
                                        ByVal curFeatureHits As List(Of VWLochmessung.ClsVWHit),
                                        ByVal sMeasFeatureID As String) As String
        Dim Ergebnis As String = String.Empty
        ' Prozedur is the caption of the message box shown when an exception is caught.
        Dim Prozedur As String = String.Format("{0} - {1}", NameOf(ClsFeatureMessungLochHellgruen), NameOf(SchreibeMeasFeature))

        Try
            ' All commands are added to this collection, taken from the incoming cmd before cmd is
            ' moved to each new command.
            Dim curCmnds As PCDLRN.Commands = cmd.Parent
            Dim str_curMSI As String = String.Empty
            Dim NumberOfHits As String = String.Empty
            Dim str_curKorrekturVektor As String = String.Empty
            Dim ToleranzOben As String = String.Empty
            Dim ToleranzUnten As String = String.Empty
            Dim nToggleString As Integer = 0
            Dim isActultAddedAsChild As Boolean = False

            Dim FeatureNormalVector As New Math.WAI.Vektor3
            Dim FeatureOrientVector As New Math.WAI.Vektor3
            Dim rotatedVektorCADCoordSys As New Math.WAI.Vektor3
            Dim FeatureCenterPoint As New Math.WAI.Point
            Dim curAlign As PCDLRN.AlignCmnd = Nothing
            Dim curActualTM As PCDLRN.DmisMatrix = Nothing
            ' The current alignment supplies the CadToPartMatrix used for VWG_HA, VWG_HB and
            ' VWG_IG; every other strategy uses the stored m_CadToPartDMISMatrix. The chosen
            ' matrix transforms the feature vectors, the centre and every hit below.
            curAlign = curCmnds.CurrentAlignment.AlignmentCommand
            Dim MessStrategyName As String = curCSVFeature.GetMessStrategyName
            Select Case MessStrategyName
                Case "VWG_HA", "VWG_HB", "VWG_IG"
                    'Transformation ins CAD von dort nach DMIS-Teil
                    curActualTM = curAlign.CadToPartMatrix
                Case Else
                    curActualTM = m_CadToPartDMISMatrix
            End Select

            ' For VWG_LG and VWG_LB the prehit and retract limits are neither lowered at the start
            ' nor restored at RestoreLimits.
            Dim isPrehitRetractMode As Boolean = False
            Select Case MessStrategyName
                Case "VWG_LG", "VWG_LB"
                    isPrehitRetractMode = True
            End Select

            Dim MaxPossiblePrehit As Double
            Dim MaxPossibleRetract As Double

            ' Mp_HS converts the normal and centre with ToLocalCoordinates instead of the matrix
            ' and takes the orientation vector untransformed. It also replaces curActualTM with
            ' the alignment's CadToPartMatrix, so the hit points below use that matrix whatever
            ' the strategy chose above.
            If curCSVFeature.EnumVWMP = ENUM_VWMP.Mp_HS Then
                'Transformation ins Teil von der CAD Ausrichtung aus
                FeatureNormalVector = m_FeatureNormalVector.ToLocalCoordinates(cmd)
                FeatureOrientVector = m_FeatureOrientVector
                FeatureCenterPoint = m_FeatureCenter.ToLocalCoordinates(cmd)
                Dim curAlignTM As DmisMatrix = cmd.Parent.CurrentAlignment.AlignmentCommand.CadToPartMatrix
                curActualTM = curAlignTM
            Else
                'Transformation ins Teil von der CAD Ausrichtung aus: Da gibt es zwei Möglichkeiten
                'Richtige Ausrichtung des Teils nach der Roteering Problematik
                FeatureNormalVector = Transform_VectorForward_CADToPart(curActualTM, m_FeatureNormalVector)
                FeatureOrientVector = Transform_VectorForward_CADToPart(curActualTM, m_FeatureOrientVector)
                FeatureCenterPoint = Transform_PointForward_CADToPart(curActualTM, m_FeatureCenter)
            End If

            ' Read before either limit may be lowered, so these hold the values in effect on
            ' entry; RestoreLimits writes them back.
            MaxPossiblePrehit = GetCurrentPrehit(cmd)
            MaxPossibleRetract = GetCurrentRetract(cmd)
            ' The flag is set only while it is still False, so a lowered limit is recorded once
            ' and restored once; the Schreibe_ call returns whether it lowered the value.
            If m_IsPrehitWasSetToASmalerValue = False AndAlso isPrehitRetractMode = False Then
                m_IsPrehitWasSetToASmalerValue = Schreibe_PrehitToItsMaximumPossibleValueIfNeeded(cmd, curCSVFeature)
            End If
            If m_IsRetractWasSetToASmalerValue = False AndAlso isPrehitRetractMode = False Then
                m_IsRetractWasSetToASmalerValue = Schreibe_RetractToItsMaximumPossibleValueIfNeeded(cmd, curCSVFeature)
            End If

            ' Only the orientation vector is normalized here; it feeds the Oi/Oj/Ok and ACT_I/J/K
            ' fields.
            FeatureOrientVector = Structures.Vektor3.Normalize(FeatureOrientVector)
            Dim iPCDLevelAxis As PCDLRN.ENUM_AXIS_TYPE
            ' For Mp_HS and Mp_NHZ1 this axis is computed again with GetPCDLevelAxis before the
            ' plane type is set.
            iPCDLevelAxis = Structures.Vektor3.GetPCDLevelAxisForVW(FeatureNormalVector, False)

            ' True only for VWG_LB, VWG_LG and a Gewindestift under VWG_LD. It selects
            ' PTARGET_OPTION toggle 1 instead of 2 and puts a ptarget command between consecutive
            ' hits.
            Dim useTrajectory As Boolean = False
            Select Case curCSVFeature.EnumVWMP
                ' The Mp_NL6 point type is checked before the strategy name, so a slot measurement
                ' always gets a Circle_Slot command, with the hit count taken from curFeatureHits.
                Case ENUM_VWMP.Mp_NL6
                    'Messung des Langloches mit 6 Punkten – je drei an den beiden Halbkreisen
                    'Schritt 29: Messung des Langloches mit 6 Punkten – je drei an den beiden Halbkreisen
                    '            mit einem Winkel des ersten Beschnittpunktes von 20 Grad, des zweiten Beschnittpunktes von 90 Grad
                    '            und des dritten Beschnittpunktes von 160 Grad bei einer Eintauchtiefe von 0,3 mm bei Stahl, 0,5 mm bei Aluminium

                    Schreibe_KommentarNoReport(cmd, New String() {"Schritt 29: Messung des Langloches mit 6 Punkten – je drei an den beiden Halbkreisen", _
                                                             "mit einem Winkel des ersten Beschnittpunktes von 20 Grad, des zweiten Beschnittpunktes von 90 Grad", _
                                                             "und des dritten Beschnittpunktes von 160 Grad bei einer Eintauchtiefe von 0,3 mm bei Stahl, 0,5 mm bei Aluminium"}, curCSVFeature, ENUM_SCHRITT.Schr_29_Messung_der_Langloecher)

                    ' The comment command comes before the feature; each Add returns the new
                    ' command and cmd follows it, so the next command lands after it.
                    Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE RUNDLOCH MESSUNG DG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                    cmd = curCmnds.Add(PCDLRN.OBTYPE.Circle_Slot_OBTYPE, True)
                    Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                    cmd.PutText(curFeatureHits.Count, PCDLRN.ENUM_FIELD_TYPES.FEAT_NUM_HITS_FIELD, 0)
                    cmd.PutText("Round Slot", PCDLRN.ENUM_FIELD_TYPES.FEAT_NAME_FIELD, 0)
                Case Else
                    ' Branches on curCSVFeature.MST.StrategyName, which is read separately from
                    ' the MessStrategyName used for the matrix choice above.
                    Select Case curCSVFeature.MST.StrategyName
                        ' VWG_CA and VWG_CB add an auxiliary point without a leading comment
                        ' command.
                        Case "VWG_CA", "VWG_CB"
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                        Case "VWG_EG"
                            'EG06-01 Rechteckloch Touch ausseerhalb der Blechbemaßung
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE RECHTECKLOCH MESSUNG EG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            ' VWG_EG uses a Squer_Slot command named Square Slot; its vectors are
                            ' written a second time near the end.
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Squer_Slot_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                            cmd.PutText("Square Slot", PCDLRN.ENUM_FIELD_TYPES.FEAT_NAME_FIELD, 0)

                        Case "VWG_GA"
                            '29) GA Cube Loch  EG05-01 Außengewinde
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE N-ECKLOCH MESSUNG GA FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                        Case "VWG_HA", "VWG_HB"     'Kragenrunglöcher
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE KRAGENRUNGLOCH MESSUNG " & curCSVFeature.MST.StrategyName & " FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                        ' If the part type is not Schaft, Gewindeteil or Senkschraube, no feature
                        ' is added; a lowered prehit and retract are restored and the method
                        ' returns an empty string.
                        Case "VWG_LE"   ' Final Line Scan
                            '26) Gewinde   NMW04-01 Außengewinde  nur Gewindeanfang und Gewindeende sowie den Innendurchmesser messen
                            Select Case curCSVFeature.Normteil.Typ
                                ' Schaft, Gewindeteil and Senkschraube share one auxiliary point
                                ' command; Var1 and Var2 keep whatever values they already had.
                                Case NORMTEILTYP.Schaft, NORMTEILTYP.Gewindeteil, NORMTEILTYP.Senkschraube
                                    '27) Schaft NMW01-01 Normteilschaft vermessen   NMW02-01
                                    Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE NORMTEIL-GEWINDE MESSUNG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                                    cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                                    Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                                Case Else
                                    sMeasFeatureID = String.Empty
                                    GoTo RestoreLimits
                            End Select

                        Case "VWG_LD"
                            ' Only a Gewindestift adds a plane command. With any other part type,
                            ' the method returns an empty string, as for VWG_LE.
                            Select Case curCSVFeature.Normteil.Typ
                                Case NORMTEILTYP.Gewindestift
                                    '26) Gewinde   NMW04-01 Außengewinde  nur Gewindeanfang und Gewindeende sowie den Innendurchmesser messen
                                    Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE NORMTEIL-GEWINDESTIFT MESSUNG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                                    cmd = curCmnds.Add(PCDLRN.OBTYPE.Plane_OBTYPE, True)
                                    Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                                    ' Var1 ends up in the diameter and radius fields; here it is
                                    ' formatted with the default ToString, while VWG_LB and VWG_LG
                                    ' use F10.
                                    curCSVFeature.Var1 = curCSVFeature.Normteil.Zylinder.D.ToString()
                                    useTrajectory = True

                                    ' Only 6 or 9 hits set Var2 and a new Depth; with any other
                                    ' count Var2 keeps its earlier value and Depth stays as passed
                                    ' in.
                                    Select Case curFeatureHits.Count
                                        Case 6      'NMW04-01 Außengewinde
                                            Dim curHit As VWLochmessung.ClsVWHit

                                            Dim knoten1 As New VectorPoint
                                            ' Hits 0 and 5 are treated as the two ends of a
                                            ' diameter. Example: after transformation at (0,0,0)
                                            ' and (8,0,0) they give Durchmesser 8, Var2
                                            ' "8.0000000000" and MediPoint (4,0,0).
                                            curHit = curFeatureHits(0) 'Anfang Außengewinde
                                            knoten1 = Transform_VectorPointForward_CADToPart(curActualTM, curHit.VP)
                                            Dim knoten2 As New VectorPoint
                                            curHit = curFeatureHits(5) 'Ende Außengewinde
                                            knoten2 = Transform_VectorPointForward_CADToPart(curActualTM, curHit.VP)

                                            'MSI 0.1 Durchmesser Gewinde Aussen
                                            Dim Durchmesser As Double = Structures.Point3.Subtract(knoten2.Point, knoten1.Point).Lenght
                                            ' F10 keeps ten decimals in the string that later
                                            ' fills the ANGLE and TANG fields.
                                            curCSVFeature.Var2 = Durchmesser.ToString("F10")

                                            'Berechnung der Tauchtiefe 
                                            Dim MediPoint As New Point
                                            MediPoint = 0.5 * (knoten1.Point + knoten2.Point)
                                            Dim vecLotFußpunkt As New Vektor3
                                            vecLotFußpunkt = Structures.Vektor3.GetOrthoganalProjectedVector(MediPoint.ToVector, FeatureNormalVector)
                                            ' Depth is half the diameter minus the length of the
                                            ' projected midpoint vector. Example: projected length
                                            ' 4.2 and Durchmesser 8 give Depth = -(4.2 - 4) =
                                            ' -0.2, which moves the written centre 0.2 along the
                                            ' normal.
                                            Depth = -(vecLotFußpunkt.Lenght - Durchmesser / 2)

                                        Case 9      'NMW04-01 Außengewinde
                                            Dim curHit As VWLochmessung.ClsVWHit

                                            'MSI von dem Anfang und die Ende von Auengewinden messen
                                            Dim knoten1_Anfang_Aussengewinde As New VectorPoint
                                            ' With 9 hits, hits 0 and 6 give the diameter, and hit
                                            ' 4, not a midpoint, is projected for Depth.
                                            curHit = curFeatureHits(0)                      'Anfang Außengewinde
                                            knoten1_Anfang_Aussengewinde = Transform_VectorPointForward_CADToPart(curActualTM, curHit.VP)
                                            Dim knoten2_Ende_Aussengewinde As New VectorPoint
                                            curHit = curFeatureHits(6)                      'Ende Außengewinde
                                            knoten2_Ende_Aussengewinde = Transform_VectorPointForward_CADToPart(curActualTM, curHit.VP)

                                            'MSI 0.1 Durchmesser Gewinde Aussen 
                                            Dim Durchmesser As Double = Structures.Point3.Subtract(knoten2_Ende_Aussengewinde.Point, knoten1_Anfang_Aussengewinde.Point).Lenght
                                            curCSVFeature.Var2 = Durchmesser.ToString("F10")

                                            'MSI 0.2 Tauchtiefe = (Ausendurchmesser-Innendurchmesser)/2
                                            Dim knoten4_Innendurchmesser As New VectorPoint
                                            curHit = curFeatureHits(4)     'Innendurchmesser
                                            knoten4_Innendurchmesser = Transform_VectorPointForward_CADToPart(curActualTM, curHit.VP)

                                            Dim vecLotFußpunkt As New Vektor3
                                            vecLotFußpunkt = Structures.Vektor3.GetOrthoganalProjectedVector(knoten4_Innendurchmesser.Point.ToVector, FeatureNormalVector)
                                            ' Same formula as the 6-hit case, with the projected
                                            ' length of hit 4 in place of the midpoint's.
                                            Depth = -(vecLotFußpunkt.Lenght - Durchmesser / 2)
                                    End Select
                                Case Else
                                    sMeasFeatureID = String.Empty
                                    GoTo RestoreLimits
                            End Select
                        Case "VWG_LB"
                            useTrajectory = True
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE ZYLINDER MESSUNG LB - LAGEERKENNUNG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                            ' Var1 takes the cylinder diameter with ten decimals and is later
                            ' written to the diameter and radius fields; VWG_LG below does the
                            ' same.
                            curCSVFeature.Var1 = curCSVFeature.Normteil.Zylinder.D.ToString("F10")
                        Case "VWG_LG"
                            useTrajectory = True
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE ZYLINDER MESSUNG LG - LAGEERKENNUNG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Aux_Pt_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                            curCSVFeature.Var1 = curCSVFeature.Normteil.Zylinder.D.ToString("F10")
                        ' VWG_IG creates the same Circle_Slot command as Mp_NL6 and also uses the
                        ' alignment's own CadToPartMatrix chosen at the top.
                        Case "VWG_IG"       'HO10-02 IG - Ø 10,6mm Messung.CCM
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE KRAGENRUNGLOCH MESSUNG IG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Circle_Slot_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                            cmd.PutText(curFeatureHits.Count, PCDLRN.ENUM_FIELD_TYPES.FEAT_NUM_HITS_FIELD, 0)
                            cmd.PutText("Round Slot", PCDLRN.ENUM_FIELD_TYPES.FEAT_NAME_FIELD, 0)
                        ' Any strategy not listed adds a planar feature command.
                        Case Else
                            Schreibe_KommentarNoReport(cmd, "$$ BEFEHLSFOLGE EBENEN-MESSUNG FUER " & curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                            cmd = curCmnds.Add(PCDLRN.OBTYPE.Planar_OBTYPE, True)
                            Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                    End Select
            End Select

            Dim PointsInPart As New List(Of VectorPoint)
            For Each vw In curFeatureHits
                Dim P As New VectorPoint
                P = Transform_VectorPointForward_CADToPart(curActualTM, vw.VP)
                P.Vector = Structures.Vektor3.Normalize(P.Vector)
                PointsInPart.Add(P)
            Next

            ' The feature's unique ID is taken now, because cmd is moved to each hit command below
            ' and the feature is found again later by this ID.
            Dim FeatUID As New ClsUID(cmd)
            cmd.Marked = True
            ' The caller's sMeasFeatureID becomes the feature label and is also what the method
            ' returns.
            cmd.PutText(sMeasFeatureID, PCDLRN.ENUM_FIELD_TYPES.FEAT_ID_FIELD, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PNT_SLCT_FIELD, 0)
            If useTrajectory Then
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PTARGET_OPTION_FIELD, 0)
            Else
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PTARGET_OPTION_FIELD, 0)
            End If

            ' Written for every feature type, including the Circle_Slot cases that already set it
            ' when the command was created.
            cmd.PutText(curFeatureHits.Count, PCDLRN.ENUM_FIELD_TYPES.FEAT_NUM_HITS_FIELD, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.THEO_POS_FIELD, 0)
            ' A second copy of the ID is stored in m_AddedFeatures, the list of features added
            ' through this code.
            Dim SavedFeatureAddObjID As New ProcessThePPCommands.ProcessThePPCommands.oCmdUid
            cmd.GetUniqueID(SavedFeatureAddObjID.Hi, SavedFeatureAddObjID.Lo)
            m_AddedFeatures.Add(SavedFeatureAddObjID)
            Dim zaehler As Integer = 0
            ' zaehler counts hits from 1, so the last hit can be recognised when deciding whether
            ' a ptarget follows.
            For Each WP As VWLochmessung.ClsVWHit In curFeatureHits
                zaehler = zaehler + 1

                Dim curWP As New VectorPoint
                ' Each hit uses the same matrix as the feature and gets a normalized vector before
                ' being written as actual data.
                curWP = Transform_VectorPointForward_CADToPart(curActualTM, WP.VP)
                curWP.Vector = Structures.Vektor3.Normalize(curWP.Vector)
                Dim RealPointOrig As Point = WP.VP.Point.ToLocalCoordinates(cmd)
                Dim realNormal As Vektor3 = WP.VP.Vector.ToLocalCoordinates(cmd)
                cmd = curCmnds.Add(PCDLRN.OBTYPE.PntMeas_OBTYPE, True)
                Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                Dim curFCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                ' The normal goes in as TYPE_NVM and the point as TYPE_VAL, both in the PART
                ' system of the current alignment, so the hit is expressed in the same coordinates
                ' as the feature centre.
                curFCmd.PutDataRelease(curWP.Vector.ToPCDPointData, FDATA_TYPES.TYPE_NVM, FDATA_DATASET.ACT_POINT_DS, FDATA_COORDSYS.PART, curCmnds.CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PLANE_TOP)
                curFCmd.PutDataRelease(curWP.Point.ToPCDPointData, FDATA_TYPES.TYPE_VAL, FDATA_DATASET.ACT_POINT_DS, FDATA_COORDSYS.PART, curCmnds.CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PLANE_TOP)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PROBE_USED_FIELD, 0)
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PRB_DIA_MODE_FIELD, 0)

                ' A ptarget follows every hit but the last: with 6 hits in trajectory mode, 5
                ' ptarget commands are interleaved.
                If useTrajectory = True And zaehler < curFeatureHits.Count Then
                    cmd = curCmnds.Add(PCDLRN.OBTYPE.ptarget_OBTYPE, True)
                    Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                    cmd.Marked = True
                End If
            Next
            ' cmd now points at the last hit or ptarget, so the feature is fetched again by the ID
            ' saved before the loop.
            Dim CurAddedFeat As PCDLRN.Command = curCmnds.FindByUniqueID(SavedFeatureAddObjID.Hi, SavedFeatureAddObjID.Lo)
            ' The centre is shifted against the normal by Depth: centre Z 50, normal (0,0,1) and
            ' Depth -0.2 give 50.2. The same three values go to the THEO_X/Y/Z fields below.
            CurAddedFeat.PutText((FeatureCenterPoint.X - Depth * FeatureNormalVector.I).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.CENTER_X_FIELD, 0)
            CurAddedFeat.PutText((FeatureCenterPoint.Y - Depth * FeatureNormalVector.J).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.CENTER_Y_FIELD, 0)
            CurAddedFeat.PutText((FeatureCenterPoint.Z - Depth * FeatureNormalVector.K).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.CENTER_Z_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ci_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Cj_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ck_FIELD, 0)

            CurAddedFeat.PutText(FeatureOrientVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Oi_FIELD, 0)
            CurAddedFeat.PutText(FeatureOrientVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Oj_FIELD, 0)
            CurAddedFeat.PutText(FeatureOrientVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ok_FIELD, 0)
            ' Var1 fills both the diameter and radius fields unchanged, and Var2 fills the angle
            ' field; both are strings set on curCSVFeature here or before this call.
            CurAddedFeat.PutText(curCSVFeature.Var1, PCDLRN.ENUM_FIELD_TYPES.DIAMETER_FIELD, 0)
            CurAddedFeat.PutText(curCSVFeature.Var1, PCDLRN.ENUM_FIELD_TYPES.RADIUS_FIELD, 0)
            CurAddedFeat.PutText(curCSVFeature.Var2, PCDLRN.ENUM_FIELD_TYPES.ANGLE_FIELD, 0)

            ' The theoretical position repeats the shifted centre, and THEO_I/J/K repeat the
            ' normal.
            CurAddedFeat.PutText((FeatureCenterPoint.X - Depth * FeatureNormalVector.I).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_X_FIELD, 0)
            CurAddedFeat.PutText((FeatureCenterPoint.Y - Depth * FeatureNormalVector.J).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_Y_FIELD, 0)
            CurAddedFeat.PutText((FeatureCenterPoint.Z - Depth * FeatureNormalVector.K).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_Z_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_I_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_J_FIELD, 0)
            CurAddedFeat.PutText(FeatureNormalVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_K_FIELD, 0)

            ' The ACT_I/J/K fields receive the orientation vector, not the normal.
            CurAddedFeat.PutText(FeatureOrientVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_I_FIELD, 0)
            CurAddedFeat.PutText(FeatureOrientVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_J_FIELD, 0)
            CurAddedFeat.PutText(FeatureOrientVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_K_FIELD, 0)
            CurAddedFeat.PutText(curCSVFeature.Var1, PCDLRN.ENUM_FIELD_TYPES.THEO_DIA_FIELD, 0)
            CurAddedFeat.PutText(curCSVFeature.Var1, PCDLRN.ENUM_FIELD_TYPES.ACT_DIA_FIELD, 0)
            CurAddedFeat.PutText(curCSVFeature.Var2, PCDLRN.ENUM_FIELD_TYPES.TANG_FIELD, 0)
            ' Refreshes the feature once all its fields are set; the name command and plane type
            ' follow.
            CurAddedFeat.ReDraw()
            ' Moves the insertion point behind the last hit or ptarget, so the feature-name
            ' command follows the whole hit sequence.
            curCmnds.InsertionPointAfter(cmd)

            'Punkt als PNTS-Feature zuzufügen
            cmd = curCmnds.Add(PCDLRN.OBTYPE.Mname_OBTYPE, True)
            cmd.Marked = True
            Dim FeatNameUID As New ClsUID(cmd)

            ' cmd is switched back to the feature only to set its plane type.
            cmd = curCmnds.FindByUniqueID(FeatUID.Hi, FeatUID.Lo)

            ' For Mp_HS and Mp_NHZ1 the plane type follows the axis of the normal; for example, if
            ' GetPCDLevelAxis returns ZPLUS_AXIS, toggle 6 is set. Other point types use toggle 2.
            Select Case curCSVFeature.EnumVWMP
                Case ENUM_VWMP.Mp_HS, ENUM_VWMP.Mp_NHZ1
                    iPCDLevelAxis = Structures.Vektor3.GetPCDLevelAxis(FeatureNormalVector)

                    Dim toggleIndex As Integer = GetToggleIndexFromAxisType(iPCDLevelAxis)
                    cmd.SetToggleString(toggleIndex, PCDLRN.ENUM_FIELD_TYPES.PLANE_TYPE_FIELD, 0)

                    Dim pFCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    ' Evaluate, Compute and ReDraw run only when the command has a feature
                    ' command; otherwise only the toggle is set.
                    If pFCmd IsNot Nothing Then
                        pFCmd.Evaluate(PCDLRN.EVALUATION_TYPES.LEVEL_COMP_REQ)
                        cmd.Compute()
                        cmd.ReDraw()
                    End If

                Case Else
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PLANE_TYPE_FIELD, 0)
            End Select

            cmd.ReDraw()

            ' For VWG_EG the normal and orientation fields are written a second time, after the
            ' plane-type toggle, compute and redraws above.
            Select Case curCSVFeature.MST.StrategyName
                Case "VWG_EG"
                    CurAddedFeat.PutText(FeatureNormalVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ci_FIELD, 0)
                    CurAddedFeat.PutText(FeatureNormalVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Cj_FIELD, 0)
                    CurAddedFeat.PutText(FeatureNormalVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ck_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Oi_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Oj_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.Ok_FIELD, 0)
                    CurAddedFeat.PutText(FeatureNormalVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_I_FIELD, 0)
                    CurAddedFeat.PutText(FeatureNormalVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_J_FIELD, 0)
                    CurAddedFeat.PutText(FeatureNormalVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.THEO_K_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.I.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_I_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.J.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_J_FIELD, 0)
                    CurAddedFeat.PutText(FeatureOrientVector.K.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.ACT_K_FIELD, 0)
            End Select

            'PP-Programmierung für das Prehit bzw. für den Retract
            cmd = curCmnds.FindByUniqueID(FeatNameUID.Hi, FeatNameUID.Lo)

' Reached both by falling through and by GoTo from the VWG_LE and VWG_LD branches; on the GoTo
' path cmd has not been moved by the feature steps.
RestoreLimits:
            ' Only a limit whose flag is set is written back, and the flag is cleared, so the next
            ' call checks the limit again from the start.
            If m_IsPrehitWasSetToASmalerValue = True AndAlso isPrehitRetractMode = False Then
                'Prehit-Distance Limit Wert wurde vorher geändert und jetzt muss der alte Wert wieder hergestellt werden
                Schreibe_PrehitDistance(cmd, MaxPossiblePrehit, curCSVFeature.ArmAssignment)
                m_IsPrehitWasSetToASmalerValue = False
            End If
            ' The retract limit follows the same rule, using the value read on entry.
            If m_IsRetractWasSetToASmalerValue = True AndAlso isPrehitRetractMode = False Then
                'Retract-Distance Limit Wert wurde vorher geändert und jetzt muss der alte Wert wieder hergestellt werden
                Schreibe_RetractDistance(cmd, MaxPossibleRetract, curCSVFeature.ArmAssignment)
                m_IsRetractWasSetToASmalerValue = False
            End If


            ' On the GoTo path sMeasFeatureID was cleared, so the caller receives an empty string
            ' when no feature was written.
            Ergebnis = sMeasFeatureID                                   'Sendet die ID zurück an den Aufrufer

        Catch ex As Exception
            ' An exception skips RestoreLimits, so any lowered prehit or retract and its flag stay
            ' as they were, and Ergebnis remains empty.
            MessageBox.Show(ex.Message, Prozedur, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Maps the six signed axis types to PLANE_TYPE_FIELD toggle indices 4 to 9, in the order X+,
    ''' Y+, Z+, X-, Y-, Z-; any other axis value returns 0.
    ''' </summary>
    Private Function GetToggleIndexFromAxisType(ByVal _AxisType As PCDLRN.ENUM_AXIS_TYPE) As Integer
        Dim ToggleIndex As Integer = 0
        Try
            Select Case _AxisType
                Case PCDLRN.ENUM_AXIS_TYPE.XPLUS_AXIS
                    ToggleIndex = 4
                Case PCDLRN.ENUM_AXIS_TYPE.YPLUS_AXIS
                    ToggleIndex = 5
                Case PCDLRN.ENUM_AXIS_TYPE.ZPLUS_AXIS
                    ToggleIndex = 6
                Case PCDLRN.ENUM_AXIS_TYPE.XMINUS_AXIS
                    ToggleIndex = 7
                Case PCDLRN.ENUM_AXIS_TYPE.YMINUS_AXIS
                    ToggleIndex = 8
                Case PCDLRN.ENUM_AXIS_TYPE.ZMINUS_AXIS
                    ToggleIndex = 9
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GetToggleIndexFromAxisType", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ToggleIndex
    End Function
End Class
End Namespace
