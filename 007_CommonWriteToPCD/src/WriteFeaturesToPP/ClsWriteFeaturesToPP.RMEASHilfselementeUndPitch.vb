' Builds measurement commands in a PCDLRN part program from parsed CSV features and operations
' (CSV_OPR), putting each new command right after a given command by moving the insertion point
' before every Add. The RMEAS helper builds a chain of four DMEAS points whose labels and I/J/K
' expressions point back to earlier points in the chain. The shared writers hand the actual
' feature, dimension and comment commands to ClsWritePCDCommandsFromOPR,
' ClsWritePCDCommandsFromCSVFeature and Schreibe_DMISLikeToPP. The counting functions total the
' features of marked sets and operations. The contour writer advances the shared
' i_CSVFeatureCurrent counter against i_CSVFeaturesThatWillBeWritten for the status bar. Each
' method catches its own exceptions and reports or shows them instead of passing them on.
#Region "Imports"

Imports System.ComponentModel
Imports System.Resources
Imports System.Windows.Media.Media3D
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.PositionCursor

Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR

Imports PCDLRN

#End Region ' Imports

Namespace WriteFeaturesToPP

    Partial Public Class ClsWriteFeaturesToPP

#Region "Fields"


#End Region ' Fields

        ''' <summary>
        ''' Inserts four DMEAS points after curCmd, in this order: H1 at curEl, H2 at nextEl, H3 at
        ''' curEl, H4 at nextEl. For IDs P7 and P8 this gives H1_P7, H2_P8, H3_P7 and H4_P8. It
        ''' returns H4, or Nothing on error. It uses the instance field cmds, which must be the
        ''' collection that holds curCmd.
        ''' </summary>
        Public Function SchreibeDieHilfsElementFürDieRMEASMessungen(curCmd As Command, curEl As PMPFeature, nextEl As PMPFeature, bDualArm As Boolean) As Command

            Dim c2 As Command
            Try
                ' The insertion point is moved before every Add so that the chain sits directly
                ' after curCmd in H1 to H4 order.
                cmds.InsertionPointAfter(curCmd)
                c2 = cmds.Add(OBTYPE.DMEAS, True)
                With c2
                    .Marked = True
                    .ID = "H1_" & curEl.ID
                    .ShowIDOnCad = False
                    .SetMasterArm()

                    ' Master arm is set first and overridden here. A positive Y target on a
                    ' dual-arm run moves the point to the slave arm.
                    If curEl.YVal > 0 And bDualArm = True Then .SetSlaveArm()
                    With .FeatureCommand
                        ' Sets the RMEAS toggle field to state 1; all four points do the same.
                        c2.SetToggleString(1, ENUM_FIELD_TYPES.field_Rmeas, 0)
                        .PutVector(FVECTOR_TYPES.vector_Feature, 100, curEl.XVec, curEl.YVec, curEl.ZVec)
                        .PutPoint(FPOINT_TYPES.point_Target, 100, curEl.XVal, curEl.YVal, curEl.ZVal)
                        ' Permanent hits and spacer of 3 are set only on H1 and H2; H3 and H4 keep
                        ' their defaults.
                        .PermHits = 3
                        .Spacer = 3
                    End With
                End With
                cmds.InsertionPointAfter(c2)

                c2 = cmds.Add(OBTYPE.DMEAS, True)
                With c2
                    .Marked = True
                    .ID = "H2_" & nextEl.ID
                    .ShowIDOnCad = False
                    .SetMasterArm()
                    ' The arm choice reads curEl.YVal, not nextEl.YVal, so all four points in the
                    ' chain land on the same arm.
                    If curEl.YVal > 0 And bDualArm = True Then .SetSlaveArm()
                    With .FeatureCommand
                        c2.SetToggleString(1, ENUM_FIELD_TYPES.field_Rmeas, 0)
                        .PutVector(FVECTOR_TYPES.vector_Feature, 100, nextEl.XVec, nextEl.YVec, nextEl.ZVec)
                        .PutPoint(FPOINT_TYPES.point_Target, 100, nextEl.XVal, nextEl.YVal, nextEl.ZVal)
                        .PermHits = 3
                        .Spacer = 3
                    End With
                    ' Each point after H1 names its predecessor in all three label fields. H2
                    ' refers to H1, H3 to H2 and H4 to H3.
                    .PutText("H1_" & curEl.ID, ENUM_FIELD_TYPES.field_Label, 0)
                    .PutText("H1_" & curEl.ID, ENUM_FIELD_TYPES.field_LabelHeading, 0)
                    .PutText("H1_" & curEl.ID, ENUM_FIELD_TYPES.field_LabelDetail, 0)
                    .ReDraw()
                End With
                cmds.InsertionPointAfter(c2)

                'Übertragung des Richtungsvektors VA
                c2 = cmds.Add(OBTYPE.DMEAS, True)
                With c2
                    .Marked = True
                    .ID = "H3_" & curEl.ID
                    .ShowIDOnCad = False
                    .SetMasterArm()
                    If curEl.YVal > 0 And bDualArm = True Then .SetSlaveArm()
                    With .FeatureCommand
                        c2.SetToggleString(1, ENUM_FIELD_TYPES.field_Rmeas, 0)
                        .PutVector(FVECTOR_TYPES.vector_Feature, 100, curEl.XVec, curEl.YVec, curEl.ZVec)
                        .PutPoint(FPOINT_TYPES.point_Target, 100, curEl.XVal, curEl.YVal, curEl.ZVal)
                    End With
                    .PutText("H2_" & nextEl.ID, ENUM_FIELD_TYPES.field_Label, 0)
                    .PutText("H2_" & nextEl.ID, ENUM_FIELD_TYPES.field_LabelHeading, 0)
                    .PutText("H2_" & nextEl.ID, ENUM_FIELD_TYPES.field_LabelDetail, 0)
                    .ReDraw()
                    ' The I/J/K fields become expressions that read H1's vector. H3 thus takes its
                    ' direction from H1 at run time instead of the nominal vector written just
                    ' above.
                    .SetExpression("H1_" & curEl.ID & ".I", ENUM_FIELD_TYPES.field_I, 0)
                    .SetExpression("H1_" & curEl.ID & ".J", ENUM_FIELD_TYPES.field_J, 0)
                    .SetExpression("H1_" & curEl.ID & ".K", ENUM_FIELD_TYPES.field_K, 0)
                End With
                cmds.InsertionPointAfter(c2)

                'Übertragung des Richtungsvektors VB
                c2 = cmds.Add(OBTYPE.DMEAS, True)
                With c2
                    .Marked = True
                    .ID = "H4_" & nextEl.ID
                    .ShowIDOnCad = False
                    .SetMasterArm()
                    If curEl.YVal > 0 And bDualArm = True Then .SetSlaveArm()
                    With .FeatureCommand
                        c2.SetToggleString(1, ENUM_FIELD_TYPES.field_Rmeas, 0)
                        .PutVector(FVECTOR_TYPES.vector_Feature, 100, nextEl.XVec, nextEl.YVec, nextEl.ZVec)
                        .PutPoint(FPOINT_TYPES.point_Target, 100, nextEl.XVal, nextEl.YVal, nextEl.ZVal)
                    End With
                    .PutText("H3_" & curEl.ID, ENUM_FIELD_TYPES.field_Label, 0)
                    .PutText("H3_" & curEl.ID, ENUM_FIELD_TYPES.field_LabelHeading, 0)
                    .PutText("H3_" & curEl.ID, ENUM_FIELD_TYPES.field_LabelDetail, 0)
                    .ReDraw()
                    ' H4 reads its direction from H2 in the same way, pairing H2 with H4 as H1 is
                    ' paired with H3.
                    .SetExpression("H2_" & nextEl.ID & ".I", ENUM_FIELD_TYPES.field_I, 0)
                    .SetExpression("H2_" & nextEl.ID & ".J", ENUM_FIELD_TYPES.field_J, 0)
                    .SetExpression("H2_" & nextEl.ID & ".K", ENUM_FIELD_TYPES.field_K, 0)
                End With

                ' Returning the last point lets the caller keep inserting after the whole chain.
                Return c2

            Catch ex As Exception
                ' Points added before the failure stay in the program; the caller gets Nothing.
                GenericExeptionMessage(ex, NameOf(SchreibeDieHilfsElementFürDieRMEASMessungen))
                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Returns 0 when the set has no marked features to write. Operations add the count from
        ''' CountAllFeaturesInOPR, and single features add 1 only when marked. A set with one
        ''' operation of 3 features, two marked features and one unmarked feature gives 3 + 2 = 5.
        ''' On error, the sum reached so far is returned.
        ''' </summary>
        Private Function CountAllFeaturesInSet(curSET As CSV_SET) As Integer
            CountAllFeaturesInSet = 0
            Try
                If HasSETMarkedFeaturesToWrite(curSET) Then
                    Dim eo
                    For Each eo In curSET.OperationsOrFeatures
                        ' Matching is done on the full type name string. Any other type, or a
                        ' renamed or moved class, falls to Continue For and adds nothing.
                        Select Case eo.GetType().FullName
                            Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                                Dim curOPR = TryCast(eo, CSV_OPR)
                                CountAllFeaturesInSet += CountAllFeaturesInOPR(curOPR)
                            Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"
                                Dim curCSVFeature = TryCast(eo, ClsCSVFeature)
                                If curCSVFeature.IsMarkedForWriteIt Then
                                    CountAllFeaturesInSet += 1
                                End If
                            Case Else
                                Continue For
                        End Select
                    Next
                End If

            Catch ex As Exception
                GenericExeptionMessage(ex, NameOf(CountAllFeaturesInSet))

            End Try

        End Function

        ''' <summary>
        ''' Counts per operation, not per marked feature: once HasOPRMarkedFeaturesToWrite holds,
        ''' the whole Pairs or Features count is used. A VWG_EDGE operation with 6 pairs counts 6;
        ''' any other type counts its Features.
        ''' </summary>
        Private Function CountAllFeaturesInOPR(curOPR As CSV_OPR) As Integer
            CountAllFeaturesInOPR = 0
            Try
                If HasOPRMarkedFeaturesToWrite(curOPR) Then
                    Select Case curOPR.OperationType
                        Case "VWG_EDGE"
                            ' When Pairs is Nothing the result stays 0.
                            If Not curOPR.Pairs Is Nothing AndAlso curOPR.Pairs.Count > -1 Then
                                CountAllFeaturesInOPR = curOPR.Pairs.Count
                            End If
                        Case Else
                            CountAllFeaturesInOPR = curOPR.Features.Count
                    End Select
                End If

            Catch ex As Exception
                GenericExeptionMessage(ex, NameOf(CountAllFeaturesInOPR))

            End Try

        End Function

        ''' <summary>
        ''' Writes the CSV feature of one contour pair as an auto vector DMEAS after cmd, followed
        ''' by its quality criterion with output type 2. sRmeas is ByRef and chains the points
        ''' together. An empty value becomes "&lt;Current Alignment&gt;". After writing, it holds
        ''' this feature's name, so the next call references this point. For example, the first call
        ''' uses the current alignment, then after writing K1 the next point uses K1.
        ''' </summary>
        Public Shared Sub SchreibeAutoSurfaceFeatureForVWContourPoint(ByRef cmd As Command, ByRef sRmeas As String,
                                                                      curPair As oPair, ArmAssignment As ENUM_ARMASSIGNMENT)

            Try
                Dim cmds As Commands = cmd.Parent
                cmds.InsertionPointAfter(cmd)
                ' Type and arm are stored on the CSV feature before the writers read them.
                curPair.CSVFeature.PCDFeatureType = OBTYPE.DMEAS
                curPair.CSVFeature.ArmAssignment = ArmAssignment

                If sRmeas = String.Empty Then sRmeas = "<Current Alignment>"

                Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature(curPair.CSVFeature, cmd, curPair.CSVFeature.X, curPair.CSVFeature.Y, curPair.CSVFeature.Z,
                                                                 curPair.CSVFeature.I, curPair.CSVFeature.J, curPair.CSVFeature.K, sRmeas, curPair.CSVFeature.CSVFeatureName)

                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curPair.CSVFeature, Nothing,
                                                                                           CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)
                sRmeas = curPair.CSVFeature.CSVFeatureName

                ' Re-anchors the insertion point at cmd after the writers ran, so the next insert
                ' follows them.
                cmds.InsertionPointAfter(cmd)

                ' Shared progress counter. The status bar text is "message name current message
                ' total" and is skipped when m_IsXMLFileAskedFor is set.
                i_CSVFeatureCurrent += 1
                If Not m_IsXMLFileAskedFor Then
                    cmd.Application.StatusBar = Global.Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgModFeatureSchreiben & " " & curPair.FeatureName _
                      & " " & CStr(i_CSVFeatureCurrent) & " " & Global.Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgModEinlesenVon _
                      & " " & CStr(i_CSVFeaturesThatWillBeWritten)
                End If

            Catch ex As Exception
                ' Errors are shown in a warning box and not rethrown, so a series of pairs carries
                ' on.
                System.Windows.MessageBox.Show(ex.Message, "SchreibeAutoSurfaceFeatureForVWContourPoint", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Picks a construction from the number of features in execution order. With 4, a
        ''' constructed plane gives strID2 and the fourth feature gives strID1. With 3, the third
        ''' feature gives strID1 and a midpoint gives strID2. With 2, the SYM and supported PAR
        ''' cases write their own commands and exit; otherwise the second feature gives strID1 and
        ''' the first gives strID2. The generic feature then follows, plus dimensions when enabled.
        ''' Any other count throws "Not yet supported" into the message box.
        ''' </summary>
        Public Shared Sub Schreibe_PitchPunkt(ByRef cmd As Command, curOPR As CSV_OPR)

            Try
                Dim curFeature As ClsCSVFeature = curOPR.CSVFeature
                ' Missing CSV feature is turned into an exception so the catch below shows it.
                If curFeature Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                Dim cmds As Commands = cmd.Parent

                Dim strID1, strID2, strSecondProfile As String : strID1 = String.Empty : strID2 = String.Empty : strSecondProfile = String.Empty
                Dim writeCmd As ClsWritePCDCommandsFromOPR = Nothing
                Dim FirmaX As ENUM_COMPANIES = curOPR.CSVFeature.Parent.CSVSettings.Firma

                Select Case curOPR.FeatureInExecutionOrder.Count
                    Case 4
                        cmds.Item(strID2)
                        writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                        strID2 = writeCmd.Schreibe_Pitch4ConstPlaneFeature(cmd).ID
                        ' For features A, B, C, D in execution order, strID1 is D's ID in the
                        ' program and strID2 is the ID of the new plane.
                        strID1 = curOPR.FeatureInExecutionOrder.Item(3).IDInAttachPP
                    Case 3
                        strID1 = curOPR.FeatureInExecutionOrder.Item(2).IDInAttachPP
                        cmds.Item(strID2)
                        writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                        strID2 = writeCmd.Schreibe_Pitch3MidPointFeature(cmd).ID
                    Case 2
                        writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)

                        Dim curFeatureWriter = New ClsWritePCDCommandsFromCSVFeature(curOPR.CSVFeature, m_AsyncWorker)
                        strID1 = curOPR.FeatureInExecutionOrder.Item(1).IDInAttachPP
                        strID2 = curOPR.FeatureInExecutionOrder.Item(0).IDInAttachPP

                        ' SYM applies when the name contains SYM or the operation type is SYM.
                        ' Dimensions are written only if the midpoint was created,
                        ' CreateDimensions is on and TG is set. The cursor is moved only outside
                        ' group writing. Exit Sub skips the Firma step below.
                        If curOPR.Name.Contains(("SYM")) OrElse (curOPR.OperationType = "SYM") Then
                            writeCmd.Schreibe_FeatureLabel(cmd)
                            writeCmd.Schreibe_Comment(cmd)
                            If writeCmd.Schreibe_MidPointFeature(cmd) IsNot Nothing AndAlso curFeature.CSVSettings.CreateDimensions AndAlso curFeature.TG IsNot Nothing Then
                                If Not curFeature.CSVSettings.IsWriteCSVGroup Then
                                    cmd = PositionCursor.BasedOnSettings(cmds, curFeature.CSVSettings, PositionCursor.ENUM_FOR.DIMENSION)
                                End If
                                cmd = curFeatureWriter.Schreibe_Tracefield(cmd)
                                cmd = curFeatureWriter.Schreibe_DimensionComment(cmd)
                                cmd = curFeatureWriter.Schreibe_Dimension(cmd)
                            End If
                            Exit Sub
                        ElseIf curOPR.Name.Contains("PAR") AndAlso VerifyIf.IsSupportedPARCase(curFeature.DirectionOfCheck) Then
                            writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                            writeCmd.Schreibe_RTDimensionsForPAR(cmd)
                            writeCmd.Schreibe_Comment(cmd)
                            writeCmd.Schreibe_GenericFeatureFromRTDimensionsForPAR(cmd)
                            writeCmd.Schreibe_Tracefield(cmd)
                            writeCmd.Schreibe_Dimension(cmd)
                            Exit Sub
                        End If
                    Case Else
                        Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)
                End Select
                ' Firma VA uses the VA variant and every other value uses the PIT variant. Both
                ' get strID2 first, then strID1 and 1.
                Select Case FirmaX
                    Case ENUM_COMPANIES.VA
                        writeCmd.Schreibe_Comment(cmd)
                        writeCmd.Schreibe_GenericFeatureForVA(cmd, strID2, strID1, 1)
                    Case ENUM_COMPANIES.IXVIVAN
                        writeCmd.Schreibe_Comment(cmd)
                        writeCmd.Schreibe_GenericFeatureForPIT(cmd, strID2, strID1, 1)
                    Case Else
                        writeCmd.Schreibe_Comment(cmd)
                        writeCmd.Schreibe_GenericFeatureForPIT(cmd, strID2, strID1, 1)
                End Select

                ' Trace field and dimension go at the cursor position PositionCursor gives for
                ' dimensions, and cmd is left there for the caller.
                If curFeature.CSVSettings.CreateDimensions Then
                    cmd = PositionCursor.BasedOnSettings(cmds, curFeature.CSVSettings, PositionCursor.ENUM_FOR.DIMENSION)
                    writeCmd.Schreibe_Tracefield(cmd)
                    writeCmd.Schreibe_Dimension(cmd)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Schreibe_PitchPunkt", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Writes label and feature set at the feature cursor position. Profile dimensions follow
        ''' at the dimension cursor position when CreateDimensions is on. cmd ends at whichever
        ''' position was used last.
        ''' </summary>
        Public Shared Sub Schreibe_FRMFeatureForIXVIVAN(ByRef cmd As Command, curOPR As CSV_OPR)

            Try
                Dim curFeature As ClsCSVFeature = curOPR.CSVFeature
                If curFeature Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                Dim cmds As Commands = cmd.Parent
                Dim writeCmd As ClsWritePCDCommandsFromOPR = Nothing
                writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)

                cmd = PositionCursor.BasedOnSettings(cmds, curFeature.CSVSettings, PositionCursor.ENUM_FOR.FEATURE)
                writeCmd.Schreibe_FeatureLabel(cmd)
                writeCmd.Schreibe_FeatureSet(cmd)
                ' Moves the insertion point back after cmd before the dimension step repositions.
                cmds.InsertionPointAfter(cmd)

                If curFeature.CSVSettings.CreateDimensions Then
                    cmd = PositionCursor.BasedOnSettings(cmds, curFeature.CSVSettings, PositionCursor.ENUM_FOR.DIMENSION)
                    writeCmd.Schreibe_ProfileDimensionsFürFRM(cmd)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Schreibe_FRMFeatureForIXVIVAN", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Writes distance dimensions only when exactly two features are in execution order; any
        ''' other count writes nothing and raises nothing. It writes label and comment at the
        ''' dimension cursor, then X_, Y_ and Z_ 2D distances along each axis and a 3D_ distance
        ''' from A to B.
        ''' </summary>
        Public Shared Sub Schreibe_DistanceDimensionIXVIVAN(ByRef cmd As Command, curOPR As CSV_OPR)

            Try
                Dim curFeature As ClsCSVFeature = curOPR.CSVFeature
                If curFeature Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")
                Dim cmds As Commands = cmd.Parent
                Dim writeCmd As ClsWritePCDCommandsFromOPR = Nothing

                If curOPR.FeatureInExecutionOrder.Count = 2 Then
                    writeCmd = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                    cmd = PositionCursor.BasedOnSettings(cmds, curFeature.CSVSettings, PositionCursor.ENUM_FOR.DIMENSION)
                    writeCmd.Schreibe_FeatureLabel(cmd)
                    writeCmd.Schreibe_Comment(cmd)

                    Dim strIDA As String = curOPR.FeatureInExecutionOrder.Item(0).IDInAttachPP
                    Dim strIDB As String = curOPR.FeatureInExecutionOrder.Item(1).IDInAttachPP
                    Schreibe_AbstandIXVIVAN(cmd, "X_", strIDA, strIDB, curFeature, "2D", "XAXIS")
                    Schreibe_AbstandIXVIVAN(cmd, "Y_", strIDA, strIDB, curFeature, "2D", "YAXIS")
                    Schreibe_AbstandIXVIVAN(cmd, "Z_", strIDA, strIDB, curFeature, "2D", "ZAXIS")
                    Schreibe_AbstandIXVIVAN(cmd, "3D_", strIDA, strIDB, curFeature, "3D", "NONE")

                    If curOPR.IsAbstandDeltaA Then
                        ' For delta A, a cast plane is built from the first feature and cmd now
                        ' points at it. With A named P1 the plane becomes CP_P1, and the DA_ 3D
                        ' distance is measured from this plane to B.
                        cmd = Schreibe_DMISLikeToPP.Schreibe_CONST_CAST_PLANE(cmd, curOPR.FeatureInExecutionOrder.Item(0), curOPR.FeatureInExecutionOrder.Item(0).ArmAssignment)
                        cmd.ID = "CP_" & strIDA
                        Schreibe_AbstandIXVIVAN(cmd, "DA_", cmd.ID, strIDB, curFeature, "3D", "NONE")
                    End If
                    ' Leaves the insertion point after the last written command so later writes
                    ' follow it.
                    cmds.InsertionPointAfter(cmd)
                End If

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "ClsWriteFeaturesToPP - Schreibe_DistanceDimensionIXVIVAN()", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub


    End Class ' ClsWriteFeaturesToPP

End Namespace
