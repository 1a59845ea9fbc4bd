' Computes a probe shank direction for edge operations and writes auto-feature and move commands
' into a PCDLRN part program. Get_TheTipShankVectorForTheOPR picks the operation's reference
' feature, checks its measurement strategy, and combines the I/J/K vectors of role-named features
' found by FindFeatureInOPRFromRoleName. The writer methods share the class fields cmds and cmd:
' each new command becomes cmd, and the feature writers insert it after the previous cmd, so
' successive calls build the program in order. Once a feature command is set up, the Update
' methods fill its theoretical, target and measured positions and vectors. Errors are caught in
' each method and shown through a message box or GenericExeptionMessage instead of being rethrown.
Imports System.Globalization
Imports System.Windows

Imports Common.Math
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP

Imports PCDLRN

Imports Schreibe_DMISLikeToPP

Namespace WriteFeaturesToPP
    Partial Public Class ClsWriteFeaturesToPP


#Region "PCDLRN.Commands..."


#End Region


#Region "Get_TheTipShankVectorForTheOPR"

        ''' <summary>
        ''' Returns a normalized shank direction only for VWG_EDGE operations whose strategy is
        ''' handled below. For DIST/SYM, the OPTIONAL company, other operation types, unhandled
        ''' strategies, missing role features or any caught error it returns Nothing, so callers
        ''' must test for Nothing.
        ''' </summary>
        Public Shared Function Get_TheTipShankVectorForTheOPR(curOPR As CSV_OPR) As WAI.Vektor3

            Try

                ' 06.04.2022 Optional entsprechend Firma
                If curOPR.CSVFeature.CSVSettings.Firma = CommonEnumerations.ENUM_COMPANIES.OPTIONAL Then
                    ' With the OPTIONAL company setting no shank vector is computed at all.
                    Return Nothing
                End If

                Dim cFormFeatFirstTip As ClsCSVFeature = Nothing
                Dim tmpOprPair As oPair
                Select Case curOPR.OperationType
                    Case "VWG_EDGE"
                        ' Falls back to the last pair when no VWG_FORM_PT1 role is present. With
                        ' an empty Pairs list the index is -1, Item throws, and the catch block
                        ' reports it and returns Nothing.
                        Dim myFirstFormPTIndex = curOPR.Pairs.Count - 1
                        For Each tmpOprPair In curOPR.Pairs
                            If tmpOprPair.RoleName = "VWG_FORM_PT1" Then
                                myFirstFormPTIndex = curOPR.Pairs.IndexOf(tmpOprPair)

                                Exit For
                            End If
                        Next
                        cFormFeatFirstTip = curOPR.Pairs.Item(myFirstFormPTIndex).CSVFeature

                    ' DIST and SYM operations need no shank vector; Exit Function returns Nothing
                    ' before any MST lookup.
                    Case "DIST", "SYM"    ' 06.04.2022
                        ' nix zu tun
                        Exit Function

                    Case Else
                        ' For every other operation type the reference feature is looked up among
                        ' all CSV features by the operation's own name.
                        cFormFeatFirstTip = m_AllCSVFeatures.FindCSVFeatureByName(curOPR.Name)
                End Select

                ' SMART oder STANDARD?
                Dim cMst As oCSV_MST = Nothing
                ' A feature that was not found and a feature without an MST both lead to the
                ' exception below.
                If Not cFormFeatFirstTip Is Nothing Then
                    cMst = cFormFeatFirstTip.MST
                End If
                If cMst Is Nothing Then
                    ' The throw is caught by this method's own handler, so the user sees this text
                    ' in a warning box and the function returns Nothing.
                    Throw New Exception("Can't find MST for " & curOPR.Name)
                End If

                ' Only VWG_EDGE has a branch here; any other operation type that passed the MST
                ' check falls through and returns Nothing.
                Select Case curOPR.OperationType
                    Case "VWG_EDGE"
                        Select Case cMst.StrategyName
                            Case "VWG_BA"
                                ' Schaft kippen, aber parallel zur Anschraaglinie
                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)
                                Dim FormFeatsZiehPunkt2 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT2", curOPR)

                                ' Both form points must exist, otherwise no vector is produced.
                                If FormFeatsZiehPunkt1 Is Nothing OrElse FormFeatsZiehPunkt2 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vMassVectorBezug1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)
                                Dim vMassVectorBezug2 As New WAI.Vektor3(FormFeatsZiehPunkt2.I, FormFeatsZiehPunkt2.J, FormFeatsZiehPunkt2.K)

                                ' Uses the I/J/K vectors of the two form points, not their
                                ' positions. Adding two unit vectors and normalizing gives the
                                ' bisecting direction, e.g. (1,0,0) and (0,1,0) sum to (1,1,0),
                                ' which normalizes to about (0.7071, 0.7071, 0).
                                Return (vMassVectorBezug1 + vMassVectorBezug2).Normalize()

                            Case "VWG_BF"
                                ' Schaft im Formpunkt, parallel zur Bauteilfläche, also, senkrecht zum Tng Vector

                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)
                                Dim FormFeatsZiehPunkt2 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_TNG_PT", curOPR)

                                If FormFeatsZiehPunkt1 Is Nothing OrElse FormFeatsZiehPunkt2 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vMassVectorBezug1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)
                                Dim vMassVectorBezug2 As New WAI.Vektor3(FormFeatsZiehPunkt2.I, FormFeatsZiehPunkt2.J, FormFeatsZiehPunkt2.K)

                                ' VWG_TNG_PT must be found for this branch to return anything, but
                                ' the result is the VWG_FORM_PT1 vector alone, normalized.
                                Return vMassVectorBezug1.Normalize

                            Case "VWG_BK"
                                ' Schaft kippen, aber parallel zur Anschraaglinie

                                Dim PreFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_PRE_PROBING_PT1", curOPR)
                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)

                                If PreFeatsZiehPunkt1 Is Nothing OrElse FormFeatsZiehPunkt1 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vprePP1 As New WAI.Vektor3(PreFeatsZiehPunkt1.I, PreFeatsZiehPunkt1.J, PreFeatsZiehPunkt1.K)
                                Dim vformPT1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)

                                ' Same bisecting sum as VWG_BA, but between the pre-probing
                                ' point's vector and the first form point's vector.
                                Return (vprePP1 + vformPT1).Normalize()

                            Case "VWG_BH"
                                ' Schaft kippen, aber parallel zur Anschraaglinie

                                Dim PreFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_PRE_PROBING_PT1", curOPR)
                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)

                                If PreFeatsZiehPunkt1 Is Nothing OrElse FormFeatsZiehPunkt1 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vprePP1 As New WAI.Vektor3(PreFeatsZiehPunkt1.I, PreFeatsZiehPunkt1.J, PreFeatsZiehPunkt1.K)
                                Dim vformPT1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)

                                ' Identical computation to VWG_BK.
                                Return (vprePP1 + vformPT1).Normalize()

                            ' These three strategies share the VWG_BA computation from both form
                            ' point vectors.
                            Case "VWG_BM", "VWG_BN", "VWG_BD"
                                ' Schaft kippen, aber parallel zur Anschraaglinie
                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)
                                Dim FormFeatsZiehPunkt2 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT2", curOPR)

                                If FormFeatsZiehPunkt1 Is Nothing OrElse FormFeatsZiehPunkt2 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vMassVectorBezug1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)
                                Dim vMassVectorBezug2 As New WAI.Vektor3(FormFeatsZiehPunkt2.I, FormFeatsZiehPunkt2.J, FormFeatsZiehPunkt2.K)

                                Return (vMassVectorBezug1 + vMassVectorBezug2).Normalize()

                            Case "VWG_BP"
                                ' Schaft kippen, aber parallel zur Anschraaglinie unter Berücksichtigung der M Punkte

                                Dim MidFeatsZiehPunkt As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_MID_PT", curOPR)
                                Dim FormFeatsZiehPunkt1 As ClsCSVFeature = FindFeatureInOPRFromRoleName("VWG_FORM_PT1", curOPR)

                                If MidFeatsZiehPunkt Is Nothing OrElse FormFeatsZiehPunkt1 Is Nothing Then
                                    Return Nothing
                                End If

                                Dim vMidPT As New WAI.Vektor3(MidFeatsZiehPunkt.I, MidFeatsZiehPunkt.J, MidFeatsZiehPunkt.K)
                                Dim vformPT1 As New WAI.Vektor3(FormFeatsZiehPunkt1.I, FormFeatsZiehPunkt1.J, FormFeatsZiehPunkt1.K)

                                ' Bisects the mid point's vector and the first form point's
                                ' vector, e.g. (0,0,1) and (1,0,0) give about (0.7071, 0, 0.7071).
                                Return (vMidPT + vformPT1).Normalize()

                            Case Else
                                ' Unknown strategies only inform the user; the function then ends
                                ' and returns Nothing.
                                MessageBox.Show("Not yet supported: " & cMst.StrategyName, "Get_TheTipShankVectorForTheOPR()", MessageBoxButton.OK, MessageBoxImage.Information)
                        End Select
                End Select

            Catch ex As Exception
                ' The caption joins the class and method names, giving "WriteFeaturesToPP -
                ' Get_TheTipShankVectorForTheOPR"; after the box closes the function returns
                ' Nothing.
                MessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "WriteFeaturesToPP", "Get_TheTipShankVectorForTheOPR"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Returns the CSV feature of the first pair whose RoleName equals sRoleName, or Nothing
        ''' when no pair matches or an error is caught and reported.
        ''' </summary>
        Public Shared Function FindFeatureInOPRFromRoleName(sRoleName As String,
                                                            curOPR As CSV_OPR) As ClsCSVFeature

            Try

                Dim formFeatureIndex = -1
                For Each tmpOprPair As oPair In curOPR.Pairs
                    If tmpOprPair.RoleName = sRoleName Then
                        formFeatureIndex = curOPR.Pairs.IndexOf(tmpOprPair)
                        Exit For
                    End If
                Next
                ' -1 stays only when the loop found no matching role.
                If formFeatureIndex = -1 Then Return Nothing
                Return curOPR.Pairs.Item(formFeatureIndex).CSVFeature

            Catch ex As Exception
                MessageBox.Show(ex.Message, "FindFeatureInOPRFromRoleName", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

#End Region


#Region "Schreiben / Updaten..."

        ''' <summary>
        ''' Creates a feature command for a CSV feature after the current cmd, configures arm, ID
        ''' and DCC settings, then fills parameters and coordinates. sRMEASID, when given, goes into
        ''' the three inspect ID fields.
        ''' </summary>
        Private Sub SchreibeAutoElementKoordinatenUndVektorFürCSVFeature(curCSVFeature As ClsCSVFeature,
                                                                        Optional ByRef sRMEASID As String = Nothing)

            Try

                Dim bIstNeuesProgramm = m_IsXMLFileAskedFor

                ' The new command is placed after the current cmd and then replaces it in the
                ' shared field, so the next writer appends after this one.
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add((curCSVFeature.PCDFeatureType), True)

                ' Arm zuweisen
                Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)

                cmd.Marked = True
                cmd.ID = curCSVFeature.CSVFeatureName
                cmd.ShowIDOnCad = False
                cmd.SetMasterArm()

                ' Without an sRMEASID the inspect ID fields are left as the new command has them.
                If Not sRMEASID Is Nothing Then
                    cmd.PutText(sRMEASID, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_PROBE_ID)
                    cmd.PutText(sRMEASID, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_PLAN_ID)
                    cmd.PutText(sRMEASID, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_RUN_ID)
                End If

                ' Type-specific IPD defaults and the thickness settings apply only to DCC
                ' features. Gap, plane and cylinder get no defaults, but like every DCC feature
                ' they still receive the thickness settings below.
                If cmd.IsDCCFeature Then

                    Dim myFeatCmd As PCDLRN.FeatCmd = cmd.FeatureCommand

                    ' Normal Feature ohne Kontur
                    Select Case curCSVFeature.PCDFeatureType

                        Case PCDLRN.OBTYPE.object_circle
                            Auto_CircleMitIPDDefaultsFüllen()

                        Case PCDLRN.OBTYPE.object_longholeDCC,
                             PCDLRN.OBTYPE.object_longhole
                            Auto_RoundslotMitIPDDefaultsFüllen()

                        Case PCDLRN.OBTYPE.object_polygonDCC
                            Auto_PolygonMitIPDDefaultsFüllen()

                        Case PCDLRN.OBTYPE.object_surface
                            Auto_Surface_FeatureMitIPDDefaultsFüllen()

                        Case PCDLRN.OBTYPE.object_sphere
                            Auto_SphereMitIPDDefaultsFüllen()

                        Case PCDLRN.OBTYPE.object_gap

                        Case PCDLRN.OBTYPE.object_plane

                        Case PCDLRN.OBTYPE.object_cylinder

                    End Select

                    ' Sets the fit-test thickness toggle to index 2 and the feature thickness to
                    ' zero, after the type defaults have been filled.
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_DCC_FIT_TEST_THICKNESS_TYPE)
                    myFeatCmd.Thickness = 0

                End If

                ' 01.04.2022
                SchreibeAutoElement_ParameterFürCSVFeature(curCSVFeature)

                ' Runs after the type defaults and parameters, so the CSV position and vectors are
                ' the last values written into the command.
                UpdateAutoElementKoordinatenUndVektorFürCSVFeature(curCSVFeature, cmd)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "SchreibeAutoElementKoordinatenUndVektorFürCSVElement", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Writes a feature command for a PMPFeature. A positive YVal together with bDualArm also
        ''' assigns the slave arm, and main locating reference points get the prefix HF_, so ID P1
        ''' becomes HF_P1.
        ''' </summary>
        Public Sub SchreibeAutoElementKoordinatenUndVektor( _
                                                    ByVal curEl As PMPFeature,
                                                    ByVal bDualArm As Boolean)

            Try

                Dim myPointData As PCDLRN.PointData = CreateObject("PCDLRN.PointData")

                ' As in the CSV writer, the new command goes after the current cmd and becomes the
                ' shared cmd.
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(curEl.PCDFeaturetyp, True)
                cmd.Marked = True
                cmd.ID = curEl.ID
                cmd.ShowIDOnCad = False
                cmd.SetMasterArm()
                ' The slave arm is set only when YVal > 0 and dual-arm mode is on; YVal = 0 or a
                ' negative YVal keeps only the master arm.
                If curEl.YVal > 0 And bDualArm Then cmd.SetSlaveArm()

                ' Hauptanschlagsbezugspunkte kennzeichnen
                If Not curEl.AlnInfo Is Nothing AndAlso curEl.AlnInfo.IsHauptaufnahmepunkt Then
                    cmd.ID = "HF_" & curEl.ID
                End If

                ' Receives the shared cmd, which at this point is the command just added.
                UpdateAutoElementKoordinatenUndVektor(curEl, cmd)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "SchreibeAutoElementKoordinatenUndVektor", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Writes a feature command through SchreibeAutoElementKoordinatenUndVektor, then
        ''' optionally prefixes its ID with HFString and stores sRMEAS in the probe, plan and run
        ''' inspect ID fields.
        ''' </summary>
        Public Sub SchreibeAutoElementKoordinatenUndVektorRMEAS(ByVal curEl As PMPFeature,
                                                                ByVal sRMEAS As String,
                                                                ByVal bDualArm As Boolean,
                                                                Optional ByVal HFString As String = Nothing)

            Try

                Dim prevCmd As PCDLRN.Command = cmd
                SchreibeAutoElementKoordinatenUndVektor(curEl, bDualArm)
                ' If cmd still refers to the same object, the inner writer added no command
                ' because its Add failed and its error was already reported. Exiting here keeps
                ' the inspect IDs off the previous command.
                If cmd Is prevCmd Then Exit Sub

                ' HF_ String ggf. vor Namen setzen
                If Not HFString Is Nothing Then
                    ' The prefix goes before any ID already set, including an HF_ prefix: HFString
                    ' "X_" with ID "HF_P1" gives "X_HF_P1".
                    cmd.ID = HFString & cmd.ID
                End If

                ' The same sRMEAS value fills all three inspect ID fields.
                cmd.PutText(sRMEAS, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_PROBE_ID)
                cmd.PutText(sRMEAS, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_PLAN_ID)
                cmd.PutText(sRMEAS, PCDLRN.ENUM_FIELD_TYPES._EX_FIELD_INSPECT_RUN_ID)

            Catch ex As Exception
                GenericExeptionMessage(ex, "SchreibeAutoElementKoordinatenUndVektor")
            End Try

        End Sub

        ''' <summary>
        ''' Adds a move-to command at the given theoretical X/Y/Z for the given arm. Unlike the
        ''' feature writers it does not call InsertionPointAfter first, and it replaces the shared
        ''' cmd, so a following feature writer inserts after this move.
        ''' </summary>
        Public Sub SchreibeMoveCommand( _
                                 ByVal X As Double,
                                 ByVal Y As Double,
                                 ByVal Z As Double, ByVal ArmAssignment As ENUM_ARMASSIGNMENT)

            Try

                cmd = cmds.Add(PCDLRN.OBTYPE.object_move_to, True)

                ' Arm zuweisen
                Sub_AssignArm(cmd, ArmAssignment, False)

                cmd.Marked = True
                ' ToString without a format provider uses the current culture, so the decimal
                ' separator follows that culture, e.g. 12.5 becomes "12,5" under a German culture.
                cmd.PutText(X.ToString, PCDLRN.ENUM_FIELD_TYPES.THEO_X)
                cmd.PutText(Y.ToString, PCDLRN.ENUM_FIELD_TYPES.THEO_Y)
                cmd.PutText(Z.ToString, PCDLRN.ENUM_FIELD_TYPES.THEO_Z)
                cmd.ReDraw()

            Catch ex As Exception
                GenericExeptionMessage(ex, "SchreibeMoveCommand")
            End Try

        End Sub

        ''' <summary>
        ''' Writes the CSV feature's position and vectors into curCmd. It works on a command just
        ''' created as well as on one that already exists.
        ''' </summary>
        Public Sub UpdateAutoElementKoordinatenUndVektorFürCSVFeature(curCSVFeature As ClsCSVFeature,
                                                                      curCmd As PCDLRN.Command)

            Try

                If curCmd.IsDCCFeature Then

                    Dim myPointData As PCDLRN.PointData = CreateObject("PCDLRN.PointData")
                    Dim myFeatCmd As PCDLRN.FeatCmd = curCmd.FeatureCommand

                    ' The vector type toggle is set to index 1 before any vector is written.
                    curCmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.VECTOR_TYPE)

                    Select Case curCSVFeature.PCDFeatureType

                        ' Edges take the feature vector from I/J/K and the surface vector from the
                        ' separate I1/J1/K1 components.
                        Case PCDLRN.OBTYPE.object_edge
                            myFeatCmd.PutVector(PCDLRN.FVECTOR_TYPES.FVECTOR_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, curCSVFeature.I, curCSVFeature.J, curCSVFeature.K)
                            myFeatCmd.PutVector(PCDLRN.FVECTOR_TYPES.FVECTOR_SURFACE_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, curCSVFeature.I1, curCSVFeature.J1, curCSVFeature.K1)

                        ' Every other DCC feature uses I/J/K as both its feature vector and its
                        ' punch vector.
                        Case Else
                            myFeatCmd.PutVector(PCDLRN.FVECTOR_TYPES.FVECTOR_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, curCSVFeature.I, curCSVFeature.J, curCSVFeature.K)
                            myFeatCmd.PutVector(PCDLRN.FVECTOR_TYPES.FVECTOR_PUNCH_VECTOR, PCDLRN.FDATA_DATASET.FDATA_THEO, curCSVFeature.I, curCSVFeature.J, curCSVFeature.K)

                    End Select

                End If

                ' Constructed features get I/J/K in the theoretical, target and measured vector
                ' fields alike, so all three agree.
                If curCmd.IsConstructedFeature Then
                    curCmd.PutText(curCSVFeature.I, PCDLRN.ENUM_FIELD_TYPES.THEO_I)
                    curCmd.PutText(curCSVFeature.J, PCDLRN.ENUM_FIELD_TYPES.THEO_J)
                    curCmd.PutText(curCSVFeature.K, PCDLRN.ENUM_FIELD_TYPES.THEO_K)
                    curCmd.PutText(curCSVFeature.I, PCDLRN.ENUM_FIELD_TYPES.TARG_I)
                    curCmd.PutText(curCSVFeature.J, PCDLRN.ENUM_FIELD_TYPES.TARG_J)
                    curCmd.PutText(curCSVFeature.K, PCDLRN.ENUM_FIELD_TYPES.TARG_K)
                    curCmd.PutText(curCSVFeature.I, PCDLRN.ENUM_FIELD_TYPES.MEAS_I)
                    curCmd.PutText(curCSVFeature.J, PCDLRN.ENUM_FIELD_TYPES.MEAS_J)
                    curCmd.PutText(curCSVFeature.K, PCDLRN.ENUM_FIELD_TYPES.MEAS_K)
                End If

                ' The position goes into the theoretical, measured and target fields for every
                ' command, whether DCC, constructed or neither.
                curCmd.PutText(curCSVFeature.X, PCDLRN.ENUM_FIELD_TYPES.THEO_X)
                curCmd.PutText(curCSVFeature.Y, PCDLRN.ENUM_FIELD_TYPES.THEO_Y)
                curCmd.PutText(curCSVFeature.Z, PCDLRN.ENUM_FIELD_TYPES.THEO_Z)
                curCmd.PutText(curCSVFeature.X, PCDLRN.ENUM_FIELD_TYPES.MEAS_X)
                curCmd.PutText(curCSVFeature.Y, PCDLRN.ENUM_FIELD_TYPES.MEAS_Y)
                curCmd.PutText(curCSVFeature.Z, PCDLRN.ENUM_FIELD_TYPES.MEAS_Z)
                curCmd.PutText(curCSVFeature.X, PCDLRN.ENUM_FIELD_TYPES.TARG_X)
                curCmd.PutText(curCSVFeature.Y, PCDLRN.ENUM_FIELD_TYPES.TARG_Y)
                curCmd.PutText(curCSVFeature.Z, PCDLRN.ENUM_FIELD_TYPES.TARG_Z)
                ' ReDraw is called on the shared cmd rather than on curCmd. They are the same
                ' object when this is called from either feature writer in this class.
                cmd.ReDraw()

            Catch ex As Exception
                GenericExeptionMessage(ex, "UpdateAutoElementKoordinatenUndVektorFürCSVFeature")
            End Try

        End Sub

#End Region


    End Class

End Namespace
