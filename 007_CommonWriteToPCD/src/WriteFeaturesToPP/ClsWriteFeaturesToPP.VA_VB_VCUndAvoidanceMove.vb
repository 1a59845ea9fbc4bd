' Writes CSV operations and features into a part program through the command cursor cmd, which is
' passed ByRef so each writer can move it forward for the next one. Schreibe_VA_VB_VC picks
' construction and dimension writers by operation type. Write_AvoidanceMove inserts a
' point-to-point move offset along the feature vector, and its overload first swaps in a computed
' path point. Create_TheStructuredStartLabels writes the _S/_SK and _EK/_E labels that
' Write_AvoidanceMove later finds by name, so the moves land between each pair. Errors are shown
' in a message box and are not rethrown.
Imports Common.Math.WAI

Imports System.Windows
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.WriteToPCD.ClsWritePartProgram

Namespace WriteFeaturesToPP
Partial Public Class ClsWriteFeaturesToPP

    ''' <summary>
    ''' Chooses a writer from the OperationType string. Unknown types write nothing. Any exception,
    ''' including a missing CSV feature, ends up in the Catch, so the caller goes on with cmd
    ''' wherever the last writer left it.
    ''' </summary>
    Public Shared Sub Schreibe_VA_VB_VC(ByRef cmd As PCDLRN.Command, ByVal curOPR As CSV_OPR)
        Try

            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature
            ' A missing feature stops the whole operation, and its name appears in the message box
            ' raised by the Catch.
            If (IsNothing(curCSVFeature)) Then
                Throw New System.Exception("Can't find CSV feature: '" + curOPR.Name + "'")
            End If


            Select Case curOPR.OperationType
                Case "DIST"

                    ' A DIST already present in the program is skipped, so rewriting the program
                    ' does not add the four distance features twice.
                    If curOPR.IsAlreadyPresentInPP Then
                        Exit Sub
                    End If

                    Schreibe_AlleVierAbstandMerkmale(cmd, curOPR, curCSVFeature, False)

                Case "SYM"
                    ' Location and axis of the midpoint come from the operation's own CSV feature,
                    ' not from the two source features.
                    Dim ipLocation As New WAI.Point(curCSVFeature.X, curCSVFeature.Y, curCSVFeature.Z)
                    Dim ivEchtRotationsAchse As New WAI.Vektor3(curCSVFeature.I, curCSVFeature.J, curCSVFeature.K)
                    ' Features must hold at least two entries, otherwise the index raises an
                    ' exception that the Catch reports.
                    Dim sFstFeatureID As String = curOPR.Features(0)
                    Dim sSndFeatureID As String = curOPR.Features(1)

                    Dim cmdFstFeature As ClsCSVFeature = curOPR.FeatureInExecutionOrder(0)
                    Dim cmdSndFeature As ClsCSVFeature = curOPR.FeatureInExecutionOrder(1)

                    ' The two IDs are resolved against the part program in execution order, so the
                    ' midpoint refers to features under the names they currently have there.
                    sFstFeatureID = GiveMe.TheFeatureNameFromPartProgram(cmdFstFeature, cmd.Parent)
                    sSndFeatureID = GiveMe.TheFeatureNameFromPartProgram(cmdSndFeature, cmd.Parent)


                    Call ClsSharedSchreibeFeature.CONST_MID_POINT(cmd, ipLocation, ivEchtRotationsAchse, sFstFeatureID, sSndFeatureID, curCSVFeature.CSVFeatureName, curCSVFeature.ArmAssignment)
                    ' The distance dimension is written after the construction, so it follows it
                    ' in the program.
                    Call Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.PIA_DO_DIST, Nothing)

                Case "PLN"
                    ' The best-fit plane is written first, and its distance criterion comes after
                    ' it.
                    Schreibe_CONST_BF_PLANE(cmd, curOPR, curCSVFeature.ArmAssignment)
                    Call Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.PIA_DO_DIST, Nothing)

                Case "VWG_DIST_PT_PLN"

                    Schreibe_VB(cmd, curOPR)

                Case "VWG_REF"

                    Schreibe_VE(cmd, curOPR)

                Case "PROJ", "CUT"
                    'Typischerweise gibt es immer nur eine Variante, um eine »Projektion« zu bilden:
                    'VA1 (PROJ) mit irgendwelchen eben Bohrungen im EXTR

                    Dim strIDOfFirstMeasuredFeature, strIDOfSecondMeasuredFeature As String


                    ' Both CUT and PROJ need two features in execution order: the first is the
                    ' measured hole and the second is the target it is cut with or projected onto.
                    Dim cmdFstFeature As ClsCSVFeature = curOPR.FeatureInExecutionOrder(0)
                    Dim cmdSndFeature As ClsCSVFeature = curOPR.FeatureInExecutionOrder(1)

                    ' These IDs are read from the program so the constructions below refer to the
                    ' names actually written.
                    strIDOfFirstMeasuredFeature = cmdFstFeature.Get_CurrentIDFromPartProgram(cmd.Parent)
                    strIDOfSecondMeasuredFeature = cmdSndFeature.Get_CurrentIDFromPartProgram(cmd.Parent)


                    Dim clsCircle_MeasuredHole_EXTRUDE As New List(Of String)
                    Dim VWG_DIST_ProjectionLine As New ClsVWFeature
                    Dim clsSecndFeatureClone As ClsCSVFeature
                    Dim clsProjectedFeature As ClsCSVFeature
                    Dim CONST_CAST_PLANEID As String
                    Dim strPROJ_Type As String

                    clsSecndFeatureClone = cmdFstFeature.Clone

                    ' The IP_/PP_ renaming below goes to the result of Clone, not to
                    ' curOPR.CSVFeature itself.
                    clsProjectedFeature = TryCast(curOPR.CSVFeature.Clone, ClsCSVFeature)

                    strPROJ_Type = curOPR.OperationType

                    Select Case strPROJ_Type

                        Case "CUT"


                            Dim sCircleEXTFeatureName As String
                            ' Example: a first feature named H1 gives an extruded circle named
                            ' CLI_H1, built from the measured ID of H1.
                            sCircleEXTFeatureName = "CLI_" & cmdFstFeature.CSVFeatureName
                            clsCircle_MeasuredHole_EXTRUDE.Add(strIDOfFirstMeasuredFeature)

                            ' Zeichen einschreiben

                            Schreibe_CONST_FEATURE(cmd, OBTYPE.OB_CIRCLE_EXTR_CP, clsCircle_MeasuredHole_EXTRUDE, curOPR.ArmAssignment, sCircleEXTFeatureName, curOPR.CSVFeature, New List(Of PutTextItem), False)

                            ' The same input list is reused. It is cleared so the intersection
                            ' gets exactly two inputs: the extrusion by its new name and the
                            ' second feature.
                            clsCircle_MeasuredHole_EXTRUDE.Clear()

                            clsCircle_MeasuredHole_EXTRUDE.Add(sCircleEXTFeatureName)
                            clsCircle_MeasuredHole_EXTRUDE.Add(strIDOfSecondMeasuredFeature)

                            'Die Funktion soll das Projektionsobjekt einschreiben

                            clsProjectedFeature.CSVFeatureName = "IP_" & clsProjectedFeature.CSVFeatureName 'Interzeptionspunkt

                            ' The intersection point is named IP_ plus the operation feature name,
                            ' and the dimension below uses the renamed clone so it refers to that
                            ' point.
                            Schreibe_CONST_FEATURE(cmd, OBTYPE.OB_INTERSECT_LINE, clsCircle_MeasuredHole_EXTRUDE, curOPR.ArmAssignment, clsProjectedFeature.CSVFeatureName, curOPR.CSVFeature, New List(Of PutTextItem), False)


                            'Bestimmter DIST mit DimID, ValueLabel und ToleranzLabel von Merkmal curCSVFeature

                            Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, clsProjectedFeature, VWG_DIST_ProjectionLine, PCDLRN.ENUM_DIM_OUTPUTTYPE.PIA_DO_DIST, curOPR.Name)



                        ' PROJ builds a cast plane from the second feature, then projects the
                        ' first feature onto it.
                        Case "PROJ"

                            'PROJ soll wie ein Schnitt aussehen. Komplett CUT ersetzen wäre aber nicht dumm.
                            Call Schreibe_CONST_CAST_PLANE(cmd, cmdSndFeature, cmdSndFeature.ArmAssignment)

                            ' The cast plane command is renamed to CPL_ plus the second feature
                            ' name. Its ID is read back so the projection can refer to the plane
                            ' by that name.
                            cmd.ID = "CPL_" & cmdSndFeature.CSVFeatureName
                            CONST_CAST_PLANEID = cmd.ID

                            clsCircle_MeasuredHole_EXTRUDE.Add(strIDOfFirstMeasuredFeature)
                            clsCircle_MeasuredHole_EXTRUDE.Add(CONST_CAST_PLANEID)
                            Call Schreibe_CONST_FEATURE(cmd, OBTYPE.OB_PROJECT_ON, clsCircle_MeasuredHole_EXTRUDE, curOPR.ArmAssignment, "PP_" & cmdFstFeature.CSVFeatureName, curOPR.CSVFeature, New List(Of PutTextItem), False)
                            clsProjectedFeature.CSVFeatureName = "PP_" & cmdFstFeature.CSVFeatureName


                            Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, clsProjectedFeature, VWG_DIST_ProjectionLine, PCDLRN.ENUM_DIM_OUTPUTTYPE.PIA_DO_DIST, curOPR.Name)

                        Case Else

                    End Select

                    ' Runs after either branch, and also for an unknown projection type. It sets
                    ' the start location ID on the dimension object to the operation name.
                    VWG_DIST_ProjectionLine.ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID = curOPR.Name
            End Select

        Catch ex As System.Exception
            System.Windows.MessageBox.Show(ex.Message, NameOf(Schreibe_VA_VB_VC), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writing the avoidance moves at the start of the Feature: before_start point and at the end of the feature: after end point
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="curCSVFeature"></param>
    ''' <param name="AutoMoveType"></param>
    Public Shared Sub Write_AvoidanceMove(ByRef cmd As PCDLRN.Command, ByVal curCSVFeature As ClsCSVFeature, ByVal AutoMoveType As ENUM_AUTOMOVE)
        ' Filtering happens in this order: company, then PCD auto feature, then a null cmd. Only
        ' after that is the insertion point moved.
        Try

            Dim currentCompany As ENUM_COMPANIES = curCSVFeature.Parent.CSVSettings.Firma


            ' The listed companies never get avoidance moves. Zallevia, MELLETOR and MDordator skip
            ' them only for the VWG_CO strategy. All other companies fall through to the checks
            ' below.
            Select Case currentCompany

                Case Is = ENUM_COMPANIES.ennGarvaTro, ENUM_COMPANIES.eDorlatorSyvatec, ENUM_COMPANIES.eLMRalrovikMelbedor, ENUM_COMPANIES.eMAN, ENUM_COMPANIES.eMAX

                    Exit Sub

                Case Is = ENUM_COMPANIES.eZallevia, ENUM_COMPANIES.eVW, ENUM_COMPANIES.eMDordator

                    Dim MessStrategy As String = curCSVFeature.Get_MessStrategyFromStandardPart

                    If MessStrategy = "VWG_CO" Then Exit Sub

            End Select

            'nothing happens if the feature is written as a PCD auto feature
            If curCSVFeature.IsFeatureWrittenAsPCDAutoFeature Then Exit Sub

            If cmd Is Nothing Then Exit Sub

            Dim parent As PCDLRN.Commands = cmd.Parent

            ' The insertion point is moved after cmd before the move type check, so it has moved
            ' even when the next line exits.
            parent.InsertionPointAfter(cmd)

            ' The feature's own AutoMoveType decides whether a move is written at all. The
            ' AutoMoveType parameter only chooses which labels are used.
            If curCSVFeature.AutoMoveType = ENUM_AUTOMOVE.None OrElse curCSVFeature.IsWrittenAs.IsESF Then Exit Sub

            Dim AutoMoveCmd As PCDLRN.Command = Nothing
            Dim Label As String = String.Empty
            Dim curCmd As PCDLRN.Command

            ' In label mode, BeforeStart inserts after the feature's _S label and AfterEnd after
            ' its _EK label. If the label is not found, insertion stays after cmd.
            If m_IsWriteLabels Then

                Select Case AutoMoveType

                    Case ENUM_AUTOMOVE.BeforeStart

                        Label = curCSVFeature.CSVFeatureName & "_S"

                    Case ENUM_AUTOMOVE.AfterEnd

                        Label = curCSVFeature.CSVFeatureName & "_EK"

                End Select

                curCmd = parent.Item(Label)

                If Not curCmd Is Nothing Then parent.InsertionPointAfter(curCmd)

            End If

            ' The move point starts at the feature position and is pushed out along its vector by
            ' this distance plus the additions below.
            Dim dDist As Double = curCSVFeature.AutoMoveDistance

            Dim point As New WAI.Point(curCSVFeature.X, curCSVFeature.Y, curCSVFeature.Z)
            Dim vect As New WAI.Vektor3(curCSVFeature.I, curCSVFeature.J, curCSVFeature.K)

            ' Worked example: AutoMoveDistance 10 plus Thick 2 on a flipped feature gives dDist
            ' 12. A MELLETOR standard part adds its length on top.
            If curCSVFeature.IsMarkedForFlipVector Then dDist = dDist + curCSVFeature.Thick

            ' For a recognised standard part, the part length is added, so the move clears the
            ' part as well.
            If VerifyIf.IsVWStandardpart(curCSVFeature.Get_MessStrategyFromStandardPart) Then
                dDist = dDist + curCSVFeature.Get_NormteilLänge
            End If

            ' Example: point (100,0,0), vector (0,0,1) and dDist 12 give a move to (100,0,12).
            point = point + dDist * vect

            Select Case curCSVFeature.AutoMoveType

                ' Only these three move types create a command. Any other non-None type writes
                ' nothing but still reaches the cmd reassignment below.
                Case ENUM_AUTOMOVE.BeforeLaseCutAfterStart, ENUM_AUTOMOVE.BeforeStart, ENUM_AUTOMOVE.AfterEnd

                    AutoMoveCmd = parent.Add(OBTYPE.OB_MOVE_PTP, True)
                    Call Sub_AssignArm(AutoMoveCmd, curCSVFeature.ArmAssignment, False)
                    AutoMoveCmd.Marked = True
                    AutoMoveCmd.MoveCommand.XYZ = point.ToPCDPointData()

            End Select


            ' After the move, cmd jumps to the closing label (_SK for BeforeStart, _E for
            ' AfterEnd), so later writing continues past the label pair. Without labels cmd
            ' becomes the new move, or Nothing if no move was created.
            If m_IsWriteLabels Then

                Select Case AutoMoveType

                    Case ENUM_AUTOMOVE.BeforeStart

                        Label = curCSVFeature.CSVFeatureName & "_SK"

                    Case ENUM_AUTOMOVE.AfterEnd

                        Label = curCSVFeature.CSVFeatureName & "_E"

                End Select

                curCmd = parent.Item(Label)

                If Not curCmd Is Nothing Then cmd = curCmd

            Else
                cmd = AutoMoveCmd
            End If

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Write_AvoidanceMove()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Writing the avoidance moves at the start of the Feature: before_start point and at the end of the feature: after end point
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="curOPR"></param>
    ''' <param name="AutoMoveType"></param>
    Public Shared Sub Write_AvoidanceMove(ByRef cmd As PCDLRN.Command, ByVal curOPR As CSV_OPR, ByVal AutoMoveType As ENUM_AUTOMOVE)
        ' Positions the insertion point after cmd first. A null cmd raises here and is reported by
        ' the Catch.
        Try

            cmd.Parent.InsertionPointAfter(cmd)

            ' The X to K overrides below are written to the result of Clone, not to
            ' curOPR.CSVFeature.
            Dim curCSVFeature As ClsCSVFeature = curOPR.CSVFeature.Clone
            Dim bPathPoint As VectorPoint

            ' Calculation elements get no avoidance move.
            If curOPR.IsBerechnungsElement Then Exit Sub

            Select Case curOPR.OperationType

                ' Hole and reference operations keep the feature's own position and vector.
                Case "VWG_HOLE", "VWG_REF"

                    ' Do nothing.

                Case Else

                    ' Other types use a computed path point. If none can be derived, no move is
                    ' written and cmd stays where it was.
                    bPathPoint = Berechne_BewegungspunktFürVWG_EDGE(curOPR)

                    If bPathPoint Is Nothing OrElse bPathPoint.Point Is Nothing Then Exit Sub

                    curCSVFeature.X = bPathPoint.Point.X
                    curCSVFeature.Y = bPathPoint.Point.Y
                    curCSVFeature.Z = bPathPoint.Point.Z

                    curCSVFeature.I = bPathPoint.Vector.I
                    curCSVFeature.J = bPathPoint.Vector.J
                    curCSVFeature.K = bPathPoint.Vector.K

            End Select

            ' Hands over to the feature overload, which applies the company, auto-feature and
            ' label rules and moves cmd.
            Write_AvoidanceMove(cmd, curCSVFeature, AutoMoveType)

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Write_AvoidanceMove()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the probe direction for a feature. On an exception it returns whatever was assigned
    ''' before the error, or Nothing if nothing was assigned yet.
    ''' </summary>
    Public Shared Function Get_TheTipShankVectorForTheCSVFeature(curCSVFeature As ClsCSVFeature) As WAI.Vektor3

        Try


            Dim orientVector As New WAI.Vektor3(curCSVFeature.I, curCSVFeature.J, curCSVFeature.K) 'in unloaded coordinate system

            ' The vector is built from the unflipped components and negated when flagged, so the
            ' result does not depend on whether I, J and K were already flipped.
            If curCSVFeature.IsMarkedForFlipVector Then
                orientVector = New WAI.Vektor3(-curCSVFeature.IUnflipped, -curCSVFeature.JUnflipped, -curCSVFeature.KUnflipped)
            Else
                orientVector = New WAI.Vektor3(curCSVFeature.IUnflipped, curCSVFeature.JUnflipped, curCSVFeature.KUnflipped)
            End If


            Dim MessStrategy As String = curCSVFeature.GetMessStrategyName
            ' The strategy of the standard part replaces the name read on the line before and is
            ' what the Select tests.
            MessStrategy = curCSVFeature.Get_MessStrategyFromStandardPart

            Select Case MessStrategy

                ' For these strategies the shared m_FeatureOrientVector is read right after
                ' Initialize_GlobalObjects runs for the current command. Example: (0,0,1) +
                ' (1,0,0) normalizes to about (0.707,0,0.707).
                Case "VWG_LA", "VWG_LB", "VWG_LD", "VWG_LF", "VWG_LG", "VWG_HM"

                    Dim curCmd As PCDLRN.Command = curCSVFeature.Cmds.CurrentCommand
                    Call Initialize_GlobalObjects(curCSVFeature, curCmd)

                    Get_TheTipShankVectorForTheCSVFeature = (orientVector + m_FeatureOrientVector).Normalize

                Case Else

                    Get_TheTipShankVectorForTheCSVFeature = orientVector

            End Select

            ' The direction is reversed when MTA attributes exist and are not defined in the
            ' pull-through direction. Without MTA attributes it stays unchanged.
            If Not curCSVFeature.MathAttibutesMTA Is Nothing AndAlso Not curCSVFeature.MathAttibutesMTA.IsDefiniertInDurchzugsrichtung Then
                Get_TheTipShankVectorForTheCSVFeature = Get_TheTipShankVectorForTheCSVFeature * -1
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, NameOf(Get_TheTipShankVectorForTheCSVFeature), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return Get_TheTipShankVectorForTheCSVFeature

    End Function

    ''' <summary>
    ''' Only the FESTOCIRCLE mode, with labels switched on, writes anything. Label_SK and Label_E
    ''' get the unique IDs of commands at the start and end label positions, so they can be found
    ''' again later.
    ''' </summary>
    Public Shared Sub Create_TheStructuredStartLabels(ByRef cmd As PCDLRN.Command,
                                                      sLabel As String,
                                                      IsWrittenAs As ClsWriteMode,
                                                      ByRef Label_SK As oCmdUid,
                                                      ByRef Label_E As oCmdUid,
                                                      ArmAssignment As ENUM_ARMASSIGNMENT,
                                                      IsMarkedForFlipVector As Boolean)
        Try

            Select Case IsWrittenAs.IsWrittenAS

                Case ClsWriteMode.ENUM_WRITTEN_AS.no_Schreibe_CMD_Nr_Xto_10


                Case Else

                    If Not m_IsWriteLabels Then Exit Sub

                    Dim parent As PCDLRN.Commands = cmd.Parent


                    Select Case IsWrittenAs.IsWrittenAS

                        Case ClsWriteMode.ENUM_WRITTEN_AS.FESTOCIRCLE


                            ' The start labels come first. The optional _ISMEASUREDFLIPPED marker
                            ' is written only for flipped features.
                            Schreibe_Sprungmarke(cmd, sLabel & "_S", ArmAssignment)

                            Schreibe_Sprungmarke(cmd, sLabel & "_SK", ArmAssignment)

                            If IsMarkedForFlipVector Then
                                Schreibe_Sprungmarke(cmd, sLabel & "_ISMEASUREDFLIPPED", ArmAssignment)
                            End If

                            parent.InsertionPointAfter(cmd)
                            ' Records the unique ID of the command cmd now points at, as the
                            ' anchor where the feature content will go.
                            cmd.GetUniqueID(Label_SK.Hi, Label_SK.Lo)

                            ' The end labels are written right after the start group, and Label_E
                            ' gets the ID of the command cmd points at afterwards.
                            Schreibe_Sprungmarke(cmd, sLabel & "_EK", ArmAssignment)
                            Schreibe_Sprungmarke(cmd, sLabel & "_E", ArmAssignment)

                            parent.InsertionPointAfter(cmd)

                            cmd.GetUniqueID(Label_E.Hi, Label_E.Lo)

                            ' cmd is moved back to the command recorded in Label_SK and insertion
                            ' continues after it, so content written next lands between the start
                            ' and end labels.
                            cmd = parent.FindByUniqueID(Label_SK.Hi, Label_SK.Lo)

                            parent.InsertionPointAfter(cmd)

                    End Select

            End Select

        Catch ex As System.Exception
            System.Windows.MessageBox.Show(ex.Message, NameOf(Create_TheStructuredStartLabels), MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

End Class
End Namespace
