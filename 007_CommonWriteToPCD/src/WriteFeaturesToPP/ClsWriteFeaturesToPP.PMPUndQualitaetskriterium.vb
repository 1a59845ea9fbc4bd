' Writes measurement-plan features into the open PC-DMIS part program through the PCDLRN
' automation objects. It writes nominal features, constructed sets with a form tolerance, axis and
' curve dimensions between reference features, comment lines, and the tolerance dimension rows
' that belong to a feature. All methods share the class's cmds collection and its current cmd:
' they move the insertion point after cmd and reassign cmd to each new command, so successive
' calls chain their output in call order. Every command goes to the master arm, and also to the
' slave arm when bDualArm is set and the element's YVal is above zero. Each method catches any
' exception and passes it to GenericExeptionMessage with its own name, so a failure stops that
' method's remaining commands but does not reach the caller.
Imports PCDLRN

Imports CommonToolsLib

Imports Common.CommonToolsLib.StringTools


Imports Common.WriteToPCD.WriteToPCD.Resources

Imports Common.Math

Imports Common.CommonEnumerations

Imports Common.ProcessINSFile.ProcessINSFile

Imports Common.WriteToPCD.WriteFeaturesToPP.Enumerations

Imports Common.CommonBaseToolsLib
Imports IppDMSServiceLibrary


Namespace WriteFeaturesToPP

    Partial Public Class ClsWriteFeaturesToPP


#Region "PMP"


        ''' <summary>
        ''' Adds one feature command after cmd carrying curEl's ID, point XVal/YVal/ZVal and normal
        ''' XVec/YVec/ZVec. A Featuretyp of "PLAN" also sets toggle 2 of the drill-gage field; any
        ''' other type leaves that field alone.
        ''' </summary>
        Public Sub SubSchreibeGenericFeature(
                        curEl As PMPFeature,
                        bDualArm As Boolean)

            Try
                ' Moving the insertion point first makes the new command follow the last one
                ' written by any method of this class, and cmd then becomes the new feature so the
                ' next write follows it.
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(OBTYPE.obFEATURE)
                cmd.Marked = True
                cmd.ID = curEl.ID

                cmd.ShowIDOnCad = False

                ' The master arm is always set, and the slave arm is added only when YVal is
                ' strictly positive and dual-arm is on. For example, YVal 12.5 with bDualArm True
                ' adds the slave arm, while YVal 0.0 stays master only. The same test recurs on
                ' every command in this file.
                cmd.SetMasterArm()
                'bWriteToSlave in Excel Parameter
                If (curEl.YVal > 0.0 And bDualArm) Then
                    cmd.SetSlaveArm()
                End If

                Select Case curEl.Featuretyp
                    Case "PLAN"
                        cmd.SetToggleString(2, ENUM_FIELD_TYPES.FTAO_FEATUREDRILLGAGE, 0)
                End Select

                cmd.SetToggleString(1, ENUM_FIELD_TYPES.FTAO_FEATUREAGREED, 0)

                With cmd.FeatureCommand
                    ' This toggle is set through cmd even though it sits inside the With block;
                    ' only PutVector and PutPoint go through FeatureCommand.
                    cmd.SetToggleString(1, ENUM_FIELD_TYPES.FTAO_FEATUREUSE, 0)
                    .PutVector(FVECTOR_TYPES.FVTYP_NORMAL, FDATA_DATASET.FDS_COMMON, curEl.XVec, curEl.YVec, curEl.ZVec)
                    .PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDS_COMMON, curEl.XVal, curEl.YVal, curEl.ZVal)

                End With

                cmd.ReDraw()

            Catch ex As Exception
                GenericExeptionMessage(ex, "subSchreibeGenericFeature")
            End Try


        End Sub

        ''' <summary>
        ''' Writes any comment lines from SchreibeKommentareZeile, then a constructed set whose
        ''' members are curEl.CALCFeatureIDs, then a form-difference dimension on that set. The
        ''' order matters because the dimension's Feat1 refers to the set by curEl.ID.
        ''' </summary>
        Public Sub SubSchreibeConstructedSet(curEl As PMPFeature, bDualArm As Boolean)

            Try

                SchreibeKommentareZeile(curEl, bDualArm)
                'für jedes Feature in der Berechnung muss ein Command erstellt und kenntlich gemacht werden
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(OBTYPE.obFEATCONSTSET)
                cmd.Marked = True
                cmd.ID = curEl.ID

                cmd.ShowIDOnCad = False


                cmd.SetMasterArm()
                'bWriteToSlave in Excel Parameter
                If (curEl.YVal > 0.0 And bDualArm) Then
                    cmd.SetSlaveArm()
                End If

                ' IDs go into slots 1 to n of the feature-command-IDs field, so {"P1","P2"} puts
                ' P1 in slot 1 and P2 in slot 2. An empty array yields a set with no members. A
                ' Nothing array throws at Length and is caught below, leaving the set without
                ' members and with no dimension.
                For i As Integer = 0 To curEl.CALCFeatureIDs.Length - 1
                    cmd.PutText(curEl.CALCFeatureIDs(i), ENUM_FIELD_TYPES.FTAO_FEATURECOMMANDIDS, (i + 1))

                Next

                cmd.ReDraw()


                ' Re-anchoring after the set puts the form dimension directly behind it.
                cmds.InsertionPointAfter(cmd)


                cmd = cmds.Add(OBTYPE.obTCFORMDIFF)
                cmd.SetToggleString(1, ENUM_FIELD_TYPES.FTAO_TCFORMDIFFZONETYPE, 0)
                cmd.SetToggleString(2, ENUM_FIELD_TYPES.FTAO_DIMTOLCLASS, 0)

                ' The zone runs from 0 to DTolUp: nominal and lower tolerance are fixed at zero,
                ' so only the upper tolerance comes from the element.
                With cmd.DimensionCommand
                    .Feat1 = curEl.ID
                    .Nominal = 0.0
                    .Minus = 0.0
                    .Plus = curEl.DTolUp


                End With
                cmd.ReDraw()

            Catch ex As Exception
                GenericExeptionMessage(ex, "subSchreibeConstructedSet")
            End Try


        End Sub


        ''' <summary>
        ''' Writes axis distance dimensions between curEl.Ref1 and Ref2, choosing the axes from
        ''' fixed positions in Erule, plus a curve dimension when Erule starts with E. Each axis
        ''' block first adds an assignment command that toggles the reference plane, then the
        ''' distance dimension, always appending after cmd.
        ''' </summary>
        Public Sub SubSchreibeFunktionsMass(curEl As PMPFeature, bDualArm As Boolean)

            Try

                SchreibeKommentareZeile(curEl, bDualArm)





                ' The X block runs only if the first X in Erule sits at index 1; Y must sit at
                ' index 2 and Z at index 3. So "PXYZ" writes all three, "PX_Z" writes X and Z, and
                ' "XYZ" writes none because each letter is one position early. An Erule of Nothing
                ' throws here, and nothing beyond the comment line is written.
                If curEl.Erule.IndexOf("X"c) = 1 Then

                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(OBTYPE.obASSIGNMENT)
                    cmd.Marked = True


                    ' Reference plane toggle 3 is used for X, 1 for Y and 2 for Z.
                    cmd.SetToggleString(3, ENUM_FIELD_TYPES.FTAO_REFERENCEPLANE, 0)


                    cmds.InsertionPointAfter(cmd)

                    cmd = cmds.Add(OBTYPE.obDIMPOSDIFF)

                    cmd.Marked = True

                    cmd.ShowIDOnCad = False

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (curEl.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand
                        .Feat1 = curEl.Ref1
                        .Feat2 = curEl.Ref2

                        .Axis = AXIS.AXXAXIS
                        .ParallelPerpendicular = ENUM_DIM_PERP_PARALLEL.PAXPARALLEL

                        ' Nominal and tolerances come from the X fields; the Y and Z blocks below
                        ' use their own axis fields the same way.
                        .Nominal = curEl.XVal
                        .Minus = curEl.XTolLo
                        .Plus = curEl.XTolUp

                    End With
                    cmd.ReDraw()
                End If
                If curEl.Erule.IndexOf("Y"c) = 2 Then

                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(OBTYPE.obASSIGNMENT)
                    cmd.Marked = True


                    cmd.SetToggleString(1, ENUM_FIELD_TYPES.FTAO_REFERENCEPLANE, 0)


                    cmds.InsertionPointAfter(cmd)

                    cmd = cmds.Add(OBTYPE.obDIMPOSDIFF)

                    cmd.Marked = True

                    cmd.ShowIDOnCad = False

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (curEl.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand
                        .Feat1 = curEl.Ref1
                        .Feat2 = curEl.Ref2

                        .Axis = AXIS.AXYAXIS
                        .ParallelPerpendicular = ENUM_DIM_PERP_PARALLEL.PAXPARALLEL

                        .Nominal = curEl.YVal
                        .Minus = curEl.YTolLo
                        .Plus = curEl.YTolUp

                    End With
                    cmd.ReDraw()
                End If


                If curEl.Erule.IndexOf("Z"c) = 3 Then

                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(OBTYPE.obASSIGNMENT)
                    cmd.Marked = True


                    cmd.SetToggleString(2, ENUM_FIELD_TYPES.FTAO_REFERENCEPLANE, 0)


                    cmds.InsertionPointAfter(cmd)

                    cmd = cmds.Add(OBTYPE.obDIMPOSDIFF)

                    cmd.Marked = True

                    cmd.ShowIDOnCad = False

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (curEl.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand
                        .Feat1 = curEl.Ref1
                        .Feat2 = curEl.Ref2

                        .Axis = AXIS.AXZAXIS
                        .ParallelPerpendicular = ENUM_DIM_PERP_PARALLEL.PAXPARALLEL

                        .Nominal = curEl.ZVal
                        .Minus = curEl.ZTolLo
                        .Plus = curEl.ZTolUp

                    End With
                    cmd.ReDraw()
                End If

                ' This test is independent of the axis blocks, so "EXYZ" writes three axis
                ' dimensions followed by the curve dimension, which uses the D fields.
                If curEl.Erule.StartsWith("E"c) Then
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(OBTYPE.obDIMMEASCURVE)
                    cmd.Marked = True

                    cmd.ShowIDOnCad = False

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (curEl.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand
                        .Feat1 = curEl.Ref1
                        .Feat2 = curEl.Ref2


                        .Nominal = curEl.DVal
                        .Minus = curEl.DTolLo
                        .Plus = curEl.DTolUp

                    End With
                    cmd.ReDraw()
                End If


            Catch ex As Exception
                GenericExeptionMessage(ex, "subSchreibeFunktionsMass")
            End Try


        End Sub

        ''' <summary>
        ''' Writes one comment command holding the non-empty texts among T1, T2 and T3, packed onto
        ''' consecutive lines. If all three are empty, nothing is added and cmd stays as it was.
        ''' </summary>
        Public Sub SchreibeKommentareZeile(curEl As PMPFeature, bDualArm As Boolean)
            Try


                If (curEl.T1 <> "" Or curEl.T2 <> "" Or curEl.T3 <> "") Then


                    cmds.InsertionPointAfter(cmd)

                    cmd = cmds.Add(OBTYPE.obCOMMENT)

                    'bWriteToSlave in Excel Parameter
                    cmd.SetMasterArm()
                    If (curEl.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If
                    Dim pcdcom As PCDLRN.Comment = cmd.CommentCommand
                    pcdcom.CommentType = ENUM_PCD_COMMENT_TYPES.PCT_COMMENT_NORMAL

                    Dim i As Integer = 1
                    If curEl.T1 <> "" Then
                        pcdcom.SetLine(i, curEl.T1)
                        i = i + 1
                    End If

                    If curEl.T2 <> "" Then
                        pcdcom.SetLine(i, curEl.T2)
                        i = i + 1
                    End If


                    If curEl.T3 <> "" Then
                        pcdcom.SetLine(i, curEl.T3)
                        i = i + 1
                    End If


                    cmd.Marked = True

                    cmd.ReDraw()
                End If

            Catch ex As Exception
                GenericExeptionMessage(ex, "SchreibeKommentareZeile")
            End Try


        End Sub

#End Region 'PMP


#Region "MP"

        ''' <summary>
        ''' Writes the tolerance rows that belong to a feature. It starts with a tolerance dimension
        ''' header whose ID is stored back into Elpmp.PCD_DimensionID, then adds location rows per
        ''' axis, a type-dependent distance or angularity row, a symmetry row and, optionally,
        ''' true-position rows. When ERuleJaNein is set, the letters of ERule decide which rows
        ''' appear; otherwise the X, Y, Z and type rows are all written.
        ''' </summary>
        Public Sub SchreibeZugehörendesQualitätskriterium(ByRef Elpmp As PMPFeature, bDualArm As Boolean,
                                                Optional bWriteAfterIterativeAlignment As Boolean = False)


            Try

                If Elpmp Is Nothing Then
                    System.Windows.MessageBox.Show("Elpmp Is Nothing")
                End If

                If Elpmp.ERule <> "NONE" Then

                End If

                cmds.InsertionPointAfter(cmd)
                ' Only this header row is placed after cmd through InsertionPointAfter; the rows
                ' below are added with cmds.Add without moving the insertion point again.
                cmd = cmds.Add(OBTYPE.obDIMTOLERANCE)


                cmd.SetMasterArm()
                'bWriteToSlave in Excel Parameter
                If (Elpmp.YVal > 0.0 And bDualArm) Then
                    cmd.SetSlaveArm()
                End If

                If cmd Is Nothing Then
                    System.Windows.MessageBox.Show("Cmd Is Nothing")
                End If

                With cmd.DimensionCommand

                    Dim str_ID_Option1 As String = ResourceWriteToPCD.Displayname_MerkmalID_Option1
                    Dim str_ID_Option2 As String = ResourceWriteToPCD.Displayname_MerkmalID_Option2
                    Dim str_MerkmalID As String = myVALVIVIAPlanProperties.Merkmalname

                    ' Option1 keeps the ID PC-DMIS assigned. Option2 rebuilds the ID from the
                    ' non-digit characters of that ID plus "_" and the element ID, so "LOC12" with
                    ' element "P7" becomes "LOC_P7". Any other name leaves the ID unchanged.
                    Select Case str_MerkmalID
                        Case str_ID_Option1

                            'Diese Option verwendet die Nummer der Merkmalsdefinition
                        Case str_ID_Option2
                            Dim str_NumberOnly As String = ""
                            For Each c As Char In .Id
                                If Char.IsDigit(c) = False Then
                                    str_NumberOnly = str_NumberOnly & c
                                End If
                            Next
                            .Id = str_NumberOnly + "_" + Elpmp.ID
                        Case Else

                    End Select

                    ' The ID is stored after the rename, so the element records the ID that ends
                    ' up in the program.
                    Elpmp.PCD_DimensionID = .Id




                    ' Feat1 defaults to the element ID. Only on a normal pass with AlnInfo present
                    ' is the "HF_" feature used and the alignment-variables toggle set, so "P7"
                    ' becomes "HF_P7".
                    .Feat1 = Elpmp.ID
                    If bWriteAfterIterativeAlignment = False Then
                        If Elpmp.AlnInfo IsNot Nothing Then
                            .Feat1 = "HF_" + Elpmp.ID
                            cmd.SetToggleString(4, ENUM_FIELD_TYPES.FTAO_PCD_ALIGNMENT_VARIABLES_USED, 0)
                        End If
                    End If



                    ' ERule "NONE" also sets the alignment-variables toggle, whether or not the
                    ' branch above did.
                    If Elpmp.ERule = "NONE" Then
                        cmd.SetToggleString(4, ENUM_FIELD_TYPES.FTAO_PCD_ALIGNMENT_VARIABLES_USED, 0)
                    End If

                End With

                cmd.Marked = True


                Dim Eruleaufbau1 As String = ""
                Dim Eruleaufbau2 As String = ""
                Dim Eruleaufbau3 As String = ""
                Dim Eruleaufbau4 As String = ""

                ' Characters 0 to 3 of Erule select the rows: 0 is the type letter, 1 is X, 2 is Y
                ' and 3 is Z. An Erule shorter than four characters throws here, and the catch
                ' ends the method after the header row. Without ERuleJaNein, the type letter
                ' defaults to P and the axis letters stay empty, but the Or tests below still
                ' write all axes.
                If myVALVIVIAPlanProperties.ERuleJaNein Then

                    Eruleaufbau4 = Elpmp.Erule.Chars(0) 'P,A,D,...
                    Eruleaufbau1 = Elpmp.Erule.Chars(1) 'X,NX
                    Eruleaufbau2 = Elpmp.Erule.Chars(2) 'Y,NY
                    Eruleaufbau3 = Elpmp.Erule.Chars(3) 'Z,NZ
                Else

                    Eruleaufbau4 = "P"
                End If

                ' After iterative alignment, types 648, 650, 651 and 654 get "_", so they match
                ' neither P nor D. Their distance rows are then written only when ERuleJaNein is
                ' off, and their true-position rows are never written.
                If bWriteAfterIterativeAlignment = True Then
                    Select Case Elpmp.PCDFeaturetyp
                        Case 648, 650, 651, 654
                            Eruleaufbau4 = "_"
                    End Select
                End If

                ' With ERuleJaNein on, "PXYZ" writes X, Y and Z rows, and "P_Y_" writes only the Y
                ' row. Location rows set only the tolerance fields.
                If Eruleaufbau1 = "X" Or myVALVIVIAPlanProperties.ERuleJaNein = False Then
                    cmd = cmds.Add(OBTYPE.obDIMLOCATIONX)

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If



                    With cmd.DimensionCommand

                        .Plus = Elpmp.XTolUp
                        .Minus = Elpmp.XTolLo

                    End With

                    cmd.Marked = True

                End If


                If Eruleaufbau2 = "Y" Or myVALVIVIAPlanProperties.ERuleJaNein = False Then
                    cmd = cmds.Add(OBTYPE.obDIMLOCATIONY)

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand

                        .Plus = Elpmp.YTolUp
                        .Minus = Elpmp.YTolLo

                    End With

                    cmd.Marked = True

                End If


                If Eruleaufbau3 = "Z" Or myVALVIVIAPlanProperties.ERuleJaNein = False Then
                    cmd = cmds.Add(OBTYPE.obDIMLOCATIONZ)

                    cmd.SetMasterArm()
                    'bWriteToSlave in Excel Parameter
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand

                        .Plus = Elpmp.ZTolUp
                        .Minus = Elpmp.ZTolLo

                    End With

                    cmd.Marked = True

                End If


                ' The row type follows PCDFeaturetyp. Values 641 and 642 get an angularity row
                ' when the type letter is P, 648 gets a distance row on D, and 650 and 651 get a
                ' distance row and a point-distance row on D, all with the D tolerances. Any other
                ' value adds no row here.
                Select Case Elpmp.PCDFeaturetyp
                    Case 641, 642

                        If (Eruleaufbau4 = "P" Or myVALVIVIAPlanProperties.ERuleJaNein = False) Then

                            cmd = cmds.Add(OBTYPE.obDIMANGULARITY)
                            cmd.SetMasterArm()
                            'bWriteToSlave in Excel Parameter
                            If (Elpmp.YVal > 0.0 And bDualArm) Then
                                cmd.SetSlaveArm()
                            End If

                            With cmd.DimensionCommand

                                .Plus = Elpmp.DTolUp
                                .Minus = Elpmp.DTolLo

                            End With

                            cmd.Marked = True
                        End If


                    Case 648
                        If (Eruleaufbau4 = "D" Or myVALVIVIAPlanProperties.ERuleJaNein = False) Then


                            cmd = cmds.Add(OBTYPE.obDIMAXDISTANCE)
                            cmd.SetMasterArm()

                            'bWriteToSlave in Excel Parameter
                            If (Elpmp.YVal > 0.0 And bDualArm) Then
                                cmd.SetSlaveArm()
                            End If

                            With cmd.DimensionCommand

                                .Plus = Elpmp.DTolUp
                                .Minus = Elpmp.DTolLo

                            End With

                            cmd.Marked = True

                        End If


                    Case 650, 651
                        If (Eruleaufbau4 = "D" Or myVALVIVIAPlanProperties.ERuleJaNein = False) Then


                            cmd = cmds.Add(OBTYPE.obDIMAXDISTANCE)
                            cmd.SetMasterArm()

                            With cmd.DimensionCommand
                                If (Elpmp.YVal > 0.0 And bDualArm) Then
                                    cmd.SetSlaveArm()
                                End If

                                .Plus = Elpmp.DTolUp
                                .Minus = Elpmp.DTolLo
                            End With

                            cmd.Marked = True


                            cmd = cmds.Add(OBTYPE.obDIMPOINTDIS)
                            cmd.SetMasterArm()
                            If (Elpmp.YVal > 0.0 And bDualArm) Then
                                cmd.SetSlaveArm()
                            End If


                            With cmd.DimensionCommand
                                .Plus = Elpmp.DTolUp
                                .Minus = Elpmp.DTolLo
                            End With

                            cmd.Marked = True


                        End If

                End Select


                ' The symmetry row is appended unconditionally, for every feature type and ERule.
                cmd = cmds.Add(OBTYPE.obDIMSYMMETRY)
                cmd.SetMasterArm()
                If (Elpmp.YVal > 0.0 And bDualArm) Then
                    cmd.SetSlaveArm()
                End If

                cmd.Marked = True
                cmd.ReDraw()


                ' True position needs type letter P and PositionJaNein. Its rows are the position
                ' header, the tolerance value with PTol as the plus limit and no modifier, and the
                ' dx/dy row.
                If Eruleaufbau4 = "P" And myVALVIVIAPlanProperties.PositionJaNein = True Then

                    cmd = cmds.Add(OBTYPE.obDIMTRUEPOSITION)
                    cmd.SetMasterArm()
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand


                        ' Option2 names the position dimension "POS_" plus the element ID, for
                        ' example "POS_P7"; Option1 and any other name keep the default ID.
                        Select Case myVALVIVIAPlanProperties.Merkmalname

                            Case ResourceWriteToPCD.Displayname_MerkmalID_Option1

                            Case ResourceWriteToPCD.Displayname_MerkmalID_Option2

                                .Id = "POS_" & Elpmp.ID
                        End Select

                        .Feat1 = Elpmp.ID

                    End With

                    cmd.Marked = True


                    cmd = cmds.Add(OBTYPE.obTPVALUE)

                    cmd.SetMasterArm()
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    With cmd.DimensionCommand

                        .TruePositionModifier = ENUM_DIM_TP_MODIFIER.TMODNOCHANGE 'None
                        .Plus = Elpmp.PTol
                    End With
                    cmd.Marked = True

                    cmd = cmds.Add(OBTYPE.obTPDXDY)
                    cmd.SetMasterArm()
                    If (Elpmp.YVal > 0.0 And bDualArm) Then
                        cmd.SetSlaveArm()
                    End If

                    cmd.Marked = True


                    cmd.ReDraw()



                End If


            Catch ex As Exception
                GenericExeptionMessage(ex, "SchreibeZugehörendesQualitätskriterium")
            End Try

        End Sub

#End Region 'MP


    End Class


End Namespace
