' Checks whether the features of a measurement program carry a usable RPS alignment and, if so,
' marks which of them serve as level, rotate and origin; a second routine creates new commands for
' alignment features. FktCheckIfAlignmentIsValid splits the incoming features into an alignment
' list and a regular list. It parses each alignment token letter by letter into per-group axis
' flags and rejects the set when the counts are too low. It then hands per-axis counts to
' FindTheLevelRotateOriginFeatures, which writes IsLevel, IsRotate and IsOrigin onto the features
' and returns the chosen axis letters.
' RecallThePRSFeaturesAs_CONSTFeatures_AfterTheAlignmentWasExecuted works through the class's
' shared cmd and cmds fields, inserting each new command after the previous one.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Namespace WriteFeaturesToPP

    Partial Public Class ClsWriteFeaturesToPP

        ''' <summary>
        ''' Returns True only when all three count checks pass; every rejection appends a message to
        ''' sErrorString, and the first two also show a warning box. elPMPAlnFeatures and
        ''' elPMPRegularFeatures are only appended to, never cleared, so anything already in them
        ''' stays. sFAxis3, sHAxis2 and sHAxis1 receive the level, rotate and origin axis letters
        ''' and keep the caller's values when a gate fails first or no axis combination matches.
        ''' </summary>
        Public Function FktCheckIfAlignmentIsValid(ByRef sFAxis3 As String,
                                                   ByRef sHAxis2 As String,
                                                   ByRef sHAxis1 As String,
                                                   ByRef elPMPAlnFeatures As PMPFeatures,
                                                   ByRef elPMPRegularFeatures As PMPFeatures,
                                                   ByRef sErrorString As String,
                                                   ByRef allPMPFeatures As PMPFeatures) As Boolean

            ' Stays False unless the end of the Try block is reached, so an exception caught below
            ' also makes the method return False.
            Dim bReturnValue As Boolean = False

            Try

#Region "CHECK NOT ENOUGH LEVEL -- ROTATE -- ORIGIN"

                Dim elPMPFeature As New PMPFeature()
                Dim onePMPAlnInfo As PMPFeature

                ' Puts each feature into exactly one of the two output lists: the alignment list
                ' when one of its T1, T2, T3 texts starts with RPS and holds an H/F token, the
                ' regular list otherwise.
                For Each elPMPFeature In allPMPFeatures

                    Dim arrStr As String() = Array.Empty(Of String)
                    Dim isAlignmentFeature As Boolean = False
                    Dim alnString As String = ""

                    ' T1, T2 and T3 are checked in that order and each match overwrites alnString,
                    ' so when more than one text starts with RPS the later field wins. The Length
                    ' test keeps Substring(0, 3) from throwing on texts shorter than three
                    ' characters.
                    If Not elPMPFeature.T1 Is Nothing Then

                        If elPMPFeature.T1.Length >= 3 Then

                            If elPMPFeature.T1.Substring(0, 3) = "RPS" Then

                                alnString = elPMPFeature.T1
                                isAlignmentFeature = True

                            End If

                        End If

                    End If

                    If Not elPMPFeature.T2 Is Nothing Then

                        If elPMPFeature.T2.Length >= 3 Then

                            If elPMPFeature.T2.Substring(0, 3) = "RPS" Then

                                alnString = elPMPFeature.T2
                                isAlignmentFeature = True

                            End If

                        End If

                    End If

                    If Not elPMPFeature.T3 Is Nothing Then

                        If elPMPFeature.T3.Length >= 3 Then

                            If elPMPFeature.T3.Substring(0, 3) = "RPS" Then

                                alnString = elPMPFeature.T3
                                isAlignmentFeature = True

                            End If

                        End If

                    End If

                    If Not isAlignmentFeature Then

                        'Then add only the regular Feature
                        elPMPRegularFeatures.Add(elPMPFeature)

                    Else
                        'add the numeric alignment features

                        arrStr = alnString.Split(" "c)

                        ' A single-space split leaves empty entries for repeated spaces, e.g. "RPS
                        ' Hxy" gives {"RPS", "", "Hxy"}; CleanArray reduces that to {"RPS", "Hxy"}
                        ' before the token scan.
                        CleanArray(arrStr)

                        Dim digitPosInTheArray As Integer = 0

                        For l As Integer = 0 To arrStr.Length - 1

                            ' IndexOfAny returning 0 means the token's first character is F, f, H
                            ' or h. Only the first such token is taken: in "RPS Hxy Fz" only "Hxy"
                            ' is kept and "Fz" is never parsed, whereas a single token such as
                            ' "HxyFz" carries both groups.
                            If arrStr(l).IndexOfAny(New Char() {"F"c, "f"c, "H"c, "h"c}) = 0 Then

                                digitPosInTheArray = l

                                ' AlnString holds only the matched token, without the RPS prefix,
                                ' and is all that the parser below reads.
                                Dim tmpAlnInfo As New PMPAlnInfo With {.AlnString = arrStr(l)}

                                elPMPFeature.AlnInfo = tmpAlnInfo

                                onePMPAlnInfo = elPMPFeature
                                elPMPAlnFeatures.Add(onePMPAlnInfo)

                                Exit For

                            End If

                        Next

                        ' arrStr(0) always begins with "RPS", so a match can never sit at index 0;
                        ' zero therefore means no H/F token was found and the feature is kept as a
                        ' regular one instead.
                        If digitPosInTheArray <= 0 Then

                            elPMPRegularFeatures.Add(elPMPFeature)

                        End If

                    End If

                Next

                ' These counters are per letter group, not per axis: iCntXAxis counts axis letters
                ' after F, iCntYAxis after f, iCntZAxis after h, and iCnth after H. They add up
                ' over all alignment features, and a repeated letter is counted each time.
                Dim iCntXAxis As Integer = 0
                Dim iCntYAxis As Integer = 0
                Dim iCntZAxis As Integer = 0
                Dim iCnth As Integer = 0

                For Each onePMPAlnInfo In elPMPAlnFeatures

                    Dim o_H As New PMPAlnAxis
                    Dim o_F As New PMPAlnAxis

                    Dim o_smallH As New PMPAlnAxis
                    Dim o_smallF As New PMPAlnAxis

                    ' Reads the token one character at a time; the last group letter seen (H, F, h
                    ' or f) decides where each following x, y or z is booked. Digits and other
                    ' characters are ignored and do not end the current group. Example: "Hxy2Fz"
                    ' sets o_H.X and o_H.Y (iCnth +2), then o_F.Z (iCntXAxis +1).
                    Dim elChar As CharEnumerator = onePMPAlnInfo.AlnInfo.AlnString.GetEnumerator

                    Dim b_H_IsActive As Boolean = False
                    Dim b_F_IsActive As Boolean = False
                    Dim b_smallF_IsActive As Boolean = False
                    Dim b_smallH_IsActive As Boolean = False

                    While elChar.MoveNext

                        Select Case elChar.Current

                            Case "H"c

                                b_H_IsActive = True
                                b_F_IsActive = False
                                b_smallF_IsActive = False
                                b_smallH_IsActive = False

                                ' Both H and F set IsHauptaufnahmepunkt, while h and f only set
                                ' IsSmallh or IsSmallf. That flag later decides which features
                                ' feed the per-axis counts for FindTheLevelRotateOriginFeatures,
                                ' so features with only h or f are left out there.
                                onePMPAlnInfo.AlnInfo.IsHauptaufnahmepunkt = True

                            Case "F"c

                                b_H_IsActive = False
                                b_F_IsActive = True
                                b_smallF_IsActive = False
                                b_smallH_IsActive = False

                                onePMPAlnInfo.AlnInfo.IsHauptaufnahmepunkt = True

                            Case "h"c

                                b_H_IsActive = False
                                b_F_IsActive = False
                                b_smallF_IsActive = False
                                b_smallH_IsActive = True

                                onePMPAlnInfo.AlnInfo.IsSmallh = True

                            Case "f"c

                                b_H_IsActive = False
                                b_F_IsActive = False
                                b_smallF_IsActive = True
                                b_smallH_IsActive = False

                                onePMPAlnInfo.AlnInfo.IsSmallf = True

                            ' Each axis letter sets a Boolean flag and bumps a counter, so "Fxx"
                            ' leaves o_F.X True once but adds 2 to iCntXAxis.
                            Case "x"c

                                If b_H_IsActive Then
                                    iCnth += 1
                                    o_H.X = True
                                ElseIf b_F_IsActive Then
                                    iCntXAxis += 1
                                    o_F.X = True
                                ElseIf b_smallH_IsActive Then
                                    iCntZAxis += 1
                                    o_smallH.X = True
                                ElseIf b_smallF_IsActive Then
                                    iCntYAxis += 1
                                    o_smallF.X = True
                                End If

                            Case "y"c

                                If b_H_IsActive Then
                                    iCnth += 1
                                    o_H.Y = True
                                ElseIf b_F_IsActive Then
                                    iCntXAxis += 1
                                    o_F.Y = True
                                ElseIf b_smallH_IsActive Then
                                    iCntZAxis += 1
                                    o_smallH.Y = True
                                ElseIf b_smallF_IsActive Then
                                    iCntYAxis += 1
                                    o_smallF.Y = True
                                End If

                            Case "z"c

                                If b_H_IsActive Then
                                    iCnth += 1
                                    o_H.Z = True
                                ElseIf b_F_IsActive Then
                                    iCntXAxis += 1
                                    o_F.Z = True
                                ElseIf b_smallH_IsActive Then
                                    iCntZAxis += 1
                                    o_smallH.Z = True
                                ElseIf b_smallF_IsActive Then
                                    iCntYAxis += 1
                                    o_smallF.Z = True
                                End If

                        End Select

                    End While

                    ' Stores the per-group flags that the counting loop and
                    ' FindTheLevelRotateOriginFeatures read back later.
                    onePMPAlnInfo.AlnInfo.AlnFeature_H = o_H
                    onePMPAlnInfo.AlnInfo.AlnFeature_F = o_F
                    onePMPAlnInfo.AlnInfo.AdjustFeature_h = o_smallH
                    onePMPAlnInfo.AlnInfo.AdjustFeature_f = o_smallF

                Next

                Dim bIsValid As Boolean = True

                ' First gate: at least three axis letters must follow F across all alignment
                ' features; otherwise a warning is shown and the method returns False before any
                ' role is assigned.
                If iCntXAxis < 3 Then

                    Dim sErr = Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgNotEnoughLevelFeatures

                    MessageBox.Show(Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgNotEnoughLevelFeatures,
                                    My.Application.Info.ProductName,
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Warning)
                    ' The message is appended after a line break, so messages from earlier calls
                    ' that reuse sErrorString are kept.
                    sErrorString = sErrorString & vbNewLine & sErr
                    bIsValid = False
                    Return bIsValid

                End If

                ' Second gate: F and H axis letters together must reach six, e.g. 3 after F plus 3
                ' after H passes, 4 plus 1 fails. Letters after lowercase h and f count toward
                ' neither gate.
                If iCntXAxis + iCnth < 6 Then

                    Dim sErr = Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgNotEnoughHauptaufnahmepunkte

                    MessageBox.Show(sErr,
                                    My.Application.Info.ProductName,
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Warning)
                    sErrorString = sErrorString & vbNewLine & sErr
                    bIsValid = False
                    Return bIsValid

                End If

                '*****************************************************************
                ' for the FindTheLevelRotateOriginFeatures we need only the axis 
                ' but here we found that in this combination we need also the
                ' character
                ' for the functions SortOutTheNotToAlignFeatures and 
                ' SortOutTheAlignmentFeatures we need only the axis 
                ' so here the extra check for FindTheLevelRotateOriginFeatures 
                '*****************************************************************
                Dim iCounter_F_X As Integer = 0
                Dim iCounter_F_Y As Integer = 0
                Dim iCounter_F_Z As Integer = 0

                ' Counts, per axis, the IsHauptaufnahmepunkt features whose F or H flag is set on
                ' that axis; despite the F in the counter names, H flags are counted too. A
                ' feature with both F.X and H.X adds 2 to iCounter_F_X, while a repeated letter
                ' within one group adds only 1 because the flags are Booleans. These counts, not
                ' the letter counts above, are what FindTheLevelRotateOriginFeatures uses to pick
                ' roles.
                For Each onePMPAlnInfo In elPMPAlnFeatures

                    If onePMPAlnInfo.AlnInfo.IsHauptaufnahmepunkt Then

                        '*******************************************
                        ' counter for F which later have to be used
                        '*******************************************
                        If onePMPAlnInfo.AlnInfo.AlnFeature_F.X Then iCounter_F_X += 1
                        If onePMPAlnInfo.AlnInfo.AlnFeature_F.Y Then iCounter_F_Y += 1
                        If onePMPAlnInfo.AlnInfo.AlnFeature_F.Z Then iCounter_F_Z += 1

                        '*******************************************
                        ' counter for H which later have to be used
                        '*******************************************
                        If onePMPAlnInfo.AlnInfo.AlnFeature_H.X Then iCounter_F_X += 1
                        If onePMPAlnInfo.AlnInfo.AlnFeature_H.Y Then iCounter_F_Y += 1
                        If onePMPAlnInfo.AlnInfo.AlnFeature_H.Z Then iCounter_F_Z += 1

                    End If

                Next

                '****************************************************************
                ' GET the correct combination of Level, Rotate and Origin
                '****************************************************************
                FindTheLevelRotateOriginFeatures(elPMPAlnFeatures, iCounter_F_X, iCounter_F_Y, iCounter_F_Z, sFAxis3, sHAxis2, sHAxis1)
                '********************************************
                ' CHECK IF THERE IS AT LEAST ONE LEVEL OR
                ' ONE ROTATE AND ONE ORIGIN FEATURE
                '********************************************
                Dim iCntLevel As Integer = 0
                Dim iCntRotate As Integer = 0
                Dim iCntOrigin As Integer = 0

                ' FindTheLevelRotateOriginFeatures has now set IsLevel, IsRotate and IsOrigin; a
                ' feature can carry more than one of these flags and is then counted under each.
                For Each onePMPAlnInfo In elPMPAlnFeatures

                    '************************************************
                    ' SORT OUT THE REAL ALIGNMENT FEATURES ( F and H)
                    '************************************************
                    If onePMPAlnInfo.AlnInfo.IsLevel Then iCntLevel += 1
                    If onePMPAlnInfo.AlnInfo.IsRotate Then iCntRotate += 1
                    If onePMPAlnInfo.AlnInfo.IsOrigin Then iCntOrigin += 1

                Next

                ' Third gate: at least 3 level, 2 rotate and 1 origin features. Example: axis
                ' counts X=3, Y=2, Z=1 with all three X from F flags give Level 3, Rotate 2,
                ' Origin 1 and pass; if one of the three X came from H, only two features get
                ' IsLevel and the check fails.
                If iCntLevel < 3 Or iCntRotate < 2 Or iCntOrigin < 1 Then

                    Dim sErr = Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.msgErrorInAlignmentVerification_ERRORNotEnoughLevelRotateOriginFeatures

                    ' Unlike the two earlier gates this one shows no message box; the caller sees
                    ' the three counts only through sErrorString.
                    sErrorString = sErrorString & vbNewLine &
                                            sErr &
                                            vbNewLine &
                                            vbNewLine &
                                            "FindTheLevelRotateOriginFeatures" & vbNewLine &
                                            "Level  : " & iCntLevel & vbNewLine &
                                            "Rotate : " & iCntRotate & vbNewLine &
                                            "Origin : " & iCntOrigin & vbNewLine &
                                            vbNewLine

                    bIsValid = False

                    Return bIsValid

                End If

                bReturnValue = bIsValid

#End Region

            Catch ex As Exception

                ' Any exception is reported through GenericExeptionMessage and the method then
                ' returns False.
                GenericExeptionMessage(ex, "fktCheckIfAlignmentIsValid")

            End Try

            Return bReturnValue

        End Function

        ''' <summary>
        ''' Assigns roles from axis counts: an axis with 3 or more features becomes level, and
        ''' inside that case an axis with exactly 2 becomes rotate and the remaining axis origin.
        ''' Level is marked only on features whose F flag has the level axis, while rotate and
        ''' origin accept either F or H. The output strings change only inside a matching branch,
        ''' and no flag is ever reset to False.
        ''' </summary>
        Private Sub FindTheLevelRotateOriginFeatures(ByRef curAlnFeautes As PMPFeatures,
                                                     ByVal iCntXAxis As Integer,
                                                     ByVal iCntYAxis As Integer,
                                                     ByVal iCntZAxis As Integer,
                                                     ByRef sLevelAxis As String, ByRef sRotateAxis As String, ByRef sOriginAxis As String)

            '######################################################
            ' the direction doesn't matter
            ' for the level, rotate or origin so we have to check
            ' just the axis 
            '[X Axis = X-Axis]
            '[Y Axis = Y-Axis]
            '[Z Axis = Z-Axis]
            '######################################################
            Try

                '##############################
                ' if we have 3 or more X axis
                ' which means
                '
                ' RPS n Y or Z AXIS 
                '
                '##############################

                If iCntXAxis >= 3 Then

                    '################
                    ' Mark the LEVEL
                    '################
                    For Each oneAlnFeature As PMPFeature In curAlnFeautes

                        ' H flags on the level axis do not make a feature a level feature, so the
                        ' number of IsLevel features can be lower than iCntXAxis.
                        If oneAlnFeature.AlnInfo.AlnFeature_F.X Then

                            oneAlnFeature.AlnInfo.IsLevel = True

                        End If

                    Next

                    sLevelAxis = "X"

                    ' Exactly 2 is required; a count of 1 or 3 on Y assigns no rotate or origin in
                    ' this branch.
                    If iCntYAxis = 2 Then

                        '################
                        ' Mark the ROTATE
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Y Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Y Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If

                        Next

                        sRotateAxis = "Y"

                        '################
                        ' Mark the ORIGIN
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Z Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Z Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If

                        Next

                        sOriginAxis = "Z"

                    End If

                    ' The Y and Z branches are not exclusive: with X>=3, Y=2 and Z=2 both run, the
                    ' Z branch overwrites sRotateAxis and sOriginAxis, and features on Y and Z end
                    ' up with both IsRotate and IsOrigin.
                    If iCntZAxis = 2 Then

                        '################
                        ' Mark the ROTATE
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Z Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Z Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If

                        Next

                        sRotateAxis = "Z"

                        '################
                        ' Mark the ORIGIN
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Y Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Y Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If

                        Next

                        sOriginAxis = "Y"

                    End If

                End If

                '##############################
                ' if we have 3 or more Y axis
                ' which means
                '
                ' RPS n X or Z AXIS 
                '
                '##############################
                If iCntYAxis >= 3 Then

                    '################
                    ' Mark the LEVEL
                    '################
                    For Each oneAlnFeature As PMPFeature In curAlnFeautes

                        ' Runs independently of the X block; if X and Y both reach 3, features
                        ' from both get IsLevel and sLevelAxis ends as Y, or as Z when the Z block
                        ' also applies.
                        If oneAlnFeature.AlnInfo.AlnFeature_F.Y Then

                            oneAlnFeature.AlnInfo.IsLevel = True

                        End If

                    Next

                    sLevelAxis = "Y"

                    If iCntXAxis = 2 Then

                        '################
                        ' Mark the ROTATE
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.X Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.X Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If

                        Next

                        sRotateAxis = "X"

                        '################
                        ' Mark the ORIGIN
                        '################
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes
                            If oneAlnFeature.AlnInfo.AlnFeature_H.Z Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Z Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If
                        Next

                        sOriginAxis = "Z"

                    End If

                    If iCntZAxis = 2 Then

                        '************************
                        ' Mark  the ROTATE
                        ' RPS XY Z  =  RPS YX z
                        '************************
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes
                            If oneAlnFeature.AlnInfo.AlnFeature_H.Z Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Z Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If
                        Next

                        sRotateAxis = "Z"

                        '************************
                        ' Mark the ORIGIN
                        '************************
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes
                            If oneAlnFeature.AlnInfo.AlnFeature_H.X Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.X Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If
                        Next
                        sOriginAxis = "X"

                    End If

                End If

                '############################
                ' XY 2 rotate
                ' XZ 2 rotate
                ' ZY 
                '############################
                If iCntZAxis >= 3 Then

                    '################
                    ' Mark the LEVEL
                    '################
                    For Each oneAlnFeature As PMPFeature In curAlnFeautes

                        ' Checked last, so when Z also reaches 3 its axis letters overwrite those
                        ' chosen by the earlier blocks.
                        If oneAlnFeature.AlnInfo.AlnFeature_F.Z Then

                            oneAlnFeature.AlnInfo.IsLevel = True

                        End If

                    Next
                    sLevelAxis = "Z"

                    If iCntXAxis = 2 Then

                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.X Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.X Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If
                        Next
                        sRotateAxis = "X"


                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Y Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Y Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If
                        Next
                        sOriginAxis = "Y"

                    End If

                    If iCntYAxis = 2 Then

                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.Y Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.Y Then

                                oneAlnFeature.AlnInfo.IsRotate = True

                            End If
                        Next
                        sRotateAxis = "Y"

                        'RPS XY Z  =  RPS YX z
                        For Each oneAlnFeature As PMPFeature In curAlnFeautes

                            If oneAlnFeature.AlnInfo.AlnFeature_H.X Or
                               oneAlnFeature.AlnInfo.AlnFeature_F.X Then

                                oneAlnFeature.AlnInfo.IsOrigin = True

                            End If
                        Next

                        sOriginAxis = "X"

                    End If

                End If

            Catch ex As Exception

                GenericExeptionMessage(ex, "FindTheLevelRotateOriginFeatures")

            End Try

        End Sub

        ''' <summary>
        ''' Adds one command per feature of type 648 to the command list, each placed right after
        ''' the command held in the shared cmd field; because cmd is reassigned to every new
        ''' command, the new commands follow one another in list order. An exception stops the loop,
        ''' shows a warning naming this method, and the commands added so far stay in place.
        ''' </summary>
        Public Sub RecallThePRSFeaturesAs_CONSTFeatures_AfterTheAlignmentWasExecuted(ByVal elPMPAlnFeatures As PMPFeatures)

            Try

                For Each oneALNFeature As PMPFeature In elPMPAlnFeatures

                    ' The insertion point must be set before the Add below so that the new command
                    ' lands after the current cmd.
                    cmds.InsertionPointAfter(cmd)

                    ' Only type 648 creates a new command here; types 649 to 651 are skipped, and
                    ' for any other value cmd still refers to the previously used command when the
                    ' lines below run.
                    Select Case oneALNFeature.PCDFeaturetyp

                        Case 648
                            cmd = cmds.Add(PCDLRN.OBTYPE.CMD_VECTOR_POINT, True)
                            'For A H  only because it is used only for alignment
                            cmd.PutText(oneALNFeature.DVal.ToString(), PCDLRN.ENUM_FIELD_TYPES.FLD_DISTANCE, 0)

                        Case 649
                            Continue For

                        Case 650
                            Continue For

                        Case 651
                            Continue For

                    End Select

                    ' The ID becomes "CF_" plus the feature ID, e.g. P12 gives CF_P12, while the
                    ' feature's own ID goes into the feature-ID field on the next line.
                    cmd.ID = "CF_" & oneALNFeature.ID
                    cmd.PutText(oneALNFeature.ID, PCDLRN.ENUM_FIELD_TYPES.FLD_FEATURE_ID, 0)

                    ' Fills the new command from the feature through
                    ' UpdateAutoElementKoordinatenUndVektor before its mode toggle is set and it
                    ' is redrawn.
                    UpdateAutoElementKoordinatenUndVektor(oneALNFeature, cmd)

                    ' The status/mode toggle is set to index 1 before ReDraw, so the redraw shows
                    ' the new mode; Marked is set last.
                    cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FLD_CMD_STATUS_OR_MODE, 0)
                    cmd.ReDraw()
                    cmd.Marked = True

                Next

            Catch ex As Exception

                MessageBox.Show(ex.Message,
                                My.Application.Info.ProductName & " - RecallThePRSFeaturesAs_CONSTFeatures_AfterTheAlignmentWasExecuted",
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Hands back through ByRef a new array with the non-empty entries of sArr in their
        ''' original order, growing it by one with ReDim Preserve for each kept entry. Visual Basic
        ''' compares Nothing as equal to "", so Nothing entries are dropped too. If nothing is kept,
        ''' the result is a one-element array whose element is Nothing, not an empty array.
        ''' </summary>
        Private Shared Sub CleanArray(ByRef sArr As String())

            Dim iCntr As Integer
            Dim sNewArr(0) As String

            For Each s As String In sArr

                If s <> "" Then
                    ReDim Preserve sNewArr(iCntr)
                    sNewArr(iCntr) = s
                    iCntr += 1

                End If

            Next

            sArr = sNewArr

        End Sub

        ''' <summary>
        ''' Members have explicit values 0 to 3, so any code that stores or casts them as Integer
        ''' depends on these numbers staying as they are.
        ''' </summary>
        Public Enum InsertionPoint
            BEHIND_STARTGROUP_CMD = 0
            BEHIND_ENDGROUP_CMD = 1
            AT_END_OF_PP = 2
            BEHIND_EXISTING_LABEL = 3
        End Enum

    End Class

End Namespace
