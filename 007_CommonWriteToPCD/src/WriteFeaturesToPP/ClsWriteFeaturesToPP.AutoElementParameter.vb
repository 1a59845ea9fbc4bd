' Writes feature data into part-program commands through the PCDLRN automation library:
' coordinates and vectors from a PMPFeature, auto-feature parameters with fallback sizes, and hit
' counts and offsets from a CSV feature's strategy. UpdateAutoElementKoordinatenUndVektor writes
' to the command passed in, but SchreibeAutoElement_Parameter, which it calls, and the other
' methods write to the class-level cmd field, so cmd must point at the target command before they
' run. Each method catches its own exceptions and reports them through GenericExeptionMessage or a
' message box, so no exception reaches the caller. Strategy parameters that the command cannot
' hold are collected in m_CSVFeaturesToWrite.allNotYetSupportedParamValue.
Option Explicit On
Option Infer Off

Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.FromINSErrorCodes
Imports Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
Imports Common.ProcessINSFile.ProcessINSFile.PMPFeatureExtensions
Imports Common.ProcessINSFile.ProcessINSFile.ClsPMPStrings
Imports Common.ProcessINSFile.ProcessINSFile.ClsINSStrings

Imports PCDLRN
Imports Common.ProcessThePPCommands

Namespace WriteFeaturesToPP
    Partial Public Class ClsWriteFeaturesToPP


#Region "Zugriff auf die PCDLRN-Elemente"
#End Region


        ''' <summary>
        ''' For DCC commands, writes the vectors and then the auto parameters. For constructed
        ''' commands, copies the main vector into the initial and final vector fields. For every
        ''' command, writes the point coordinates into the best-value fields.
        ''' </summary>
        Public Sub UpdateAutoElementKoordinatenUndVektor(ByVal curEl As PMPFeature, ByVal curCmd As PCDLRN.Command)
            Dim NewPT As PCDLRN.PointData
            Dim cfeat As PCDLRN.FeatCmd

            Try
                If curCmd.IsDCCFeature Then
                    NewPT = CreateObject("PCDLRN.PointData")
                    cfeat = curCmd.FeatureCommand
                    curCmd.SetToggleString(1, TA_FEATURETIP, 0)
                    Select Case curEl.PCDFeaturetyp
                        Case FCNAME_OB_TYPE.OB_EDGE_FEATURE
                            ' For edges, the plan-properties option decides which vector becomes
                            ' the normal vector. With Option2, XVec goes to the normal vector and
                            ' the secondary axis goes to vector 19. Otherwise the two are swapped.
                            If myAUDIPlanProperties.KantenPunktVektorIsEdgeVector = Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.Displayname_Description_KantenPunktVektorIsEdgeVector_Option2 Then
                                cfeat.PutVector(FVECTOR_NORMAL_VECTOR, Common.PCDConst.FDAT_ALL, curEl.XVec, curEl.YVec, curEl.ZVec)
                                cfeat.PutVector(19, Common.PCDConst.FDAT_ALL, curEl.XNebenachseVec, curEl.YNebenachseVec, curEl.ZNebenachseVec)
                            Else
                                cfeat.PutVector(19, Common.PCDConst.FDAT_ALL, curEl.XVec, curEl.YVec, curEl.ZVec)
                                cfeat.PutVector(FVECTOR_NORMAL_VECTOR, Common.PCDConst.FDAT_ALL, curEl.XNebenachseVec, curEl.YNebenachseVec, curEl.ZNebenachseVec)
                            End If

                        Case Else
                            ' Non-edge types get the same main vector in both the normal vector
                            ' and the squared-form vector.
                            cfeat.PutVector(FVECTOR_NORMAL_VECTOR, Common.PCDConst.FDAT_ALL, curEl.XVec, curEl.YVec, curEl.ZVec)
                            cfeat.PutVector(FVECTOR_VECTOR_TO_SQUARED_FORM_MOTIV, Common.PCDConst.FDAT_ALL, curEl.XVec, curEl.YVec, curEl.ZVec)
                    End Select

                    ' Runs only after the vectors are set. This call writes to cmd, not to curCmd.
                    SchreibeAutoElement_Parameter(curEl)
                End If
                ' A separate If rather than ElseIf, so a command that reports both DCC and
                ' constructed receives both blocks. One vector fills the constructed initial
                ' vector and the constructed-points initial and final vectors.
                If curCmd.IsConstructedFeature Then
                    curCmd.PutText(curEl.XVec, TA_Feature_Constr_InitialVectorX, 0)
                    curCmd.PutText(curEl.YVec, TA_Feature_Constr_InitialVectorY, 0)
                    curCmd.PutText(curEl.ZVec, TA_Feature_Constr_InitialVectorZ, 0)
                    curCmd.PutText(curEl.XVec, TA_Feature_ConstrPoints_InitialVectorX, 0)
                    curCmd.PutText(curEl.YVec, TA_Feature_ConstrPoints_InitialVectorY, 0)
                    curCmd.PutText(curEl.ZVec, TA_Feature_ConstrPoints_InitialVectorZ, 0)
                    curCmd.PutText(curEl.XVec, TA_Feature_ConstrPoints_FinalVectorX, 0)
                    curCmd.PutText(curEl.YVec, TA_Feature_ConstrPoints_FinalVectorY, 0)
                    curCmd.PutText(curEl.ZVec, TA_Feature_ConstrPoints_FinalVectorZ, 0)
                End If

                ' Runs for every command kind. The same XVal/YVal/ZVal go to the point, solid and
                ' surface best-value fields.
                curCmd.PutText(curEl.XVal, TA_Feature_PointBestX, 0)
                curCmd.PutText(curEl.YVal, TA_Feature_PointBestY, 0)
                curCmd.PutText(curEl.ZVal, TA_Feature_PointBestZ, 0)

                curCmd.PutText(curEl.XVal, TA_Solid_BestX, 0)
                curCmd.PutText(curEl.YVal, TA_Solid_BestY, 0)
                curCmd.PutText(curEl.ZVal, TA_Solid_BestZ, 0)
                curCmd.PutText(curEl.XVal, TA_Surface_BestX, 0)
                curCmd.PutText(curEl.YVal, TA_Surface_BestY, 0)
                curCmd.PutText(curEl.ZVal, TA_Surface_BestZ, 0)
                cmd.ReDraw()
            Catch ex As Exception
                ' The exception is reported with the method name and not rethrown, so later steps
                ' in the block are skipped silently for the caller.
                GenericExeptionMessage(ex, NameOf(UpdateAutoElementKoordinatenUndVektor))
            End Try
        End Sub

        ''' <summary>
        ''' Writes curEl's secondary axis into cmd. The branch is chosen by cmd.Type, not by curEl's
        ''' feature type. Types other than the ones listed are left untouched.
        ''' </summary>
        Public Sub UpdateAutoElement_NebenVektor(ByVal curEl As PMPFeature)
            Dim NewPT As PCDLRN.PointData
            Dim cfeat As PCDLRN.FeatCmd

            Try
                NewPT = CreateObject("PCDLRN.PointData")
                cfeat = cmd.FeatureCommand
                Select Case cmd.Type
                    Case FCNAME_OB_TYPE.OB_EDGE_FEATURE
                        cfeat.PutVector(19, 2, curEl.XNebenachseVec, curEl.YNebenachseVec, curEl.ZNebenachseVec)
                    Case FCNAME_OB_TYPE.OB_ROUND_SLOT_FEAT, FCNAME_OB_TYPE.OB_CIRCLE_2D_FEAT
                        ' Skips the write when all three components are zero, so a missing
                        ' secondary vector keeps the command's current one. Example: (0, 0, 0)
                        ' writes nothing, while (0, 0, 1) is written to vector 2002.
                        If curEl.XNebenachseVec <> 0 Or curEl.YNebenachseVec <> 0 Or curEl.ZNebenachseVec <> 0 Then
                            cfeat.PutVector(2002, 2, curEl.XNebenachseVec, curEl.YNebenachseVec, curEl.ZNebenachseVec)
                        End If
                End Select
            Catch ex As Exception
                GenericExeptionMessage(ex, NameOf(UpdateAutoElement_NebenVektor))
            End Try
        End Sub

        ''' <summary>
        ''' Fills a DCC cmd from a CSV feature in two stages. First come type-specific sizes,
        ''' vectors and hit counts. Then come the Offset/BackOffset strategy parameters. Non-DCC
        ''' commands only get redrawn.
        ''' </summary>
        Public Sub SchreibeAutoElement_ParameterFürCSVFeature(ByVal curCSVFeature As ClsCSVFeature)
            Dim text As String = $"{NameOf(Common.WriteToPCD.WriteFeaturesToPP)} - {NameOf(SchreibeAutoElement_ParameterFürCSVFeature)}"
            Try

                ' A missing cmd becomes an exception so that it is reported by the message box in
                ' the Catch.
                If cmd Is Nothing Then
                    Throw New Exception("cmd Is Nothing")
                End If
                ' Moves the insertion point behind cmd, so commands inserted afterwards follow
                ' this feature.
                cmd.Parent.InsertionPointAfter(cmd)

                If cmd.IsDCCFeature Then
                    Dim cfeat As PCDLRN.FeatCmd
                    Dim NewPT As PCDLRN.PointData
                    cfeat = cmd.FeatureCommand()
                    NewPT = CreateObject("PCDLRN.PointData")

                    With curCSVFeature
                        Select Case .PCDFeatureType
                            Case FCNAME_OB_TYPE.OB_ROUND_SLOT_FEAT, FCNAME_OB_TYPE.OB_CIRCLE_2D_FEAT
                                cfeat.PutVector(FVECTOR_NORMAL_VECTOR_SEC, Common.PCDConst.FDAT_ALL, .I1, .J1, .K1)  'weil der Kreis immer 2D ist ist die Nebenachse = die Normalachse
                                ' PointData serves only as a carrier for a scalar. Var1 goes in X
                                ' as the length, and later Var2 goes in X as the station.
                                NewPT.X = .Var1
                                cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                                NewPT.X = .Var2
                                cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )

                                ' MST is optional. Only the listed strategy names set both initial
                                ' and permanent hits to 3. Any other strategy keeps the command's
                                ' existing counts.
                                If .MST IsNot Nothing Then
                                    Select Case .MST.StrategyName
                                        Case "VWG_DG", "VWG_DH", "VWG_DI"
                                            cfeat.InitHits = 3 ' Defaultwert von INS
                                            cfeat.PermHits = 3 ' Defaultwert von INS
                                        Case "VWG_EG", "VWG_EH", "VWG_EI"
                                            cfeat.InitHits = 3 ' Defaultwert von INS
                                            cfeat.PermHits = 3 ' Defaultwert von INS
                                    End Select
                                End If
                            Case FCNAME_OB_TYPE.OB_PLANE_FEAT
                                NewPT.X = .Var2
                                cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )

                                If .MST IsNot Nothing Then
                                    Select Case .MST.StrategyName
                                        Case "VWG_CA", "VWG_CB", "VWG_CD"
                                            cfeat.InitHits = 3 ' Defaultwert von INS
                                            cfeat.PermHits = 3 ' Defaultwert von INS
                                    End Select
                                End If
                            ' State features get only the station from Var2, plus the state-mode
                            ' toggle.
                            Case FCNAME_OB_TYPE.OB_STATE_FEAT
                                NewPT.X = .Var2
                                cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                                cmd.SetToggleString(1, TA_State_Mode, 0)
                            Case FCNAME_OB_TYPE.OB_HEXAGON_FEAT
                                Dim rotVector As New PointData()
                                ' The secondary vector is the CSV feature's vector rotated via
                                ' GetRotatedVectorForHexagon with 30 as its argument. The edge
                                ' count is written as the text "6".
                                rotVector = ClsCSVFeature.GetRotatedVectorForHexagon(curCSVFeature, 30)
                                cmd.PutText("6", TA_hexagon_Edges, 0)

                                NewPT.X = .Var2
                                cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                                cfeat.PutVector(FVECTOR_NORMAL_VECTOR_SEC, Common.PCDConst.FDAT_ALL, rotVector.I, rotVector.J, rotVector.K)

                                If .MST IsNot Nothing Then
                                    Select Case .MST.StrategyName
                                        Case "VWG_CA", "VWG_CB", "VWG_CD"
                                            cfeat.InitHits = 3 ' Defaultwert von INS
                                            cfeat.PermHits = 3 ' Defaultwert von INS
                                    End Select
                                End If

                            ' Tangent, slot, cylinder, cone and unlisted types get no
                            ' type-specific values, but they still pass through the parameter
                            ' loops below.
                            Case FCNAME_OB_TYPE.OB_TANGENT_FEAT

                            Case FCNAME_OB_TYPE.OB_SLOT_FEAT

                            Case FCNAME_OB_TYPE.OB_CYL_FEAT

                            Case FCNAME_OB_TYPE.OB_CONE_FEAT

                            Case Else

                        End Select
                    End With


                    ' First pass: Offset sets Depth, BackOffset sets Spacer, and every other pair
                    ' is appended to allNotYetSupportedParamValue. Calling this again for the same
                    ' feature appends those pairs again.
                    If curCSVFeature.MST IsNot Nothing Then
                        For Each tmpParameter As oParamPair In curCSVFeature.MST.ParamPairs
                            Select Case tmpParameter.ParamName
                                Case PMP_Offset
                                    cfeat.Depth = tmpParameter.ParamValue
                                Case PMP_BackOffset
                                    cfeat.Spacer = tmpParameter.ParamValue
                                Case Else
                                    ' Parameterwerte welche im PCD nicht abgebildet werden werden in der DCCDatenbank hinterlegt.
                                    m_CSVFeaturesToWrite.allNotYetSupportedParamValue.Add(tmpParameter)
                            End Select
                        Next
                    End If

                    ' Marks and redraws the command between the two passes over the same parameter
                    ' list.
                    cmd.Marked = True
                    cmd.ReDraw()

                    ' Second pass writes the same Offset/BackOffset values into the by-strategy
                    ' text fields. Other names are ignored here because the first pass already
                    ' collected them.
                    If curCSVFeature.MST IsNot Nothing Then
                        For Each tmpParameter As oParamPair In curCSVFeature.MST.ParamPairs

                            Select Case tmpParameter.ParamName
                                Case PMP_Offset
                                    cmd.PutText(tmpParameter.ParamValue, TA_Feature_ByStrategy_Offset, 0)
                                Case PMP_BackOffset
                                    cmd.PutText(tmpParameter.ParamValue, TA_Feature_ByStrategy_BackOffset, 0) ' Hier kann INS nicht mehr bieten
                            End Select

                        Next
                    End If

                End If
                ' The redraw happens whether or not cmd is a DCC feature.
                cmd.ReDraw()
            Catch ex As Exception
                ' Any failure, including a missing cmd, is shown as an error box titled with the
                ' class and method name, and is not rethrown.
                Windows.MessageBox.Show(ex.Message, text, Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
            End Try
        End Sub
        ''' <summary>
        ''' Writes auto parameters for a PMPFeature into cmd, whatever command was passed elsewhere.
        ''' Type defaults are filled first, and then positive sizes from the feature overwrite them.
        ''' Unlike the CSV variant, there is no DCC check here.
        ''' </summary>
        Public Sub SchreibeAutoElement_Parameter(ByVal elPMP As PMPFeature)
            Dim NewPT As PCDLRN.PointData
            Dim cfeat As PCDLRN.FeatCmd
            Dim text As String = $"{NameOf(Common.WriteToPCD.WriteFeaturesToPP)} - {NameOf(SchreibeAutoElement_Parameter)}"

            Try

                If cmd Is Nothing Then
                    Throw New Exception("cmd Is Nothing")
                End If
                cmd.Parent.InsertionPointAfter(cmd)

                cfeat = cmd.FeatureCommand()
                NewPT = CreateObject("PCDLRN.PointData")


                ' Each size uses the feature value only when it is greater than zero. Zero or
                ' negative values fall back to a fixed number. Example for a round slot: DVal 0
                ' gives length 10, while DVal 12.5 gives 12.5.
                Select Case elPMP.PCDFeaturetyp
                    Case FCNAME_OB_TYPE.OB_ROUND_SLOT_FEAT, FCNAME_OB_TYPE.OB_CIRCLE_2D_FEAT
                        ' Defaults must be filled before the specific values below; in the reverse
                        ' order they would overwrite them.
                        Auto_RoundslotMitIPDDefaultsFüllen()

                        cfeat.PutVector(8, Common.PCDConst.FDAT_ALL, elPMP.XNebenachseVec, elPMP.YNebenachseVec, elPMP.ZNebenachseVec)  'weil der Kreis immer 2D ist ist die Nebenachse = die Normalachse

                        If elPMP.DVal > 0 Then
                            NewPT.X = elPMP.DVal
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        Else
                            NewPT.X = 10 ' Defaultwert von INS
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        End If
                        ' LVal becomes the station, with 20 as the fallback when it is not
                        ' positive.
                        If elPMP.LVal > 0 Then
                            NewPT.X = elPMP.LVal
                            cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        Else
                            NewPT.X = 20 ' Defaultwert von INS
                            cfeat.PutData(NewPT, FDATA_STATION, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        End If

                    ' Circles write the secondary axis to vector 30 and a length with fallback 10,
                    ' but no station.
                    Case FCNAME_OB_TYPE.OB_CIRCLE_FEAT
                        Auto_CircleMitIPDDefaultsFüllen()
                        cfeat.PutVector(30, Common.PCDConst.FDAT_ALL, elPMP.XNebenachseVec, elPMP.YNebenachseVec, elPMP.ZNebenachseVec)
                        If elPMP.DVal > 0 Then
                            NewPT.X = elPMP.DVal
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        Else
                            NewPT.X = 10
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        End If

                    ' Spheres get only a length, falling back to 25, and no vector.
                    Case FCNAME_OB_TYPE.OB_SPHERE_FEAT
                        Auto_SphereMitIPDDefaultsFüllen()
                        If elPMP.DVal > 0 Then
                            NewPT.X = elPMP.DVal
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        Else
                            NewPT.X = 25
                            cfeat.PutData(NewPT, FDATA_LENGTH, Common.PCDConst.FDAT_ALL, Common.PCDConst.FCOORD_GLOBAL, , )
                        End If

                    ' Edges receive only their defaults. No values from elPMP are written here.
                    Case FCNAME_OB_TYPE.OB_EDGE_FEATURE
                        Auto_Edge_Feature_MitIPDDefaultsFüllen()
                    ' Lines get neither defaults nor values, unlike the Case Else below.
                    Case FCNAME_OB_TYPE.OB_LINE_FEAT
                    'Nothing to do

                    Case Else
                        ' Every type not listed, including unknown ones, is filled with the
                        ' surface defaults.
                        Auto_Surface_FeatureMitIPDDefaultsFüllen()

                End Select
                ' Marked and redrawn only when all steps succeed. An exception skips this.
                cmd.Marked = True
                cmd.ReDraw()
            Catch ex As Exception
                ' The error is shown to the user instead of being passed back to the caller.
                Windows.MessageBox.Show(ex.Message, text, Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
            End Try

        End Sub

    End Class
End Namespace
