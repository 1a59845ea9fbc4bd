' Writes measurement program commands through the PCDLRN automation objects for several CSV
' operation types. Schreibe_AbstandIXVIVAN picks tolerance bounds by axis prefix and company,
' optionally writes an active work plane, then adds a 2D or 3D distance dimension. The VA, VB, VE
' and VH writers read the operation's features in execution order, build a
' ClsWritePCDCommandsFromOPR for the operation, and write generic features, projected points,
' distances, alignments or quality criteria. Every method takes cmd ByRef as the insertion point
' in cmd.Parent. Every method also catches its own exceptions and shows them in a message box
' instead of rethrowing.
Imports Common.IxvivanExportIpp
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedPattern

Namespace WriteFeaturesToPP

    Partial Public Class ClsWriteFeaturesToPP

        ''' <summary>
        ''' Writes a toleranced distance dimension for IXVIVAN features
        ''' </summary>
        ''' <param name="cmd">Command to put the PP code behind, will be set to the last written PP code</param> 
        ''' <param name="sAxisPrefix">value of CSVOPR.Operation</param> 
        ''' <param name="sRefFeat1">First referenced feature</param> 
        ''' <param name="sRefFeat2">Second referenced feature</param> 
        ''' <param name="curCSVFeature">Current operation</param> 
        ''' <param name="sType2D3D">Type for dimension 2D or 3D</param>
        ''' <param name="sAxis">Axis of the dimension</param>
        ''' <returns>The ID of the written PP code</returns>
        Public Shared Function Schreibe_AbstandIXVIVAN(ByRef cmd As PCDLRN.Command, sAxisPrefix As String, sRefFeat1 As String, sRefFeat2 As String, curCSVFeature As ClsCSVFeature, sType2D3D As String, Optional sAxis As String = "NONE") As String
            ' The catch block below does not return a value, so a caller receives this empty
            ' string after any error. It gets the same value when no tolerance bound is found.
            Schreibe_AbstandIXVIVAN = String.Empty

            Try
                'Allgemeine Vorbereitungen wie Featuretyp setzen etc. kommen von oben, nur in diesem Sub schreiben
                Dim sMin As String = "-5.0"
                ' These defaults are only kept for a bound that stays empty. For example, a found
                ' lower "-0,1" with no upper gives sMin "-0.1" and sMax "5.0".
                Dim sMax As String = "5.0"
                ' For companies other than IXVIVAN_IPP the dimension ID is prefix plus feature
                ' name. For example, "X_" and "B1" give "X_B1".
                Dim sFeatureName As String = sAxisPrefix & curCSVFeature.CSVFeatureName
                Dim sToleranzLower As String = String.Empty
                Dim sToleranzUpper As String = String.Empty
                Select Case curCSVFeature.CSVSettings.Firma
                    Case ENUM_COMPANIES.IXVIVAN_IPP
                        ' For IXVIVAN_IPP the label indicator goes in front of the axis prefix,
                        ' so the dimension ID is indicator + prefix + feature name. The ID written
                        ' below uses this name.
                        sFeatureName = SharedStrings.IXVIVANIppFeatureLabelIndicator & sAxisPrefix & curCSVFeature.CSVFeatureName
                End Select
                ' Only X_, Y_, Z_, 3D_ and DA_ fill the tolerance strings. Any other prefix leaves
                ' both empty and the function returns before writing.
                Select Case sAxisPrefix
                    Case "X_"
                        Select Case curCSVFeature.CSVSettings.Firma
                            Case ENUM_COMPANIES.IXVIVAN_IPM
                                ' For IXVIVAN_IPM the bounds come from the tolerance item with
                                ' the given type key. A missing TG, TolItems or matching item
                                ' leaves both bounds empty.
                                If curCSVFeature.TG IsNot Nothing AndAlso curCSVFeature.TG.TolItems IsNot Nothing Then
                                    ' FindByType is queried with the key for this prefix. The
                                    ' item's Lower and Upper strings are copied as they are;
                                    ' decimal commas are converted further down.
                                    Dim enuType As CSV_TOL = curCSVFeature.TG.TolItems.FindByType("10")
                                    If enuType IsNot Nothing Then
                                        sToleranzLower = enuType.Lower
                                        sToleranzUpper = enuType.Upper
                                    End If
                                End If
                            Case ENUM_COMPANIES.IXVIVAN_IPP
                                ' For IXVIVAN_IPP each axis prefix reads its own
                                ' TolCharacteristic key pair: X_ uses 2, Y_ uses 3, Z_ uses 4, 3D_
                                ' uses 1 and DA_ uses 5.
                                sToleranzLower = curCSVFeature.ImportDictionary("TolCharacteristic2.LowerToleranceValue")
                                sToleranzUpper = curCSVFeature.ImportDictionary("TolCharacteristic2.UpperToleranceValue")
                            Case Else
                                'Nothing
                        End Select

                    ' Same pattern as X_: IXVIVAN_IPM queries FindByType with key "11" and
                    ' IXVIVAN_IPP reads TolCharacteristic3.
                    Case "Y_"
                        Select Case curCSVFeature.CSVSettings.Firma

                            Case ENUM_COMPANIES.IXVIVAN_IPM
                                If curCSVFeature.TG IsNot Nothing AndAlso curCSVFeature.TG.TolItems IsNot Nothing Then
                                    Dim enuType As CSV_TOL = curCSVFeature.TG.TolItems.FindByType("11")
                                    If enuType IsNot Nothing Then
                                        sToleranzLower = enuType.Lower
                                        sToleranzUpper = enuType.Upper
                                    End If
                                End If
                            Case ENUM_COMPANIES.IXVIVAN_IPP
                                sToleranzLower = curCSVFeature.ImportDictionary("TolCharacteristic3.LowerToleranceValue")
                                sToleranzUpper = curCSVFeature.ImportDictionary("TolCharacteristic3.UpperToleranceValue")
                            Case Else
                                'Nothing
                        End Select

                    ' Same pattern as X_: IXVIVAN_IPM queries FindByType with key "12" and
                    ' IXVIVAN_IPP reads TolCharacteristic4.
                    Case "Z_"
                        Select Case curCSVFeature.CSVSettings.Firma

                            Case ENUM_COMPANIES.IXVIVAN_IPM
                                If curCSVFeature.TG IsNot Nothing AndAlso curCSVFeature.TG.TolItems IsNot Nothing Then
                                    Dim enuType As CSV_TOL = curCSVFeature.TG.TolItems.FindByType("12")
                                    If enuType IsNot Nothing Then
                                        sToleranzLower = enuType.Lower
                                        sToleranzUpper = enuType.Upper
                                    End If
                                End If
                            Case ENUM_COMPANIES.IXVIVAN_IPP
                                sToleranzLower = curCSVFeature.ImportDictionary("TolCharacteristic4.LowerToleranceValue")
                                sToleranzUpper = curCSVFeature.ImportDictionary("TolCharacteristic4.UpperToleranceValue")
                            Case Else
                                'Nothing
                        End Select

                    ' Same pattern as X_: IXVIVAN_IPM queries FindByType with key "4" and
                    ' IXVIVAN_IPP reads TolCharacteristic1.
                    Case "3D_"

                        Select Case curCSVFeature.CSVSettings.Firma

                            Case ENUM_COMPANIES.IXVIVAN_IPM
                                If curCSVFeature.TG IsNot Nothing AndAlso curCSVFeature.TG.TolItems IsNot Nothing Then
                                    Dim enuType As CSV_TOL = curCSVFeature.TG.TolItems.FindByType("4")
                                    If enuType IsNot Nothing Then
                                        sToleranzLower = enuType.Lower
                                        sToleranzUpper = enuType.Upper
                                    End If
                                End If
                            Case ENUM_COMPANIES.IXVIVAN_IPP
                                sToleranzLower = curCSVFeature.ImportDictionary("TolCharacteristic1.LowerToleranceValue")
                                sToleranzUpper = curCSVFeature.ImportDictionary("TolCharacteristic1.UpperToleranceValue")
                            Case Else
                                'Nothing
                        End Select

                    ' DA_ has no IXVIVAN_IPM branch, so that company gets no tolerance for this
                    ' prefix and nothing is written.
                    Case "DA_"


                        Select Case curCSVFeature.CSVSettings.Firma

                            Case ENUM_COMPANIES.IXVIVAN_IPP
                                sToleranzLower = curCSVFeature.ImportDictionary("TolCharacteristic5.LowerToleranceValue")
                                sToleranzUpper = curCSVFeature.ImportDictionary("TolCharacteristic5.UpperToleranceValue")
                            Case Else
                                'Nothing
                        End Select

                End Select
                ' Set when at least one bound was found. One bound is enough to write the
                ' dimension, and the other bound then keeps its default.
                Dim blnValuesPresent As Boolean = False
                If Not String.IsNullOrEmpty(sToleranzLower) Then
                    ' Decimal commas become points before the value is written as tolerance text.
                    ' For example, "-0,2" becomes "-0.2".
                    sMin = sToleranzLower.Replace(","c, "."c)
                    blnValuesPresent = True
                End If
                If Not String.IsNullOrEmpty(sToleranzUpper) Then
                    sMax = sToleranzUpper.Replace(","c, "."c)
                    blnValuesPresent = True
                End If

                ' Returning here leaves cmd untouched and writes nothing to the program.
                If Not blnValuesPresent Then
                    Return String.Empty
                End If

                ' The work plane is chosen by the same prefix and written before the dimension is
                ' added. Prefixes 3D_ and DA_ fall to Case Else, so no work plane is written for
                ' them.
                Select Case sAxisPrefix

                    Case "X_", "XY_"

                        Schreibe_DMISLikeToPP.Schreibe_ActiveWorkplane(cmd, PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_X, curCSVFeature.ArmAssignment)

                    Case "Y_", "YZ_"

                        Schreibe_DMISLikeToPP.Schreibe_ActiveWorkplane(cmd, PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Y, curCSVFeature.ArmAssignment)

                    Case "Z_", "ZX_"

                        Schreibe_DMISLikeToPP.Schreibe_ActiveWorkplane(cmd, PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Z, curCSVFeature.ArmAssignment)

                    Case Else
                End Select
                ' The new dimension is added to the collection that holds the incoming command.
                Dim oComms As PCDLRN.Commands = cmd.Parent
                Select Case sType2D3D

                    Case "2D"

                        ' cmd is replaced by the new dimension command, so the caller's reference
                        ' points at it afterwards. All field writes below go to this command.
                        cmd = oComms.Add(PCDLRN.OBTYPE.DIMENSION_2D_DISTANCE, True)
                        Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)

                    Case "3D"

                        cmd = oComms.Add(PCDLRN.OBTYPE.DIMENSION_3D_DISTANCE, True)
                        Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)

                    Case Else

                        ' An unknown type is reported by the catch block, and the function returns
                        ' the empty string.
                        Throw New Exception("Unknown sType2D3D: " & sType2D3D)

                End Select

                cmd.Marked = True
                Dim oDimCmd As PCDLRN.DimensionCmd = cmd.DimensionCommand
                ' An sAxis value other than the four listed leaves the new command's AXIS as it
                ' was created.
                Select Case sAxis

                    Case "XAXIS"

                        oDimCmd.AXIS = PCDLRN.ENUM_DIM_AXISTYPE.AXISTYPE_XAXIS

                    Case "YAXIS"

                        oDimCmd.AXIS = PCDLRN.ENUM_DIM_AXISTYPE.AXISTYPE_YAXIS

                    Case "ZAXIS"

                        oDimCmd.AXIS = PCDLRN.ENUM_DIM_AXISTYPE.AXISTYPE_ZAXIS

                    Case "NONE"

                        oDimCmd.AXIS = PCDLRN.ENUM_DIM_AXISTYPE.AXISTYPE_NONE

                    Case Else

                End Select

                oComms.Item(sFeatureName)

                ' The ID field takes sFeatureName, and the two referenced features go into REF_ID
                ' slots 1 and 2.
                cmd.PutText(sFeatureName, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
                cmd.SetExpression(sRefFeat1, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
                cmd.SetExpression(sRefFeat2, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
                ' Toggle and field values are written in this fixed sequence onto the new
                ' dimension command.
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_DIMENSION_CONTROL_FLAGS, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_DIMENSION_CONTROL_CHAR_LOW_OPTIONS, 0)
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_DIMENSION_CONTROL_CHAR_HIGH_OPTIONS, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_UNIT_SINGLE_DUAL_MEASURE, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_UNIT_TYPE_2D_3D_JOINT, 0)
                cmd.SetToggleString(4, PCDLRN.ENUM_FIELD_TYPES.FIELD_DIMENTIONAL_MEASURETYPE, 0)
                cmd.PutText("M", PCDLRN.ENUM_FIELD_TYPES.FIELD_UCL_LCL, 0)
                ' The bounds are written as text: sMax as the upper tolerance and sMin as the
                ' lower tolerance.
                cmd.PutText(sMax, PCDLRN.ENUM_FIELD_TYPES.UPPER_TOLERANCE, 0)
                cmd.PutText(sMin, PCDLRN.ENUM_FIELD_TYPES.LOWER_TOLERANCE, 0)
                ' The returned ID is the sFeatureName written above.
                Return cmd.ID

            Catch ex As Exception

                ' The error is shown as a warning and swallowed. Execution leaves the Try, and the
                ' function returns the empty string set at its start.
                System.Windows.MessageBox.Show(ex.Message, "ClsWriteFeaturesToPP - Schreibe_AbstandIXVIVAN", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Function


        ''' <summary>
        ''' Creates Vectorbinaermode like Vektoraufnahme
        ''' </summary>
        ''' <param name="cmd">Last command to write to PP, will be set to last written command</param>
        ''' <param name="curOPR">Operation to write the PP code</param> 
        Public Overloads Shared Sub Schreibe_VA_AlsGenericFeature(ByRef cmd As PCDLRN.Command, curOPR As CSV_OPR)

            Try

                ' The operation's CSV feature must exist. cmd.Parent is read before the check, so
                ' cmd must already be set.
                Dim oCsvFeat As ClsCSVFeature = curOPR.CSVFeature
                Dim oComms As PCDLRN.Commands = cmd.Parent

                If oCsvFeat Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                'Zunächst die Punkte erzeugen und danach die Vektorverbindung
                Dim sIDP1 As String = String.Empty 'Referenzpunkt
                Dim sIDP2 As String = String.Empty 'Sekundäres Feature, das ausgeglichen wird.
                Dim sIDP3 As String = String.Empty
                ' The writer is built from the operation and the module-level async worker. It
                ' writes the generic feature below.
                Dim clsWritePCDCommandsFromOPR As New NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR(curOPR, Module_GlobalDeclarations.m_AsyncWorker)

                'Das erste Feature das gewählt werden muss, ist der Bezug. 2.Feature ist das minimierte
                sIDP1 = curOPR.FeatureInExecutionOrder(0).IDFullNameInPP(oComms)
                ' Unlike VB, VE and VH, this method does not check the feature count; it reads
                ' indices 0 and 1 directly. IDs are resolved against oComms.
                sIDP2 = curOPR.FeatureInExecutionOrder(1).IDFullNameInPP(oComms)


                ' The second feature's ID is passed before the reference feature's ID, together
                ' with the value 1.
                clsWritePCDCommandsFromOPR.Schreibe_GenericFeatureForVA(cmd, sIDP2, sIDP1, 1)

                ' The quality criterion for the CSV feature follows the generic feature. No VW
                ' feature object is passed, and output is set to both.
                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, oCsvFeat, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIMOUTPUT_BOTH, Nothing)

            Catch ex As Exception

                System.Windows.MessageBox.Show(ex.Message, "Schreibe_VA_AlsGenericFeature", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Creates Distance of 2 generic (relative) Feature
        ''' </summary>
        ''' <param name="cmd">Last command to write to PP, will be set to last written command</param>
        ''' <param name="curOPR">Operation to write the PP code</param> 
        Public Overloads Shared Sub Schreibe_VB(ByRef cmd As PCDLRN.Command, curOPR As CSV_OPR)

            Try

                Dim oCsvFeat As ClsCSVFeature = curOPR.CSVFeature
                Dim oComms As PCDLRN.Commands = cmd.Parent

                If oCsvFeat Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                'Zunächst die Punkte erzeugen und danach die Vektorverbindung
                Dim sIDP1 As String = String.Empty 'Referenzpunkt
                Dim sIDP2 As String = String.Empty 'Sekundäres Feature, das ausgeglichen wird.
                Dim sIDP3 As String = String.Empty
                Dim clsWritePCDCommandsFromOPR As NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR = Nothing

                ' Exactly two features are supported. Any other count throws and is reported
                ' through the message box below.
                Select Case curOPR.FeatureInExecutionOrder.Count

                    Case 2

                        clsWritePCDCommandsFromOPR = New NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR(curOPR, Module_GlobalDeclarations.m_AsyncWorker)
                        ' In this method index 1 is used as P1 and index 0 as P2. IDs come from
                        ' Get_CurrentIDFromPartProgram against oComms, not IDFullNameInPP.
                        sIDP1 = curOPR.FeatureInExecutionOrder(1).Get_CurrentIDFromPartProgram(oComms)
                        sIDP2 = curOPR.FeatureInExecutionOrder(0).Get_CurrentIDFromPartProgram(oComms)

                        ' Only operation names containing "_VB" write anything. For other names
                        ' the writer is built but never used.
                        If curOPR.Name.Contains("_VB") Then

                            Dim cmdPunkt As PCDLRN.Command = Nothing

                            ' The projected point ID is derived from the operation name. For
                            ' example, operation "A_VB" gives "PP_A_VB".
                            Dim sIDProjPunkt As String = "PP_" & curOPR.Name

                            ' The projected point is built from P2 and P1. The returned command is
                            ' kept locally as the anchor for the distance.
                            cmdPunkt = clsWritePCDCommandsFromOPR.Schreibe_ProjezierterPunkt(cmd, sIDProjPunkt, sIDP2, sIDP1)

                            ' A 3D distance named after the operation is written after the
                            ' projected point. It runs from the point's ID to P2, with no axis.
                            Schreibe_DMISLikeToPP.Schreibe_Abstand(cmdPunkt, curOPR.Name, cmdPunkt.ID, sIDP2, curOPR.CSVFeature, "3D", "NONE")

                        End If

                    Case Else

                        Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)

                End Select


            Catch ex As Exception

                System.Windows.MessageBox.Show(ex.Message, "Schreibe_VB", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Writes align
        ''' </summary>
        ''' <param name="cmd">Command to write PP code</param>
        ''' <param name="curOPR">Operation</param> 
        Public Overloads Shared Sub Schreibe_VE(ByRef cmd As PCDLRN.Command, curOPR As CSV_OPR)

            Try

                Dim oCsvFeat As ClsCSVFeature = curOPR.CSVFeature
                Dim oComms As PCDLRN.Commands = cmd.Parent

                If oCsvFeat Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                Dim sIDP1 As String = String.Empty 'Referenzpunkt
                Dim sIDP2 As String = String.Empty 'Sekundäres Feature, das ausgeglichen wird.
                Dim sIDP3 As String = String.Empty
                ' Only operations with exactly two features are handled. Other counts throw and
                ' reach the message box.
                Select Case curOPR.FeatureInExecutionOrder.Count

                    Case 2

                        Dim clsWritePCDCommandsFromOPR As New NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR(curOPR, Module_GlobalDeclarations.m_AsyncWorker)
                        '--------------------------------------------------------------------------------------
                        'ALAIGN BEGIN
                        '--------------------------------------------------------------------------------------
                        sIDP1 = curOPR.FeatureInExecutionOrder(1).IDFullNameInPP
                        ' IDFullNameInPP is used here without the command collection, unlike in
                        ' VA. Index 1 becomes P1 and index 0 becomes P2.
                        sIDP2 = curOPR.FeatureInExecutionOrder(0).IDFullNameInPP

                        ' The alignment, quality criterion and recall are only written when the
                        ' operation name contains "_VE".
                        If curOPR.Name.Contains("_VE") Then

                            ' The alignment for the operation is written first, so the quality
                            ' criterion and recall that follow come after it.
                            WriteAusrichtungNS.Module_RMEASAusrichtung.Schreibe_AlignmentForVE(cmd, curOPR)

                            ' A fresh VW feature object is handed to the quality criterion call.
                            ' Afterwards its start-location ID is set to the operation name.
                            Dim oVWFeature As New ClsVWFeature

                            Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curOPR.CSVFeature, oVWFeature, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIMOUTPUT_BOTH, Nothing)

                            'recall ID aus RDIM übernehmen
                            oVWFeature.ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID = curOPR.Name

                            ' Recalling the "WKS" alignment is the last step, after the alignment
                            ' and its quality criterion.
                            Schreibe_DMISLikeToPP.Schreibe_RecallAlignmentInternal(cmd, "WKS", curOPR.CSVFeature)

                        End If

                    Case Else

                        Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)

                End Select

            Catch ex As Exception

                System.Windows.MessageBox.Show(ex.Message, "Schreibe_VE", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Creates a projected point from 2 generic features and its distance
        ''' </summary>
        ''' <param name="cmd">Command to write to PP, is set as last written command</param>
        ''' <param name="curOPR">Operation to write to PP</param>
        Public Overloads Shared Sub Schreibe_VH(ByRef cmd As PCDLRN.Command, curOPR As CSV_OPR)

            Try

                Dim oCsvFeat As ClsCSVFeature = curOPR.CSVFeature
                Dim oComms As PCDLRN.Commands = cmd.Parent

                If oCsvFeat Is Nothing Then Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")

                'Zunächst die Punkte erzeugen und danach die Vektorverbindung
                Dim sIDP1 As String = String.Empty 'Referenzpunkt
                Dim sIDP2 As String = String.Empty 'Sekundäres Feature, das ausgeglichen wird.
                Dim sIDP3 As String = String.Empty
                Dim clsWritePCDCommandsFromOPR As NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR = Nothing

                ' As in VB and VE, only exactly two features are handled; other counts throw.
                Select Case curOPR.FeatureInExecutionOrder.Count
                    Case 2

                        clsWritePCDCommandsFromOPR = New NS_WritePCDCommandsFromOPR.ClsWritePCDCommandsFromOPR(curOPR, Module_GlobalDeclarations.m_AsyncWorker)
                        sIDP1 = curOPR.FeatureInExecutionOrder(1).IDFullNameInPP
                        ' As in VE, index 1 becomes P1 and index 0 becomes P2, both taken from
                        ' IDFullNameInPP.
                        sIDP2 = curOPR.FeatureInExecutionOrder(0).IDFullNameInPP

                        ' This method writes only for operation names containing "_VH". Any other
                        ' name writes nothing.
                        If curOPR.Name.Contains("_VH") Then

                            Dim cmdPunkte As PCDLRN.Command = Nothing
                            ' Unlike VB, the projected point ID is built from P2's ID, not the
                            ' operation name. For example, P2 "P2" gives "PP_P2".
                            cmdPunkte = clsWritePCDCommandsFromOPR.Schreibe_ProjezierterPunkt(cmd, "PP_" & sIDP2, sIDP2, sIDP1)
                            ' The 3D distance is named after the operation. It runs from the
                            ' projected point to P2, with no axis.
                            Schreibe_DMISLikeToPP.Schreibe_Abstand(cmdPunkte, curOPR.Name, cmdPunkte.ID, sIDP2, curOPR.CSVFeature, "3D", "NONE")

                        End If

                    Case Else

                        Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)

                End Select


            Catch ex As Exception

                ' Errors are shown as warnings and not rethrown, so the caller continues with cmd
                ' as it stood.
                System.Windows.MessageBox.Show(ex.Message, "Schreibe_VH", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)

            End Try

        End Sub

    End Class

End Namespace
