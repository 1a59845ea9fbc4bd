' Inserts, after a given PCDLRN command, the commands that measure one pre-alignment point (VAP)
' for a CSV feature and then shift the coordinate system onto that point. The single function
' picks how the nominal point and vector are transformed, based on the feature's measurement-point
' type, its flip flag and its strategy names. For known types it writes step-4 and step-5
' comments, and it brackets the contact point with approach moves in mirrored order. The new
' point's unique ID is added to m_AddedFeatures, and the translation offset is handed to the
' alignment writer of ClsWritePCDCommandsFromCSVFeature. The returned string is empty on every
' path.
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile

Namespace WriteFeaturesToPP
Public Module Module_VorausrichtungÜberVAP

    ''' <summary>
    ''' Alte Routine
    ''' </summary>
    Public Function Schreibe_Ausrichtung_VorausrichtungÜberVAP(ByRef cmd As PCDLRN.Command, ByVal curCSVFeature As ClsCSVFeature, ByVal VAPPoints As VWLochmessung.ClsVWHits) As String

        Dim strRet As String = String.Empty
        ' Caption for the warning box in the Catch, built from reflection as "DeclaringTypeName -
        ' MethodName", so it follows renames of the module or function.
        Dim x As String = String.Format("{0} - {1}", System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name,
                                             System.Reflection.MethodInfo.GetCurrentMethod.Name)
        Try

            ' Exactly one hit is required. Zero or several hits return the empty string before any
            ' command is inserted.
            If VAPPoints.Count <> 1 Then
                strRet = String.Empty
                Return strRet
            End If
            Dim Point1 As VWLochmessung.ClsVWHit = VAPPoints(0)


            ' cmd.Parent is the command list. Setting its insertion point after cmd places the
            ' commands written below directly behind cmd.
            Dim cmds As PCDLRN.Commands = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            Dim mtx As PCDLRN.DmisMatrix = Nothing
            ' Matrix of the alignment active at the insertion point. Only the six-name strategy
            ' group in the flip branch uses it; the other explicit transforms use
            ' m_CadToPartDMISMatrix.
            mtx = cmds.CurrentAlignment.AlignmentCommand.CadToPartMatrix
            Dim myVectorPoint As Common.Math.WAI.VectorPoint

            Dim myvwlochMsg As Common.ProcessINSFile.VWLochmessung.ClsVWLochMessung

            ' The step-4 text depends on the type group: slot-hole types get an extra line naming
            ' the radius run-out, and types in neither list get no comment at all.
            Select Case curCSVFeature.EnumVWMP
                Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblech, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblechAlternativ, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKante, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKanteAV, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZier,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZierAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunktAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunktAssembQS,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKlebespalt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslauf, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslaufAssembQS,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKleinzier, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRahmenAußenkante
                    Schreibe_KommentarNoReport(cmd, {"Schritt 4: Messung von Punkt 1 auf der Ebene im Abstand zum Lochrand von 5 mm"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.eSchritt4)
                Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAssembQS
                    Schreibe_KommentarNoReport(cmd, {"Schritt 4: Messung von Punkt 1 auf der Ebene im Abstand zum Lochrand von 5 mm",
                                                "vom Radienauslauf der Lochung"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.eSchritt4)
            End Select

            myVectorPoint = New Common.Math.WAI.VectorPoint

            ' If the hit pattern has no hole measurement, the MP check below throws and the Catch
            ' shows a warning instead of writing the point.
            myvwlochMsg = curCSVFeature.Hitpattern.VWLochMessung

            ' Default nominal: Point1 converted to local coordinates with m_CadToPartDMISMatrix.
            ' It remains in effect for unlisted types unless the flip branch replaces it.
            myVectorPoint.Vector = Point1.VP.Vector.ToLocalCoordinates(m_CadToPartDMISMatrix)
            myVectorPoint.Point = Point1.VP.Point.ToLocalCoordinates(m_CadToPartDMISMatrix)
            Select Case curCSVFeature.EnumVWMP
                Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblech, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblechAlternativ, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKante, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKanteAV, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZier,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZierAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunktAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunktAssembQS,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKlebespalt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslauf, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslaufAssembQS,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAssembQS,
                          ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKleinzier, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRahmenAußenkante
                    ' For every listed type, including the slot types, the default is discarded.
                    ' The flip-dependent VAP of the hole measurement is used instead, converted to
                    ' local coordinates relative to cmd, so Point1's own coordinates play no part
                    ' here.
                    myVectorPoint = curCSVFeature.Hitpattern.VWLochMessung.GetVAPFlipDependent.VP.ToLocalCoordinates(cmd)
                Case Else
                    ' Types outside the list change the default only when the feature is marked
                    ' for a flipped vector; otherwise the local coordinates from above stay.
                    If curCSVFeature.IsMarkedForFlipVector Then
                        Select Case curCSVFeature.GetOriginalMessStrategyName
                            ' These twelve original strategy names transform Point1 forward with
                            ' m_CadToPartDMISMatrix. The six names in the next case use the
                            ' current alignment matrix instead, and any other name keeps the
                            ' default.
                            Case "VWG_CA", "VWG_DG", "VWG_EG", "VWG_GA", "VWG_HA", "VWG_IG",
                                "VWG_CB", "VWG_DH", "VWG_EH", "VWG_GB", "VWG_HB", "VWG_IH"

                                myVectorPoint.Vector = Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, Point1.VP.Vector)
                                myVectorPoint.Point = Transform_PointForward_CADToPart(m_CadToPartDMISMatrix, Point1.VP.Point)

                            Case "VWG_CD", "VWG_DI", "VWG_EI", "VWG_GD", "VWG_HD", "VWG_II"

                                myVectorPoint.Vector = Transform_VectorForward_CADToPart(mtx, Point1.VP.Vector)
                                myVectorPoint.Point = Transform_PointForward_CADToPart(mtx, Point1.VP.Point)

                        End Select

                        'Erweiterung um weitere Punkt 2 Routinen zur Ausrichtung.
                        Dim sMPName As String = curCSVFeature.Get_MessStrategyFromStandardPart
                        ' Checked after the switch on the original name, so a standard-part
                        ' strategy of VWG_LB or VWG_LA overrides whatever that switch set, always
                        ' with m_CadToPartDMISMatrix.
                        If sMPName = "VWG_LB" OrElse sMPName = "VWG_LA" Then
                            myVectorPoint.Vector = Schreibe_DMISLikeToPP.Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, Point1.VP.Vector)
                            myVectorPoint.Point = Schreibe_DMISLikeToPP.Transform_PointForward_CADToPart(m_CadToPartDMISMatrix, Point1.VP.Point)
                        End If

                    End If

            End Select


            ' The new ID is stored on Point1 and reused for the contact point, the command ID and
            ' the hit passed to the offset alignment, so all three refer to the same feature.
            Point1.ID = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
            Dim MoveToApproach As ProcessINSFile.VWLochmessung.ClsMove = Nothing
            ' The flip-dependent approach move is taken only when both MP and its Moves exist;
            ' otherwise no generic approach move is written.
            If myvwlochMsg.MP IsNot Nothing AndAlso myvwlochMsg.MP.Moves IsNot Nothing Then
                'Flip
                MoveToApproach = myvwlochMsg.MP.Moves.MoveToApproachVapFlipDependent
            End If
            ' Before the hit, the moves go outer first: the generic approach move, then the VAP
            ' edge move. After the hit, they are repeated in reverse order, so the probe leaves
            ' along the path it came in.
            If MoveToApproach IsNot Nothing Then

                MoveToApproach.WriteMove(cmd)

            End If
            If myvwlochMsg.MoveToApproachVAP IsNot Nothing Then

                Schreibe_MoveCommandVWEdgePoint(cmd, myvwlochMsg.MoveToApproachVAP, curCSVFeature.ArmAssignment)

            End If

            ' Writes the touch point from the chosen nominal point and vector, with the feature's
            ' arm assignment and Point1's ID.
            ClsSharedSchreibeFeature.ContactVectorPoint(cmd, myVectorPoint, curCSVFeature.ArmAssignment, Point1.ID)

            ' Because cmd is passed ByRef, this sets the ID on whatever command cmd refers to
            ' after the contact call.
            cmd.ID = Point1.ID


            Dim INSCmd As New Common.ProcessThePPCommands.ProcessThePPCommands.oCmdUid
            ' The Hi/Lo unique ID of that command is recorded in m_AddedFeatures, so the inserted
            ' point can be found again later by its ID pair.
            cmd.GetUniqueID(INSCmd.Hi, INSCmd.Lo)
            m_AddedFeatures.Add(INSCmd)

            If myvwlochMsg.MoveToApproachVAP IsNot Nothing Then
                Schreibe_MoveCommandVWEdgePoint(cmd, myvwlochMsg.MoveToApproachVAP, curCSVFeature.ArmAssignment)
            End If
            If MoveToApproach IsNot Nothing Then

                MoveToApproach.WriteMove(cmd)


            End If

            ' Both type groups write the same step-5 text. Types in neither group get no comment,
            ' matching the step-4 switch above.
            Select Case curCSVFeature.EnumVWMP
                Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblech, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAkustikblechAlternativ, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKante, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAussenhautKanteAV, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZier,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eAußenhautKleinZierAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEckpunktAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunkt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eEinzelpunktAssembQS,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKlebespalt, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eLochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslauf, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRadienauslaufAssembQS,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.eKleinzier, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eRahmenAußenkante

                    Schreibe_KommentarNoReport(cmd, {"Schritt 5: Verschiebung des aktuellen KS in den Istpunkt 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.eSchritt5)

                Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eGlasSchlitzlochmitteAssembQS, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitte, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAVNoLT, ProcessINSFile.ProcessINSFile.ENUM_VWMP.eSchlitzlochmitteAssembQS

                    Schreibe_KommentarNoReport(cmd, {"Schritt 5: Verschiebung des aktuellen KS in den Istpunkt 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.eSchritt5)

            End Select


            ' The writer is built for this feature and its background worker here only to reach
            ' its SchreibeVWAusrichtung alignment writer.
            Dim myClsWrite As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(curCSVFeature, curCSVFeature.AsyncBackgroundWorker)

            'Verschiebung ist nun in VWHIT integriert
            Dim myVWLOCHMES As New VWLochmessung.ClsVWHit(myVectorPoint.Point, myVectorPoint.Vector, Point1.ID)
            ' The hit is rebuilt from the final nominal point and vector with the new ID, so the
            ' offset uses the nominal actually measured, not Point1's raw CAD values.
            myClsWrite.SchreibeVWAusrichtung.AusrichtungTransOffsetAufVWHIT(cmd, myVWLOCHMES)

        Catch ex As Exception
            ' Any exception skips the remaining steps and shows its message as a warning with the
            ' caption built above. The function still returns the empty string.
            System.Windows.MessageBox.Show(ex.Message, x, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return strRet
    End Function


End Module
End Namespace
