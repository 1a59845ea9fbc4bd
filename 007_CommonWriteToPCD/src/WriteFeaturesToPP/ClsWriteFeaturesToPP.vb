' Binds a PC-DMIS part program to this writer and adds alignment commands to its command list. The
' CSV constructor builds default auto-feature templates from a new IPD file and passes them,
' together with the CSV settings, to AssignObjects. AssignObjects stores the application, part
' program, command collection, retract, prehit and start alignment matrix in instance fields; the
' two writer objects are created after that. The shared helpers work directly on the command list:
' LeseNorralorHeader fills the shared CLEARANCE_PLANE through GetVariableValueFromCmd, and
' Schreibe_WKS_IfNotYetPresent and Schreibe_WKS_SaveAlignment add WKS alignment commands when they
' are missing. These helpers move the insertion point, so later adds land where they leave it.
' Each function catches its own exceptions, reports them and returns a default result (False,
' Nothing or an empty string) instead of rethrowing.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Imports PCDLRN

Imports Common.BasisKlassen
Imports Common.PcdWrapper
Imports Common.Math
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedRegex

Namespace WriteFeaturesToPP
Public Partial Class ClsWriteFeaturesToPP

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' AssignObjects stores the same argument here and in myVALVIVIAPlanProperties.
    ''' </summary>
    Private myAUDIPlanProperties As AudiplanProperties

    ''' <summary>
    ''' Command collection and command handed to AssignObjects, which throws if either is Nothing,
    ''' so both are set after a successful call.
    ''' </summary>
    Dim cmds As Commands
    Dim cmd As Command

    ''' <summary>
    ''' Dimension and comment lists from AssignObjects; the CSV constructor passes Nothing for both.
    ''' </summary>
    Private MyPPDimensions As List(Of ProcessThePPCommands.ProcessThePPCommands.oOnePPDimension)
    Private MyPPComments As List(Of ProcessThePPCommands.ProcessThePPCommands.oOnePPComment)
    Private Shared ReadOnly i_CSVFeaturesThatWillBeWritten As Integer = 0
    ''' <summary>
    ''' Shared, so this position is common to all instances rather than kept per writer.
    ''' </summary>
    Private Shared i_CSVFeatureCurrent As Integer = 0
    ''' <summary>
    ''' Set by the CSV constructor only when AssignObjects succeeds; otherwise it stays Nothing.
    ''' </summary>
    Public i_Progress As IProgress(Of ClsStatusBarInfo)
    ''' <summary>
    ''' Fresh IPD file whose default auto-feature templates the CSV constructor hands to
    ''' AssignObjects.
    ''' </summary>
    Private ReadOnly oDefIPD As IPDFile
    ''' <summary>
    ''' Both writers are created at the end of the constructor even when AssignObjects returned
    ''' False.
    ''' </summary>
    Private ReadOnly SchreibeCSVFeature As ClsSchreibeCSVFeature
    Private ReadOnly SchreibeOprFeature As ClsSchreibeOPR

    ''' <summary>
    ''' Nothing when the application has no AppLocalize resource or the resource has another type,
    ''' because TryCast is used.
    ''' </summary>
    Private ReadOnly Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

#Enable Warning IDE1006 ' Naming Styles


    ' Define a constant for the class name

    Private ReadOnly wPPs As ClsPPsWrapper

    ''' <summary>
    ''' Shared by all instances. Stays NaN until LeseNorralorHeader finds a clearance value.
    ''' </summary>
    Public Shared Property CLEARANCE_PLANE As Double = Double.NaN

    ''' <summary>
    ''' Copies the caller's PC-DMIS objects, feature templates and flags into fields and derives
    ''' retract, prehit and the start alignment matrix from them. Returns True only when every step
    ''' runs without an exception. On failure GenericExeptionMessage reports the error and the
    ''' fields assigned so far keep their new values. m_Cmds comes from the application's active
    ''' part program, while cmds is the collection the caller passed in.
    ''' </summary>
    Private Function AssignObjects(Language As String,
                                         curAudiPlanProperties As AudiplanProperties,
                                         ByRef curPcd As PCDLRN.Application,
                                         ByRef curCmds As Commands,
                                         ByRef curCmd As Command,
                                         curGruppieren As Boolean,
                                         ByRef curMyPPDimensions As List(Of ProcessThePPCommands.ProcessThePPCommands.oOnePPDimension),
                                         ByRef curMyPPComments As List(Of ProcessThePPCommands.ProcessThePPCommands.oOnePPComment),
                                         curoDefAutoLine As PCDAutoLine,
                                         curoDefAutoPlane As PCDAutoPlane,
                                         curoDefAutoCircle As PCDAutoCircle,
                                         curoDefAutoCylinder As PCDAutoCylinder,
                                         curoDefAutoEdge As PCDAutoEdge,
                                         curoDefAutoRoundSlot As PCDAutoRoundSlot,
                                         curoDefAutoSphere As PCDAutoSphere,
                                         curoAutoSquareSlot As PCDAutoSquareSlot,
                                         curoDefSurfacePoint As PCDAutoSurfacePoint,
                                         curoDefAutoVectorPoint As PCDAutoVectorPoint,
                                         curoDefAutoPolygon As PCDAutoPolygon,
                                         curIsWriteLabels As Boolean,
                                         curIsWriteCSVGroup As Boolean) As Boolean
        Dim RetVal As Boolean = False

        Try


            Trace.WriteLine("AssignObjects")
            Trace.Flush()

            'AssignObjects
            myAUDIPlanProperties = curAudiPlanProperties
            myVALVIVIAPlanProperties = curAudiPlanProperties

            Try
                ' Any error while reaching the active part program is replaced by a fixed message;
                ' the outer catch reports it and the function returns False.
                m_Pcd = curPcd
                m_Pp = m_Pcd.ActivePartProgram
                m_Cmds = m_Pp.Commands
            Catch ex As Exception
                Throw New Exception("Can't access the PC-DMIS commands collection")
            End Try

            cmds = curCmds
            cmd = curCmd

            Trace.WriteLine("AssignObjects - 1")
            Trace.Flush()

            ' Checked before any setting or template is stored, so a missing command or collection
            ' aborts early.
            If cmds Is Nothing OrElse cmd Is Nothing Then
                Throw New Exception("Can't access the PC-DMIS command or commands collection")
            End If

            ' Written to the application settings rather than to an instance field, so every
            ' reader of bGruppieren sees this value.
            My.Settings.bGruppieren = curGruppieren

            MyPPDimensions = curMyPPDimensions
            MyPPComments = curMyPPComments


            'AssignObjects
            m_DefAutoLine = curoDefAutoLine
            m_DefAutoPlane = curoDefAutoPlane
            m_DefAutoCircle = curoDefAutoCircle
            m_DefAutoCylinder = curoDefAutoCylinder
            m_DefAutoEdge = curoDefAutoEdge
            m_DefAutoRoundSlot = curoDefAutoRoundSlot
            m_DefAutoSphere = curoDefAutoSphere
            m_DefAutoSquareSlot = curoAutoSquareSlot
            m_DefAutoSurfacePoint = curoDefSurfacePoint
            m_DefAutoVectorPoint = curoDefAutoVectorPoint
            m_DefAutoPolygon = curoDefAutoPolygon

            m_IsWriteLabels = curIsWriteLabels
            m_IsWriteCSVGroup = curIsWriteCSVGroup

            'AssignObjects
            m_Language = Language
            Trace.WriteLine("AssignObjects - 2 " & m_Language)
            Trace.Flush()

            m_Retract = Schreibe_DMISLikeToPP.GetCurrentRetract(curCmd)
            m_Prehit = Schreibe_DMISLikeToPP.GetCurrentPrehit(curCmd)
            Trace.WriteLine("AssignObjects - 4 m_Retract")
            Trace.Flush()

            ' Looks up the alignment with ID START first. If START is missing or is not an
            ' alignment command, STARTUP is tried instead; the ?. operator lets a missing START
            ' reach the fallback without throwing.
            m_StartAlnCmd = curCmds("START")
            If m_StartAlnCmd?.AlignmentCommand Is Nothing Then
                m_StartAlnCmd = curCmds("STARTUP")
            End If
            Trace.WriteLine("AssignObjects - 5 m_StartAlnCmd")
            Trace.Flush()

            ' If neither ID yields an alignment, both matrices keep their old values and the
            ' function still returns True.
            If m_StartAlnCmd IsNot Nothing AndAlso m_StartAlnCmd.AlignmentCommand IsNot Nothing Then
                m_STARTM2PKS = m_StartAlnCmd.AlignmentCommand.MachineToPartMatrix
                ' The current machine-to-part matrix starts from the start alignment's matrix.
                m_CurM2PKS = m_STARTM2PKS.Copy
            End If

            RetVal = True

        Catch ex As Exception
            GenericExeptionMessage(ex, "AssignObjects")
        End Try
        Return RetVal
    End Function


    ''' <summary>
    ''' Neuer Cnstructor fur die CSV-Feaures
    ''' </summary>
    ''' <param name="curCmd"></param>
    ''' <param name="curAllCSVFeatures"></param>
    ''' <param name="progress"></param>
    ''' <param name="_wPPs"></param>
    Public Sub New(ByRef curCmd As Command,
                   ByRef curAllCSVFeatures As ClsCSVFeatures,
                   ByVal _wPPs As ClsPPsWrapper,
                   progress As IProgress(Of ClsStatusBarInfo))
        Try
            ' The collection and the application are reached through the command's parents, so
            ' curCmd must belong to an open part program, or the catch below reports the error.
            Dim pcmds As Commands = curCmd.Parent
            Dim pcd As PCDLRN.Application = pcmds.Parent.Application
            Me.wPPs = _wPPs

            Trace.WriteLine("ClsWriteFeaturesToPP Sub New() Short For CSV Features")
            Trace.Flush()

            Me.Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)


            ' The CSV settings are passed with plain plan properties and the default feature
            ' templates of a new IPD file; the dimension and comment lists are Nothing. If
            ' AssignObjects returns False, settings, features and progress stay unset, but the
            ' writer objects below are still created.
            oDefIPD = New IPDFile
            If AssignObjects(curAllCSVFeatures.CSVSettings.SelectedLanguage,
                         New AudiplanProperties, pcd, pcmds, curCmd,
                         curAllCSVFeatures.CSVSettings.IsWriteGroups, Nothing, Nothing,
                         oDefIPD.DefAutoLine, oDefIPD.DefAutoPlane, oDefIPD.DefAutoCircle, oDefIPD.DefAutoCylinder, oDefIPD.DefAutoEdge,
                         oDefIPD.DefAutoRoundSlot, oDefIPD.DefAutoSphere, oDefIPD.DefAutoSquareSlot, oDefIPD.DefAutoSurfacePoint, oDefIPD.DefAutoVectorPoint,
                         oDefIPD.DefAutoPolygon, curAllCSVFeatures.CSVSettings.IsWriteLabels, curAllCSVFeatures.CSVSettings.IsWriteCSVGroup) Then

                ' Only runs after AssignObjects succeeded; otherwise the XML choice, search-run
                ' number and feature list stay unset.
                m_IsXMLFileAskedFor = curAllCSVFeatures.CSVSettings.IsXMLFileAskedFor

                'Die Suchlaufnummer muss aktualisiert sein.
                My.Settings.Suchlauf1 = curAllCSVFeatures.CSVSettings.Suchlauf1   '### muss aktualisiert sein

                m_AllCSVFeatures = curAllCSVFeatures

                i_Progress = progress

                ' When the CSV settings ask for it, the ten feature counters kept in the
                ' application settings are set back to zero.
                If m_AllCSVFeatures.CSVSettings.IsResetTheFeatureCounters Then
                    With My.Settings
                        .CounterAlignment_L = 0
                        .CounterConstCircle_L = 0
                        .CounterCone_L = 0
                        .CounterCylinder_L = 0
                        .CounterDist = 0
                        .CounterGenericFeat_L = 0
                        .CounterLine_L = 0
                        .CounterPlane_L = 0
                        .CounterPoint_L = 0
                        .CounterSlot_L = 0
                    End With
                End If

            End If


            SchreibeCSVFeature = New ClsSchreibeCSVFeature

            SchreibeOprFeature = New ClsSchreibeOPR

        Catch ex As Exception
            GenericExeptionMessage(ex, "ClsWriteFeaturesToPP sub New() Short For CSV Features")
            ' If construction fails while an XML writer is already open, the writer is flushed and
            ' closed so its buffered output is not left pending.
            If m_XMLTextWriter IsNot Nothing Then
                m_XMLTextWriter.Flush()
                m_XMLTextWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maps a CSV feature onto a new PMPFeature: the name becomes ID, X/Y/Z the position and I/J/K
    ''' the vector, and the PC-DMIS feature type is copied. On an exception a warning is shown and
    ''' the partly filled object is returned, so the result is Nothing only if the PMPFeature
    ''' constructor itself fails.
    ''' </summary>
    Public Shared Function ConvertCSVToPMPFeatures(CurCSVFeature As ClsCSVFeature) As PMPFeature
        Dim RetVal As PMPFeature = Nothing
        Try
            RetVal = New PMPFeature()
            With RetVal
                .ID = CurCSVFeature.CSVFeatureName
                .XVal = CurCSVFeature.X
                .YVal = CurCSVFeature.Y
                .ZVal = CurCSVFeature.Z
                .XVec = CurCSVFeature.I
                .YVec = CurCSVFeature.J
                .ZVec = CurCSVFeature.K

                .PCDFeaturetyp = CurCSVFeature.PCDFeatureType
            End With
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "ConvertCSVToPMPFeatures", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns False only when no NORRALOR_HEADER command exists or an error occurs. CLEARANCE_PLANE
    ''' keeps its previous value in both cases.
    ''' </summary>
    Public Shared Function LeseNorralorHeader(ByRef cmd As Command) As Boolean
        ' HintergrundInformation:
        ' Die Hoehe der Freifahr-Ebene soll in der Kopfzeile nachgehalten werden.
        ' Wenn jetzt die Kopfzeile abgearbeittet wird, dann kann ich die Hohe der Freifahrebene in CLEARANCE_PLANE ablegen
        Dim RetVal As Boolean = False

        Try

            ' The header is found by ID in the collection that owns cmd; cmd itself stays where it
            ' is.
            Dim cmds As Commands = cmd.Parent
            Dim curCmd As Command = cmds("NORRALOR_HEADER")
            If curCmd Is Nothing Then
                RetVal = False
                Return RetVal
            End If

            ' Reads at most ten commands after NORRALOR_HEADER and stops at the first one whose
            ' type is not 195. Next() moves curCmd itself forward. If several assignments set
            ' NORRALOR_CLEARPLANEVALUE, the last one wins.
            For i As Integer = 1 To 10
                curCmd.Next()
                If curCmd.Type <> 195 Then
                    Exit For
                End If

                Trace.WriteLine(String.Format("{0} - cmd ({1})", NameOf(LeseNorralorHeader), curCmd.Type.ToString))

                ' For each type-195 command, the left side of the assignment names the variable
                ' and the right side is the expression to evaluate.
                Dim Assignment As PCDLRN.FlowControlCmd = curCmd.FlowControlCommand
                Dim LeftSideOfExpression As String = Assignment.GetLeftSideOfExpression()
                Dim RightSideOfExpression As String = Assignment.GetRightSideOfExpression()

                Trace.WriteLine(String.Format("{0} - Assignment.GetLeftSideOfExpression ({1})", NameOf(LeseNorralorHeader), LeftSideOfExpression))
                Trace.WriteLine(String.Format("{0} - Assignment.GetRightSideOfExpression ({1})", NameOf(LeseNorralorHeader), RightSideOfExpression))
                ' This switches AutoFlush on globally, so every later Trace write in the process
                ' flushes immediately.
                Trace.AutoFlush = True

                ' The comparison is ordinal and case-sensitive, so the variable name must match
                ' exactly.
                If String.Equals(LeftSideOfExpression, "NORRALOR_CLEARPLANEVALUE") Then
                    ' found the info
                    ' ###NORRALOR_CLEARPLANEVALUE("0.8358131")
                    CLEARANCE_PLANE = GetVariableValueFromCmd(cmd, RightSideOfExpression)
                    Trace.WriteLine(String.Format("{0} - CLEARANCE_PLANE ({1})", NameOf(LeseNorralorHeader), CLEARANCE_PLANE))
                End If
            Next

            'to insert after part
            cmds.InsertionPointAfter(cmd)   ' Set the insertion point after the command i want to jump in to again ..

            RetVal = True
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, NameOf(LeseNorralorHeader), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try


        Return RetVal
    End Function


    ''' <summary>
    ''' Evaluates a variable name or expression in the context of _cmd and returns its value as
    ''' text. Long and string values have their double quotes removed, and real values use
    ''' Double.ToString with the current culture. Example: a string variable holding "0.8358131"
    ''' with its quotes returns 0.8358131. An unresolved expression gives an empty string. An
    ''' unsupported type raises an exception, which is shown as a warning and also yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetVariableValueFromCmd(_cmd As Command, _VariableName As String) As String
        Dim RetVal As String = String.Empty

        Try

            Dim tmpVariableString As String = String.Empty
            Dim VariableToGet As PCDLRN.Variable = _cmd.OptimizedSolveExpression(_VariableName)
            If VariableToGet IsNot Nothing Then
                Select Case VariableToGet.VariableType
                    Case VARIABLE_TYPE_TYPES.LONG_VAR
                        tmpVariableString = CStr(VariableToGet.LongValue).Replace("""", "")
                    Case VARIABLE_TYPE_TYPES.STRING_VAR
                        tmpVariableString = VariableToGet.StringValue.Replace("""", "")
                    Case VARIABLE_TYPE_TYPES.REAL_VAR
                        tmpVariableString = VariableToGet.DoubleValue.ToString
                    Case Else
                        Throw New Exception("Not yet supported VariableType - " & VariableToGet.VariableType)
                End Select
            End If

            RetVal = tmpVariableString
        Catch ex As Exception
            Dim necessaryInformation As String = String.Format("{0} - {1}()", ConstClassName, NameOf(GetVariableValueFromCmd))
            System.Windows.MessageBox.Show(ex.Message, necessaryInformation, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Ensures that an alignment with ID sAlignID exists; if it does not, the alignment is written
    ''' through Schreibe_Ausrichtung_WKSMitNullverschiebung. cmd is ByRef, so the caller's variable
    ''' ends up on whichever command this method last assigns to it.
    ''' </summary>
    Public Shared Sub Schreibe_WKS_IfNotYetPresent(ByRef cmd As Command, sAlignID As String)
        Try
            Dim cmds As Commands = cmd.Parent
            Dim cmdUniqueID As Integer
            Dim objUniqueID As Integer
            ' The unique ID pair of the incoming command is kept so the command can be found again
            ' after cmd has been moved.
            cmd.GetUniqueID(cmdUniqueID, objUniqueID)
            Dim match As Text.RegularExpressions.Match = Nothing
            Dim FoundAlign As Command = cmds(sAlignID)
            Dim IsAlignExists As Boolean = False
            ' A command with this ID that is not an alignment still counts as missing.
            If FoundAlign IsNot Nothing AndAlso cmds(sAlignID).IsAlignment Then
                IsAlignExists = True
            End If

            If Not IsAlignExists Then   ' muss der WKS-Kram geschrieben werden.
                cmd = cmds.LastCommand
                ' Prev() moves the command object itself one step back, so a found
                ' WKS_ALIGNMENT_VWG leaves cmd on the command before it.
                cmd = cmds("WKS_ALIGNMENT_VWG")
                cmd?.Prev()
                If cmd Is Nothing Then
                    cmd = cmds("WKS_ALIGNMENT_S")
                    cmd?.Prev()
                    If cmd Is Nothing Then
                        ' Scans from the first command and stops at the first command of type 752,
                        ' or at the first whose ID RegexVW matches at position 0. On a regex hit
                        ' cmd steps back once, and once more if that lands on a GOTO, so the write
                        ' goes before both.
                        For i As Integer = 1 To cmds.Count
                            cmd = cmds.Item(i)
                            If cmd.Type = 752 Then
                                cmd.Prev()
                                Exit For
                            End If
                            match = SharedCompiledRegex.RegexVW.Match(cmd.ID)
                            If match.Success Then
                                If match.Index = 0 Then
                                    cmd.Prev()
                                    If cmd.Type = OBTYPE.GOTO_CMD Then
                                        cmd.Prev()
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' Only a successful regex hit keeps the moved position. For the two named
                ' alignments, for type 752 and when nothing is found, match is Nothing or failed,
                ' so cmd is reset to the original command before writing.
                If match Is Nothing OrElse Not match.Success Then
                    cmd = cmds.FindByUniqueID(cmdUniqueID, objUniqueID)
                End If
                cmds.InsertionPointAfter(cmd)
                ' WKS Erstellen
                Schreibe_DMISLikeToPP.Schreibe_Ausrichtung_WKSMitNullverschiebung(cmd, sAlignID)
                ' After a write placed by the regex hit, cmd is set back to the original command
                ' so that the final insertion point lies behind it rather than behind the new
                ' alignment.
                If match IsNot Nothing AndAlso match.Success Then
                    cmd = cmds.FindByUniqueID(cmdUniqueID, objUniqueID)
                End If
                cmds.InsertionPointAfter(cmd)
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, NameOf(Schreibe_WKS_IfNotYetPresent), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub


    ''' <summary>
    ''' Makes sure that an alignment command naming file WKS.aln with ID sAlgnID follows the first
    ''' part command after the sAlgnID alignment. Returns the added command, or Nothing when sAlgnID
    ''' is not found, the command already exists or an error was shown.
    ''' </summary>
    Public Shared Function Schreibe_WKS_SaveAlignment(ByRef cmd As Command, sAlgnID As String) As Command
        Dim RetVal As Command = Nothing
        Dim necessaryInformation As String = String.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "{0} - {1}",
            NameOf(WriteFeaturesToPP),
            NameOf(Schreibe_WKS_SaveAlignment))
        Try
            If cmd Is Nothing Then
                Throw New Exception("cmd Is Nothing")
            End If

            Dim cmds As Commands = cmd.Parent
            Dim cmdUniqueID As ClsUID = Nothing

            Dim FoundAlign As Command = cmds(sAlgnID)

            If FoundAlign IsNot Nothing Then
                Dim FoundAlignUID As New ClsUID(FoundAlign)
                Dim count As Integer = 1
                ' Walks forward from the alignment through at most ten commands, moving the
                ' insertion point at each step, and keeps the ID of the first part command.
                ' Example: if the part command is the third command after the alignment, the loop
                ' stops at count 3 with the insertion point after it.
                Do
                    FoundAlign.[Next]()
                    cmds.InsertionPointAfter(FoundAlign)
                    If FoundAlign.Type = OBTYPE.PART_CMD Then
                        cmdUniqueID = New ClsUID(FoundAlign)
                        Exit Do
                    End If
                    count += 1
                Loop While count <= 10

                Dim bIsAlignExists As Boolean = False
                ' Checks the command right after the part command. Only an alignment with ID sAlgnID
                ' and file "WKS.ALN", compared case-insensitively, counts as already saved.
                FoundAlign.[Next]()
                If FoundAlign.Type = OBTYPE.ALIGNMENT_CMD Then
                    Dim AlignCmd As AlignCmd = FoundAlign.AlignmentCommand
                    Dim sAlignCode As String = FoundAlign.GetText(ENUM_FIELD_TYPES.AFTER_TYPE_FIELD)
                    Dim sAlignName As String = FoundAlign.GetText(ENUM_FIELD_TYPES.ALIGNNAME_FIELD)
                    If String.Equals(sAlignCode.ToUpper, sAlgnID.ToUpper) AndAlso String.Equals(sAlignName.ToUpper, "WKS.ALN") Then
                        bIsAlignExists = True
                    End If
                End If
                ' If no part command appeared within ten steps, cmdUniqueID is still Nothing here,
                ' so the next call raises an exception that ends in the catch block and Nothing is
                ' returned.
                If Not bIsAlignExists Then
                    cmdUniqueID.FindCommandAndPositionCursorBehindIt()
                    ' The alignment is added at the cursor placed behind the part command, and
                    ' cmd, which is ByRef, is repointed to it.
                    cmd = cmds.Add(PCDLRN.OBTYPE.ALIGNMENT_CMD, True)
                    cmd.Marked = True
                    cmd.PutText(sAlgnID, PCDLRN.ENUM_FIELD_TYPES.AFTER_TYPE_FIELD)
                    ' Written as WKS.aln; the upper-case comparison above still recognizes this
                    ' file name, so a second call for the same ID adds nothing.
                    cmd.PutText("WKS.aln", PCDLRN.ENUM_FIELD_TYPES.ALIGNNAME_FIELD)
                    cmd.SetToggleString(2, ENUM_FIELD_TYPES.TOGGLES_FIELD, 0)
                    cmd.ReDraw()
                    RetVal = cmd
                    ' Moving the insertion point after the new command makes later adds follow it.
                    cmds.InsertionPointAfter(cmd)
                End If
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, necessaryInformation, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
        Return RetVal
    End Function


End Class

End Namespace
