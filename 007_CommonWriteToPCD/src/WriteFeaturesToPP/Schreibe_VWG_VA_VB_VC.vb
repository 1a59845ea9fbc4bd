' Writes measurement and construction commands into a PCDLRN part-program command list, driven by
' CSV features and operations (CSV_OPR). ClsSchreibeDmisLikeVWG writes an offset point and its
' dimension for a VWG_ZZ feature. ClsSchreibeTip inserts a tip command with a shank vector after a
' feature command, and removes it again if it would not change the active tip. ClsSchreibeVx picks
' a writer by operation type; its two-feature writers turn the first two features in execution
' order into projected points, constructions and dimensions. Each writer shares the command
' reference `cmd` by reference and reports any exception in a warning message box instead of
' passing it on.
Option Explicit On

Imports System.Windows
Imports PCDLRN
Imports Common.Math.WAI
Imports Point = Common.Math.WAI.Point
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR
Imports Common.WriteToPCD.WriteAusrichtungNS
Imports Common.PCDWrapper
Imports Common.CommonEnumerations
Imports Common.wpfAddProbe.ViewModel

Namespace WriteFeaturesToPP
''' <summary>
''' Writes the commands for one VWG_ZZ feature; it holds no state of its own.
''' </summary>
Public Class ClsSchreibeDmisLikeVWG
    Sub New()
        Dim o As String = String.Format("{0} - Sub New()", "ClsSchreibeDmisLikeVWG")

    End Sub
    ''' <summary>
    ''' The reference name comes from the feature's MST parameters, and the reference is looked up
    ''' among all features and operations in execution order. The offset point is then written
    ''' against that reference, followed by the dimension for the feature. A missing reference stops
    ''' the method after a warning, before any command is written.
    ''' </summary>
    Public Sub SchreibeZZ(ByRef cmd As Command, curCSVFeature As ClsCSVFeature)
        ' Used as the caption of the error message box in the Catch block.
        Dim o As String = String.Format("{0} - {1}", "ClsSchreibeDmisLikeVWG", "SchreibeZZ")
        Try

            Dim coll As Commands = cmd.Parent
            Dim PCDApp As PCDLRN.Application

            Dim CSVFeature As ClsCSVFeature
            Dim SymPlaneRef As String

            ' The insertion point is moved after cmd only when m_IsXMLFileAskedFor is False;
            ' otherwise new commands go wherever the insertion point already stands.
            If m_IsXMLFileAskedFor = False Then
                coll.InsertionPointAfter(cmd)
                PCDApp = coll.Parent.Parent.Parent

            End If
            ' Stays empty if no VWG_MEASURE_REF parameter exists; if several exist, the last one
            ' in the loop wins.
            SymPlaneRef = String.Empty
            For Each para As oParamPair In curCSVFeature.MST.ParamPairs
                Select Case para.ParamName
                    Case Is = "VWG_MEASURE_REF"
                        SymPlaneRef = para.ParamValue
                    Case Else
                End Select
            Next
            Dim tmpCSVFeatureOrOPR As ICSVFeature
            tmpCSVFeatureOrOPR = m_AllCSVFeatures.FindCSVFeatureOrOPRByName(SymPlaneRef, m_AllCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder)

            ' Nothing is written when the reference cannot be found; the user only gets the
            ' warning.
            If tmpCSVFeatureOrOPR Is Nothing Then
                MessageBox.Show("Can't find reference feature for VWG_ZZ - " & curCSVFeature.CSVFeatureName, "VWG_ZZ - Missing Reference", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            ' The lookup can return either a feature or an operation; for an operation, its own
            ' CSVFeature is used as the reference. If it is neither, CSVFeature stays Nothing and
            ' is passed on as such.
            CSVFeature = TryCast(tmpCSVFeatureOrOPR, ClsCSVFeature)
            If CSVFeature Is Nothing Then
                Dim opr = TryCast(tmpCSVFeatureOrOPR, CSV_OPR)
                If opr IsNot Nothing Then
                    CSVFeature = opr.CSVFeature
                End If
            End If


            '3. Erzeuge konstruierten Punkt mit Z - Offset
            Schreibe_DMISLikeToPP.Schreibe_ConstructedPoint_Offset_VWG_ZZ(cmd, curCSVFeature, CSVFeature)

            '4. Ausgabe von Abstand VWG_ZZ
            Dim curCSVFeatureClone As ClsCSVFeature
            ' A clone is renamed so the dimension refers to the ID of the command cmd points at
            ' after step 3, while the caller's feature keeps its own name. If Clone does not yield
            ' a ClsCSVFeature, the next line throws and the Catch block reports it.
            curCSVFeatureClone = TryCast(curCSVFeature.Clone, ClsCSVFeature)
            curCSVFeatureClone.CSVFeatureName = cmd.ID
            Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeatureClone, Nothing, 2, curCSVFeature.ID)

        Catch ex As Exception
            MessageBox.Show(ex.Message, o, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub



End Class


#Region "Schreibe_VA_VB_VC"
''' <summary>
''' Adds a tip-change command after a feature command, with its shank vector taken from the
''' operation.
''' </summary>
Public Class ClsSchreibeTip
    Sub New()
        Dim o As String = String.Format("{0} - Sub New()", "ClsSchreibeTip")

    End Sub
    ''' <summary>
    ''' This method will add the TIP based on the direction (I,J,K) of the pre-defined normal
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="curOPR"></param>
    ''' <remarks></remarks>
    Public Sub BasedOnOPR(CSVFeatures As ClsCSVFeatures, ByRef cmd As Command, curOPR As CSV_OPR)
        Dim s1 As DateTime '' Performancemessung
        Dim s2 As DateTime '' Performancemessung
        Dim zeit As New TimeSpan
        Try
            Dim CompanyEnum As ENUM_COMPANIES = CSVFeatures.CSVSettings.Firma
            Dim curCMDS As Commands = cmd.Parent
            s1 = DateTime.Now

            '************Festlegung_der_Tip-Richtung*****
            If curOPR.CSVFeature.IsInReplaceByFeatureMode = True Then Exit Sub

            ' For this company setting the branch is empty, so no tip command is ever written.
            If CompanyEnum = ENUM_COMPANIES.This Then
            Else
                If CSVFeatures.CSVSettings.IsWriteTip = False Then Exit Sub
                If VerifyIf.IsLaserProbeActive(cmd) Then
                    Exit Sub
                End If

                ' A Nothing vector means the operation has no tip direction, and no command is
                ' added.
                Dim tip_vektor As Vektor3 = ClsWriteFeaturesToPP.Get_TheTipShankVectorForTheOPR(curOPR)
                If tip_vektor IsNot Nothing Then
                    ' Places the new tip command directly after the feature command.
                    curCMDS.InsertionPointAfter(cmd)
                    Dim lastComentID As String = String.Empty
                    ' Remembers the tip ID active before the insertion, so a command that
                    ' reselects the same tip can be detected.
                    If cmd.IsActiveTip Then
                        lastComentID = cmd.ActiveTipCommand.TipID
                    End If
                    ' Because cmd is ByRef, the caller's reference now points at the new tip
                    ' command, if it is kept, instead of the feature command it passed in.
                    Dim prevCmd As Command = cmd
                    cmd = curCMDS.Add(60, True) 'Achtung cmd wird ersetzt!
                    With cmd.ActiveTipCommand
                        .SetShankVector(tip_vektor.I, tip_vektor.J, tip_vektor.K)
                        Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curOPR.ArmAssignment, False)
                        ' The new command's tip ID follows from the shank vector. If it equals the
                        ' tip already active (for example both are the same ID), the command would
                        ' change nothing: it is removed and cmd is restored to the original
                        ' feature command. Otherwise it is wrapped and recorded in the operation's
                        ' RecentAddedCommandsList.
                        If String.Equals(.TipID, lastComentID) Then
                            cmd.Remove()
                            cmd = prevCmd
                        Else
                            Dim curCommandgWrap As New ClsCommandWrapper(cmd, Nothing)
                            curOPR.RecentAddedCommandsList.Add(curCommandgWrap)
                        End If

                    End With
                End If
                s2 = DateTime.Now
                zeit = New TimeSpan(s2.Ticks - s1.Ticks)
            End If

        Catch ex As Exception

            Windows.MessageBox.Show(ex.Message, "Module SchreibeTip - BasedOnOPR", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

End Class
#End Region

#Region "Schreibe_VA_VB_VC"
''' <summary>
''' Holds only shared writers; there is no instance state.
''' </summary>
Public Class ClsSchreibeVx


    ''' <summary>
    ''' Dispatches on curOPR.OperationType; types not listed write nothing. A missing CSV feature
    ''' raises an exception that the Catch block shows as a warning.
    ''' </summary>
    Shared Sub Schreibe_VWG_VA_VB_VC(ByRef cmd As Command, curOPR As CSV_OPR)
        Try
            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature

            If curCSVFeature Is Nothing Then
                Throw New Exception("Can find CSV feature: '" & curOPR.Name & "'")
            Else
                Select Case curOPR.OperationType
                    Case "DIST" 'IPP-1026
                        ' A DIST operation already present in the part program is skipped, so its
                        ' distance dimensions are not written twice.
                        If curOPR.IsAlreadyPresentInPP Then
                            Exit Sub
                        End If
                        '1. abstand X
                        Schreibe_DMISLikeToPP.Schreibe_AlleVierAbstandMerkmale(cmd, curOPR, curCSVFeature, False)
                    Case "SYM" '' curCSVFeature.VWGType = "VWG_MID" and auch "CONST_VFAB_MID" Sowie "VWG_MID" In der Version IPP-101????
                        ' The nominal mid point and vector come from the feature's own
                        ' coordinates, converted with CDbl; a non-numeric value throws and is
                        ' reported.
                        Dim pt As New Point(CDbl(curCSVFeature.X), CDbl(curCSVFeature.Y), CDbl(curCSVFeature.Z))
                        Dim vek As New Vektor3(CDbl(curCSVFeature.I), CDbl(curCSVFeature.J), CDbl(curCSVFeature.K))
                        ' The names read here are replaced below by the names the first two
                        ' features in execution order carry in the part program. Fewer than two
                        ' features makes the indexing throw.
                        Dim P1Ref As String = curOPR.Features(0)
                        Dim P2Ref As String = curOPR.Features(1)
                        Dim csvFeature1 As ClsCSVFeature = curOPR.FeatureInExecutionOrder(0)
                        Dim csvFeature2 As ClsCSVFeature = curOPR.FeatureInExecutionOrder(1)
                        P1Ref = GiveMe.TheFeatureNameFromPartProgram(csvFeature1, cmd.Parent)
                        P2Ref = GiveMe.TheFeatureNameFromPartProgram(csvFeature2, cmd.Parent)

                        ' The constructed mid point is written first, so the dimension that
                        ' follows refers to it.
                        ClsSharedSchreibeFeature.CONST_MID_POINT(cmd, pt, vek, P1Ref, P2Ref, curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                        '2. Ausgabe von Abstand VWG_VA
                        Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, 2, Nothing)
                    Case "PLN" '' curCSVFeature.VWGType = "VWG_BF"

                        ' A plane is constructed from the operation, followed by its dimension.
                        Schreibe_DMISLikeToPP.Schreibe_CONST_BF_PLANE(cmd, curOPR, curCSVFeature.ArmAssignment)

                        '2. Ausgabe von Abstand VWG_VB
                        Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, 2, Nothing)
                    Case "VWG_DIST_PT_PLN" '' curCSVFeature.VWGType = "VWG_PUNKT_ZU_BF_AB" '' 3. Abstand vom Punkt zur Bezugsfläche (VB)
                        Schreibe_VB(cmd, curOPR)
                    Case "VWG_REF" ' Case VWGType = "VWG_CENTER_AXIS" Then    'IPP-1026

                        Schreibe_VE(cmd, curOPR)
                    ' The first feature in execution order is the circle, whose part-program ID is
                    ' the origin; the second is the reference feature that supplies the second
                    ' input.
                    Case "PROJ", "CUT" 'VWG_PROJEKTION_AUF_KONTUR


                        Dim ursprung As String
                        Dim normale As String

                        Dim curCSVKreis As ClsCSVFeature = CType(curOPR.FeatureInExecutionOrder(0), ClsCSVFeature)
                        Dim CurBezugsKreis As ClsCSVFeature = CType(curOPR.FeatureInExecutionOrder(1), ClsCSVFeature)

                        ursprung = curCSVKreis.Get_CurrentIDFromPartProgram(cmd.Parent)
                        normale = CurBezugsKreis.Get_CurrentIDFromPartProgram(cmd.Parent)

                        Dim KreisList As New List(Of String)
                        Dim VBAbstand As New ClsVWFeature

                        Dim curProjezierterPunkt As Object = curCSVKreis.Clone
                        ' A clone is used so the renamed construction does not change
                        ' curOPR.CSVFeature.
                        Dim curproj As ClsCSVFeature = TryCast(curOPR.CSVFeature.Clone, ClsCSVFeature)

                        Select Case curOPR.OperationType
                            Case "CUT"
                                ' A construction from the circle is written under the name CLI_
                                ' plus the circle name. A second construction from that point and
                                ' the reference, named IP_ plus the feature name, then gets the
                                ' dimension.
                                Dim id_clip As String = "CLI_" & curCSVKreis.CSVFeatureName
                                ' ''Anhand von Kreis Punktuebertrag

                                KreisList.Add(ursprung)
                                Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, 545, KreisList, curOPR.ArmAssignment, id_clip, curOPR.CSVFeature, New List(Of PutTextItem), False)

                                'clip ist Punkt auf Kontur
                                KreisList.Clear()
                                KreisList.Add(id_clip)
                                KreisList.Add(normale)
                                curproj.CSVFeatureName = "IP_" & curproj.CSVFeatureName
                                Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, 516, KreisList, curOPR.ArmAssignment, curproj.CSVFeatureName, curOPR.CSVFeature, New List(Of PutTextItem), False)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curproj, VBAbstand, 2, curOPR.Name)
                            Case "PROJ"

                                ' A plane is cast from the reference feature, and the command cmd
                                ' points at afterwards is renamed CPL_ plus the reference name.
                                ' That plane and the circle feed the PP_ construction, and the
                                ' dimension is written against the PP_ name.
                                Schreibe_DMISLikeToPP.Schreibe_CONST_CAST_PLANE(cmd, CurBezugsKreis, CurBezugsKreis.ArmAssignment)
                                cmd.ID = "CPL_" & CurBezugsKreis.CSVFeatureName

                                ' ''Anhand von Kreis Punktuebertrag

                                KreisList.Add(ursprung)
                                KreisList.Add(cmd.ID)
                                Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, 512, KreisList, curOPR.ArmAssignment, "PP_" & curCSVKreis.CSVFeatureName, curOPR.CSVFeature, New List(Of PutTextItem), False)
                                curproj.CSVFeatureName = "PP_" & curCSVKreis.CSVFeatureName
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curproj, VBAbstand, 2, curOPR.Name)
                        End Select
                        'IPP-814
                        VBAbstand.ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID = curOPR.Name

                End Select
            End If
        Catch ex As Exception

            Windows.MessageBox.Show(ex.Message, "Schreibe_VA_VB_VC", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Requires exactly two features in execution order: item 0 is the point and item 1 the
    ''' reference plane, both resolved to their current part-program IDs. Only operations whose name
    ''' contains "_VB" produce output: a projected point named PP_ plus the operation name, then a
    ''' 3D distance between it and the original point. Any other feature count raises "Not yet
    ''' supported".
    ''' </summary>
    Shared Sub Schreibe_VB(ByRef cmd As Command, curOPR As CSV_OPR)
        Try
            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature
            Dim coll As Commands = cmd.Parent

            If curCSVFeature Is Nothing Then
                Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")
            Else
                Dim textVWG_BF As String = String.Empty
                Dim textVWG_Point As String = String.Empty

                Dim ergebnis = String.Empty
                Dim WriteVOpr As ClsWritePCDCommandsFromOPR
                Dim ref1 As Integer

                ref1 = curOPR.FeatureInExecutionOrder.Count
                If ref1 = 2 Then
                    ' The writer works on this operation and uses the shared m_AsyncWorker.
                    WriteVOpr = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                    textVWG_BF = curOPR.FeatureInExecutionOrder.Item(1).Get_CurrentIDFromPartProgram(coll)
                    textVWG_Point = curOPR.FeatureInExecutionOrder.Item(0).Get_CurrentIDFromPartProgram(coll)
                    If curOPR.Name.Contains("_VB") Then
                        Dim cmd1 As Command = Nothing
                        Dim temp As String = "PP_" & curOPR.Name
                        cmd1 = WriteVOpr.Schreibe_ProjezierterPunkt(cmd, temp, textVWG_Point, textVWG_BF)

                        ' The distance is written relative to cmd1, the returned projected-point
                        ' command, and uses that command's ID as its first feature.
                        Schreibe_DMISLikeToPP.Schreibe_Abstand(cmd1, curOPR.Name, cmd1.ID, textVWG_Point, curOPR.CSVFeature, "3D", "NONE")
                    End If
                Else
                    Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)
                End If


            End If
        Catch ex As Exception

            Windows.MessageBox.Show(ex.Message, "Schreibe_VB", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Requires exactly two features in execution order, otherwise raises "Not yet supported". For
    ''' names containing "_VE" it writes an alignment for the operation, then the dimension under
    ''' that alignment. Finally it recalls the "WKS" alignment, so commands written afterwards are
    ''' not measured in the VE alignment; swapping these steps would measure the dimension in the
    ''' wrong system.
    ''' </summary>
    Shared Sub Schreibe_VE(ByRef cmd As Command, curOPR As CSV_OPR)
        Try
            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature
            Dim coll As Commands = cmd.Parent

            If curCSVFeature Is Nothing Then
                Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")
            Else
                Dim OPR_Feature_1 As String = String.Empty
                Dim OPR_Feature_2 As String = String.Empty


                Dim OPR_Feature_Mid_2_line As String = String.Empty
                Dim WriteVOpr As ClsWritePCDCommandsFromOPR
                Dim ref1 As Integer
                ref1 = curOPR.FeatureInExecutionOrder.Count
                If ref1 = 2 Then
                    WriteVOpr = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                    OPR_Feature_1 = curOPR.FeatureInExecutionOrder.Item(1).IDFullNameInPP
                    OPR_Feature_2 = curOPR.FeatureInExecutionOrder.Item(0).IDFullNameInPP

                    If curOPR.Name.Contains("_VE") Then
                        'anhand des Alignment welches mit Hilfe eines CUT über den Bogen gelegt wurde wird der Wert berechnet.
                        Module_RMEASAusrichtung.Schreibe_AlignmentForVE(cmd, curOPR)

                        Dim VerAbstand As New ClsVWFeature
                        ' VerAbstand is passed to the dimension writer; afterwards its start
                        ' location is tied to the operation name.
                        Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curOPR.CSVFeature, VerAbstand, 2, Nothing)

                        'IPP-814
                        VerAbstand.ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID = curOPR.Name

                        Schreibe_DMISLikeToPP.Schreibe_RecallAlignmentInternal(cmd, "WKS", curOPR.CSVFeature)
                    End If
                Else
                    Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)
                End If


            End If
        Catch ex As Exception

            Windows.MessageBox.Show(ex.Message, "Schreibe_VE", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Works like Schreibe_VB, but takes the names from IDFullNameInPP rather than looking them up
    ''' in the part program. Item 0 is the point and item 1 the reference.
    ''' </summary>
    Shared Sub Schreibe_VH(ByRef cmd As Command, curOPR As CSV_OPR)
        Try
            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature
            Dim coll As Commands = cmd.Parent

            If curCSVFeature Is Nothing Then
                Throw New Exception("Can't find CSV feature: '" & curOPR.Name & "'")
            Else
                Dim OPR_Feature_1 As String = String.Empty
                Dim OPR_Feature_2 As String = String.Empty


                Dim OPR_Feature_Mid_2_line As String = String.Empty
                Dim WriteVOpr As ClsWritePCDCommandsFromOPR
                Dim ref1 As Integer
                ref1 = curOPR.FeatureInExecutionOrder.Count
                If ref1 = 2 Then
                    WriteVOpr = New ClsWritePCDCommandsFromOPR(curOPR, m_AsyncWorker)
                    OPR_Feature_1 = curOPR.FeatureInExecutionOrder.Item(1).IDFullNameInPP
                    OPR_Feature_2 = curOPR.FeatureInExecutionOrder.Item(0).IDFullNameInPP

                    ' Only names containing "_VH" produce output. Here the projected point is
                    ' named after the point feature, not after the operation.
                    If curOPR.Name.Contains("_VH") Then
                        Dim cmd1 As Command = Nothing
                        ' For a point named P1 the projected point becomes PP_P1, and the distance
                        ' is measured from it to P1.
                        cmd1 = WriteVOpr.Schreibe_ProjezierterPunkt(cmd, "PP_" & OPR_Feature_2, OPR_Feature_2, OPR_Feature_1)
                        Schreibe_DMISLikeToPP.Schreibe_Abstand(cmd1, curOPR.Name, cmd1.ID, OPR_Feature_2, curOPR.CSVFeature, "3D", "NONE")
                    End If
                Else
                    Throw New Exception("Not yet supported :  " & curOPR.FeatureInExecutionOrder.Count)
                End If

            End If
        Catch ex As Exception

            Windows.MessageBox.Show(ex.Message, "Schreibe_VH", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub




End Class
#End Region

End Namespace
