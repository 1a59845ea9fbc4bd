' Inserts alignment blocks into a PCDLRN part program directly behind a given command, built from
' a ClsCSVFeature's point and vectors converted into local coordinates. Most writers set the
' insertion point after the passed command and store the alignment active there in
' CurrentAlignment. They may add a nominal construction line, then add START_ALIGN, level, rotate,
' translate or offset steps and END_ALIGN, each arm-assigned and marked. RedrawStartAlignment
' finishes most blocks: it redraws the START_ALIGN, returns its ID and moves the insertion point
' behind the block, leaving the caller's command reference on the block's last command. Failures
' show a message box and return an empty string or Nothing.
Imports System.Text.RegularExpressions
Imports Common.WriteToPCD.WriteFeaturesToPP.Module_AusrichtungTransOffset_VW_HIT
Imports Common.PCDWrapper
Imports System.Console
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile
Imports PCDLRN
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedRegex
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.GetID.ENUM_GETNEXTID_TYPE
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports Common.PCDWrapper.ClsCommandWrapper
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.Math
Namespace NS_WritePCDCommandsFromOPR


''' <summary>
''' Keeps two pieces of state shared by the writer methods: the feature whose data are written, and
''' the alignment that was active at the insertion point during the latest call. Most methods
''' dereference CSVFeature without a check, so it has to be set through the one-argument constructor
''' or the property first. If it is Nothing, the resulting exception ends in the method's message
''' box and the empty return value.
''' </summary>
Public Class ClsWriteAlignment


    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeature As ClsCSVFeature
    ''' <summary>
    ''' Overwritten near the start of most writer methods with the alignment active at the insertion
    ''' point. Its ID is passed to PutDataRelease and GetData, so feature data written or read in
    ''' one call are expressed in that alignment, not in one left over from an earlier call.
    ''' </summary>
    Dim _CurrentAlignment As AlignCmnd
    ''' <summary>
    ''' Leaves CSVFeature Nothing, so the property has to be set before any method that reads it is
    ''' called.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only stores the reference. Nothing is copied or checked, so a Nothing argument is accepted
    ''' here and fails later in the writer methods.
    ''' </summary>
    Public Sub New(ByVal curCSVFeature As ClsCSVFeature)
        Try

            _CSVFeature = curCSVFeature

        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - Sub New()", NameOf(ClsWriteAlignment))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Backed by _CSVFeature. A new value takes effect for the next writer call.
    ''' </summary>
    Public Property CSVFeature As ClsCSVFeature
        Get
            Return _CSVFeature
        End Get
        Set(ByVal Value As ClsCSVFeature)
            _CSVFeature = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by the writer methods themselves, so a value assigned from outside is replaced by the
    ''' next call that reads cmds.CurrentAlignment.
    ''' </summary>
    Public Property CurrentAlignment As AlignCmnd
        Get
            Return _CurrentAlignment
        End Get
        Set(ByVal Value As AlignCmnd)
            _CurrentAlignment = Value
        End Set
    End Property


    ''' <summary>
    ''' Selects how EindrehenDerNebenachseAufLineCommand derives its translation offset.
    ''' IN_CURRENT_ALIGNMENT negates the measured line start coordinate on the chosen axis.
    ''' DISTANCE_TO_FEATURE_CENTER negates the difference between that start point and the converted
    ''' feature center.
    ''' </summary>
    Public Enum ENUM_LINEOffSETMODE
        IN_CURRENT_ALIGNMENT
        DISTANCE_TO_FEATURE_CENTER
    End Enum
    ''' <summary>
    ''' 1 Achse x2 normale zu richtung auf zeilen und Spaltenpunktnummer ausrichten x 1D Winkel
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks>Ausrichteverfahren 1 Achse x2 normale bezogen auf die Aktuelle Ebene (DMIS Istebene) zur Richtungs und zeilenbestimmung</remarks>
    Public Function EindrehenAufSollLochrichtung(ByRef cmd As PCDLRN.Command) As String
        'Ausrichtung 1 Achse x2 normale zu richtung auf zeilen und Spaltenpunktnummer ausrichten x 1D Winkel
        Dim functionReturnValue As String = String.Empty

        ' Adds a nominal line through the feature point along CSVFeature.Vector, then a block that
        ' levels on that line about the axis derived from the same vector. The caller's cmd is
        ' replaced: after success it refers to the block's END_ALIGN, and after a failure to
        ' whatever command was added last. The return value is the new START_ALIGN ID, or empty
        ' when cmd is Nothing or a step throws.
        Try
            ' A Nothing anchor leaves the program untouched and returns the empty string.
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            ' Every Add below is made from this position, which keeps the line, START_ALIGN,
            ' LEVEL_ALIGN and END_ALIGN in this order directly behind the anchor.
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            ' The point is converted with the feature coordinate system held in the alignment
            ' matrix, while the direction on the next line is converted relative to the anchor
            ' command, so the two use different references.
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            ' GetNextID with LINE supplies the line's ID. It is read back into sLasLineID below
            ' because cmd is reused for the alignment commands.
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            ' Nominal XYZ and IJK are written with CS_USE_PARENT and CurrentAlignment.ID, so the
            ' converted point and direction are taken as values in the alignment active at the
            ' anchor. Evaluate then applies them before Compute.
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.PutDataRelease(vecLocalSollrichtung.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            ' The same three toggle values are set on every construction line this class adds.
            ' Compute and ReDraw follow so the line is recalculated with them before the
            ' LEVEL_ALIGN refers to it.
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0)
            cmd.Compute()
            cmd.ReDraw()
            Dim sLasLineID As String = cmd.id
            ' The alignment ID is requested before the START_ALIGN exists and is written into its
            ' ID field below.
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            ' REF_ID 1 receives the string value PCDLRN returns for this GETSETTING expression,
            ' the same expression used by every START_ALIGN in this class. Only REF_ID 1 is filled
            ' here, whereas most other writers also put the previous alignment's ID into REF_ID 2.
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' FIELD_TOGGLES9 ends at 2 on every START_ALIGN this class writes.
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            ' The UID is captured because cmd is reassigned for each further command.
            ' RedrawStartAlignment uses it to find the START_ALIGN again.
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.LEVEL_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' The level axis comes from the same direction that was written into the line. Its
            ' toggle index is the AXIS_TYPE value plus one.
            Dim enumSollLochaxis As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            cmd.SetToggleString(1 + enumSollLochaxis, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            ' The LEVEL_ALIGN refers to the line by the ID saved above.
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' cmd is the END_ALIGN here. RedrawStartAlignment redraws the START_ALIGN, returns its
            ' ID and moves the insertion point behind the END_ALIGN.
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)

            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufSollLochrichtung))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' 1 Achse x2 normale zu richtung auf zeilen und Spaltenpunktnummer ausrichten x 1D Winkel
    ''' Die Nebenachse wird mit bezug auf die relative linie ausgerichtet
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks>Ausrichteverfahren 1 Achse x2 normale bezogen auf die Aktuelle Ebene (DMIS Istebene) zur Richtungs und zeilenbestimmung</remarks>
    Public Function EindrehenAufSollLochrichtungNebenachse(ByRef cmd As PCDLRN.Command) As String
        'Ausrichtung 1 Achse x2 normale zu richtung auf zeilen und Spaltenpunktnummer ausrichten x 1D Winkel
        Dim functionReturnValue As String = String.Empty

        ' Adds a nominal line through the feature point along CSVFeature.OrientVector and checks
        ' that the alignment active at the anchor contains a LEVEL_ALIGN. It then builds a block
        ' on that alignment whose ROTATE_ALIGN uses the new line, with the orient vector's axis in
        ' field index 1 and the feature vector's axis in index 2. Returns the new START_ALIGN ID
        ' or empty, and cmd ends on the END_ALIGN after success.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            ' Both vectors are converted relative to the anchor, and each is turned into an axis
            ' below. The orient vector also gives the line direction.
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVektor As Math.WAI.Vektor3 = CSVFeature.OrientVector.ToLocalCoordinates(cmd)
            Dim enumSollLochaxis As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            Dim enumSollNebenAchse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVektor, Nothing)
            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            ' Toggles are set before the nominal data here, unlike the other line constructions,
            ' but the values are the same.
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0) 'Heruntergerechnet
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0) 'Heruntergerechnet        
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            ' The line runs along the orient vector, not the feature vector, and this line is what
            ' the ROTATE_ALIGN below refers to.
            cmdNewFeat.PutDataRelease(vecLocalOrientVektor.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            cmd.Compute()
            cmd.ReDraw()

            'Referenz Ausrichtung auf Linie
            Dim cmdReference As PCDLRN.Command = cmds.CurrentAlignment
            ' Filled by the loop below. Only whether it is still Nothing is checked afterwards.
            Dim LevelAlignCmd As PCDLRN.AlignCmnd = Nothing
            ' Despite its name, this holds the ID of the alignment active at the anchor. It
            ' becomes REF_ID 2 of the new START_ALIGN, so the new block starts from that
            ' alignment.
            Dim sLasLineID As String = cmdReference.id
            ' Walks forward from the current alignment's START_ALIGN to the END_ALIGN that closes
            ' it and keeps the last LEVEL_ALIGN seen inside. The loop also stops at the end of the
            ' program when no END_ALIGN follows.
            Do
                If Not cmdReference.Next() Then Exit Do
                Select Case cmdReference.Type
                    Case PCDLRN.OBTYPE.LEVEL_ALIGN
                        LevelAlignCmd = cmdReference.AlignmentCommand
                    Case PCDLRN.OBTYPE.END_ALIGN
                        Exit Do
                End Select
            Loop
            ' Thrown after the line was added. On this path the line remains in the program, no
            ' alignment block is written, and the empty string is returned.
            If LevelAlignCmd Is Nothing Then Throw New Exception("LevelAlignCmd is nothing")

            ' cmd still refers to the line at this point, so sFeatureID is the line's ID used by
            ' the ROTATE_ALIGN.
            Dim sFeatureID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' REF_ID 2 names the alignment active at the anchor, so the new block builds on it.
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' Field index 1 takes the orient vector's axis and index 2 the feature vector's axis,
            ' each as the AXIS_TYPE value plus one.
            cmd.SetToggleString(1 + enumSollNebenAchse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
            cmd.SetToggleString(1 + enumSollLochaxis, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
            ' The ROTATE_ALIGN refers to the orient-vector line added above.
            cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True

            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)

            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufSollLochrichtungNebenachse))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' 2. Ausrichteverfahren 1 Achse x 1 Normale ausrichten auf Soll
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function EindrehenAufSollrichtungDerFläche(ByRef cmd As PCDLRN.Command) As String
        '2.	Winkel Verdrehung
        'Soll Punkt in Fläche rein drehen
        Dim functionReturnValue As String = String.Empty
        ' Same sequence as EindrehenAufSollLochrichtung, but both vectors come from
        ' MathAttibutesMTA. The line runs along PlaneVektorCAD and the LEVEL_ALIGN axis is derived
        ' from FeatureVektorCAD, while the point is still CSVFeature.Point. Returns the new
        ' START_ALIGN ID or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent

            cmds.InsertionPointAfter(cmd)

            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            ' Converted relative to the anchor and used only for the level axis below.
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.FeatureVektorCAD.ToLocalCoordinates(cmd)
            ' Gives the direction of the construction line.
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.PlaneVektorCAD.ToLocalCoordinates(cmd)

            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.PutDataRelease(vecLocalPlaneVektor.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0)
            cmd.Compute()
            cmd.ReDraw()
            ' Saved before cmd moves on to the alignment commands, because the LEVEL_ALIGN refers
            ' to it.
            Dim sLasLineID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.LEVEL_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' The level axis comes from the feature vector while the line lies along the plane
            ' vector, so the line and the axis are derived from different inputs.
            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            cmd.SetToggleString(1 + enumKreisachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            ' The LEVEL_ALIGN refers to the plane-vector line by its saved ID.
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufSollrichtungDerFläche))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Ausrichteverfahren 1 Achse x 1 Sollnormale und Drehen um die OrientAchse
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EindrehenAufFlächeUmOrientAchse(ByRef cmd As PCDLRN.Command) As String
        'Winkelverdrehung S1 dreht auf S2
        Dim functionReturnValue As String = String.Empty
        ' Adds a nominal line through the feature point, directed along the plane vector projected
        ' into a plane built from the point and the orient vector. A block on the current
        ' alignment then follows, whose ROTATE_ALIGN refers to that line with the feature vector's
        ' axis first and the orient vector's axis second. Returns the new START_ALIGN ID or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.PlaneVector.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneOrientVektor As Math.WAI.Vektor3 = m_PlaneOrientVector.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVektor As Math.WAI.Vektor3 = CSVFeature.OrientVector.ToLocalCoordinates(cmd)
            ' The plane is built from the converted feature point and the orient vector.
            ' ProjectIntoPlane maps the plane vector into it, and the result becomes the line
            ' direction.
            Dim movWorkplanetAxis = New Math.WAI.Plane(ptLocalIstwert, vecLocalOrientVektor, "")
            Dim vecLocalPlaneVektorInWorkPlane As Math.WAI.Vektor3 = vecLocalPlaneVektor.ProjectIntoPlane(movWorkplanetAxis)
            Dim dWinkel As Double = Math.Winkel.GetWinkelToVector(vecLocalOrientVektor, vecLocalSollrichtung, vecLocalPlaneVektorInWorkPlane)
            ' Kreisachse comes from the feature vector and Drehachse from the orient vector. They
            ' fill ROTATE_ALIGN field indices 1 and 2 in that order.
            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVektor, Nothing)
            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            ' The line direction is the projected vector, not the raw plane vector.
            cmdNewFeat.PutDataRelease(vecLocalPlaneVektorInWorkPlane.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0)
            cmd.Compute()
            cmd.ReDraw()
            ' Holds the ID returned by cmds.CurrentAlignment after the line was added. It is
            ' written as REF_ID 2 of the START_ALIGN.
            Dim sLasLineID As String = cmds.CurrentAlignment.id
            ' The ROTATE_ALIGN refers to the line through this ID.
            Dim sLineID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(1 + enumKreisachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
            cmd.PutText(sLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufFlächeUmOrientAchse))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Ausrichten einer Fläche auf Sollnormale und Verdrehen um OrientAchse
    ''' oDer einfacher Drehpunkt
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EindrehenAufFlächeUmOrientAchseMitWinkel(ByRef cmd As PCDLRN.Command) As String
        'Winkelverdrehung S1 dreht auf S2 in der Richtung von Feature Z über den Winkel     
        Dim functionReturnValue As String = String.Empty
        ' Adds no construction line. The block starts from the current alignment and contains only
        ' a ROTATE_OFFSET_ALIGN about the orient vector's axis, with dWinkel as its offset.
        ' dWinkel comes from GetWinkelToVector with the orient vector, the feature vector and the
        ' projected plane vector, in that order. Returns the new START_ALIGN ID or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            ' Parent is cast to Commands explicitly here, while the other writers assign it
            ' directly.
            Dim cmds As PCDLRN.Commands = CType(cmd.Parent(), PCDLRN.Commands)
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.PlaneVector.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVektor As Math.WAI.Vektor3 = CSVFeature.OrientVector.ToLocalCoordinates(cmd)
            Dim movWorkplanetAxis As New Math.WAI.Plane(ptLocalIstwert, vecLocalOrientVektor, "")
            Dim vecLocalPlaneVektorInWorkPlane As Math.WAI.Vektor3 = vecLocalPlaneVektor.ProjectIntoPlane(movWorkplanetAxis)
            ' EindrehenAufLochSollrichtungUmOrientAchseMitWinkel passes the second and third
            ' arguments in the opposite order. That is the only difference in the commands the two
            ' methods write.
            Dim dWinkel As Double = Math.Winkel.GetWinkelToVector(vecLocalOrientVektor, vecLocalSollrichtung, vecLocalPlaneVektorInWorkPlane)

            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVektor, Nothing)
            ' ID of the alignment active at the anchor, written as REF_ID 2 so the new block
            ' starts from it.
            Dim sLasLineID As String = cmds.CurrentAlignment.id
            Dim sFeatureID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            'ReferenzæAusrichten
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            'ReferenzæOFFSET 1 Winkel drehen
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_OFFSET_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            ' The offset is set through the AlignCmnd interface of the new command rather than
            ' through a text field. This command is not marked, unlike the others in the block.
            Dim AlignCmnd As AlignCmnd = cmd.AlignmentCommand
            ' Only field index 0 is set: the orient vector's AXIS_TYPE plus one.
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            AlignCmnd.Offset = dWinkel
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)

            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufFlächeUmOrientAchseMitWinkel))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Ausrichteverfahren 1 Achse x ausrichtenauf Soll und Verdrehen um die OrientAchse mit Winkel
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EindrehenAufLochSollrichtungUmOrientAchseMitWinkel(ByRef cmd As PCDLRN.Command) As String
        'Winkelverdrehung S1 dreht auf S2
        Dim functionReturnValue As String = String.Empty
        ' Writes the same block as EindrehenAufFlächeUmOrientAchseMitWinkel: a START_ALIGN on the
        ' current alignment, one ROTATE_OFFSET_ALIGN about the orient vector's axis, and
        ' END_ALIGN. The only difference is the angle, for which GetWinkelToVector receives the
        ' projected plane vector second and the feature vector third. Returns the new START_ALIGN
        ' ID or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.PlaneVector.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVektor As Math.WAI.Vektor3 = CSVFeature.OrientVector.ToLocalCoordinates(cmd)
            Dim movWorkplanetAxis As New Math.WAI.Plane(ptLocalIstwert, vecLocalOrientVektor, "")
            Dim vecLocalPlaneVektorInWorkPlane As Math.WAI.Vektor3 = vecLocalPlaneVektor.ProjectIntoPlane(movWorkplanetAxis)
            ' The second and third arguments are in the opposite order to the sibling method, so a
            ' change to the angle has to keep the two methods apart deliberately.
            Dim dWinkel As Double = Math.Winkel.GetWinkelToVector(vecLocalOrientVektor, vecLocalPlaneVektorInWorkPlane, vecLocalSollrichtung)
            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVektor, Nothing)
            Dim sLasLineID As String = cmds.CurrentAlignment.id
            Dim sFeatureID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            'ReferenzæAusrichten
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            'ReferenzæOFFSET 1 Winkel drehen
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_OFFSET_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            Dim AlignCmnd As AlignCmnd = cmd.AlignmentCommand
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            AlignCmnd.Offset = dWinkel
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)

            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufLochSollrichtungUmOrientAchseMitWinkel))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Ausrichteverfahren 1 Achse x ausrichten auf Soll und Verdrehen um die OrientAchse
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function EindrehenAufLochsollrichtungUmOrientAchse(ByRef cmd As PCDLRN.Command) As String
        'Winkelverdrehung S1 dreht auf S2
        Dim functionReturnValue As String = String.Empty
        ' Builds the same commands from the same inputs as EindrehenAufFlächeUmOrientAchse. A line
        ' runs through the feature point along the projected plane vector. A START_ALIGN on the
        ' current alignment follows, then a ROTATE_ALIGN with the feature vector's axis first and
        ' the orient vector's axis second, referring to that line. Returns the new START_ALIGN ID
        ' or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(CSVFeature.AlignmentMatrix.NominalFeatureKS)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.Vector.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.PlaneVector.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVektor As Math.WAI.Vektor3 = CSVFeature.OrientVector.ToLocalCoordinates(cmd)
            Dim movWorkplanetAxis As New Math.WAI.Plane(ptLocalIstwert, vecLocalOrientVektor, "")
            Dim vecLocalPlaneVektorInWorkPlane As Math.WAI.Vektor3 = vecLocalPlaneVektor.ProjectIntoPlane(movWorkplanetAxis)
            Dim dWinkel As Double = Math.Winkel.GetWinkelToVector(vecLocalOrientVektor, vecLocalSollrichtung, vecLocalPlaneVektorInWorkPlane)
            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalSollrichtung, Nothing)
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVektor, Nothing)

            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.PutDataRelease(vecLocalPlaneVektorInWorkPlane.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0)

            cmd.Compute()
            cmd.ReDraw()
            ' Taken after the line was added and written as REF_ID 2, while sLineID below is the
            ' line itself.
            Dim sLasLineID As String = cmds.CurrentAlignment.id
            Dim sLineID As String = cmd.id

            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            'ReferenzæAusrichten
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(1 + enumKreisachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
            ' The ROTATE_ALIGN refers to the projected-plane-vector line.
            cmd.PutText(sLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)

            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufLochsollrichtungUmOrientAchse))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' 2. Ausrichteverfahren 1 Achse x 1 Normale ausrichten auf Soll Nebenachse bezgl der Relativen Linie
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function EindrehenAufSollrichtungDerFlächeNebenachse(ByRef cmd As PCDLRN.Command) As String
        'Soll Punkt in Fläche rein drehen
        Dim functionReturnValue As String = String.Empty
        ' Works on the MathAttibutesMTA values. It adds a line through FeatureCenterCAD along
        ' PlaneOrientVektorCAD and checks that the current alignment contains a LEVEL_ALIGN. A
        ' block on the current alignment follows, whose ROTATE_ALIGN refers to the line, with
        ' FeatureOrientVektorCAD's axis in index 1 and FeatureVektorCAD's axis in index 2. Returns
        ' the new START_ALIGN ID or empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            ' Unlike the other writers, the point comes from FeatureCenterCAD and is converted
            ' relative to the anchor instead of the alignment matrix.
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.MathAttibutesMTA.FeatureCenterCAD.ToLocalCoordinates(cmd)
            Dim vecLocalSollrichtung As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.FeatureVektorCAD.ToLocalCoordinates(cmd)
            Dim vecLocalOrientVector As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.FeatureOrientVektorCAD.ToLocalCoordinates(cmd)
            Dim vecLocalPlaneVektor As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.PlaneOrientVektorCAD.ToLocalCoordinates(cmd)

            ' The feature vector is passed here without conversion to local coordinates, whereas
            ' the orient vector on the next line is converted.
            Dim enumKreisachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(CSVFeature.MathAttibutesMTA.FeatureVektorCAD, Nothing)
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLocalOrientVector, Nothing)
            'Neue Linie anlegen für Z Achse  immer steuern in dieser der Linie 
            'Linie nom IST und in Richtung Z Ebene A und B
            cmd = cmds.Add(PCDLRN.OBTYPE.OB_LINE, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.id = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.LINE)
            cmd.Marked = True
            Dim cmdNewFeat As PCDLRN.FeatCmd = cmd.FeatureCommand
            cmdNewFeat.PutDataRelease(ptLocalIstwert.ToPCDPointData, FDATA_TYPES.DATA_XYZ, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.PutDataRelease(vecLocalPlaneVektor.ToPCDPointData, FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            cmdNewFeat.Evaluate()
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES1, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES2, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES3, 0)
            cmd.Compute()
            cmd.ReDraw()

            'Referenz Ausrichtung auf Linie
            Dim cmdReference As PCDLRN.Command = cmds.CurrentAlignment
            Dim LevelAlignCmd As PCDLRN.AlignCmnd = Nothing
            ' Holds the ID of the alignment active at the anchor, later written as REF_ID 2. The
            ' loop below advances cmdReference and does not change this value.
            Dim sLasLineID As String = cmdReference.id
            Do
                If Not cmdReference.Next() Then Exit Do
                Select Case cmdReference.Type
                    Case PCDLRN.OBTYPE.LEVEL_ALIGN
                        LevelAlignCmd = cmdReference.AlignmentCommand
                    Case PCDLRN.OBTYPE.END_ALIGN
                        Exit Do
                End Select
            Loop
            ' As in EindrehenAufSollLochrichtungNebenachse, the line added above stays in the
            ' program when this throws.
            If LevelAlignCmd Is Nothing Then Throw New Exception("LevelAlignCmd is nothing")

            Dim sFeatureID As String = cmd.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' REF_ID 2 names the alignment active at the anchor.
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)

            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' Index 1 gets the orient vector's axis and index 2 the feature vector's axis, the
            ' reverse of EindrehenAufFlächeUmOrientAchse.
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
            cmd.SetToggleString(1 + enumKreisachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
            cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            functionReturnValue = functionReturnValue

        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufSollrichtungDerFlächeNebenachse))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Relative Linien Messpunkte kommen durch den ImportAPU als ungedrehte Messblätter hier kann aber ein anderes Alignment vorliegen
    ''' diese Ausrichtungen verdrehen 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks>Ausrichteverfahren 2: bezogen auf ein Linine und aktives Alignment 
    ''' für oriertPunkte mit einer Achse gleichbezogen auf Y oder Z Richtung ausrichten</remarks>
    Public Function EindrehenDerNebenachseAufLineCommand(ByVal cmdLine As Command,
                                                         ByRef cmd As PCDLRN.Command,
                                                         ByVal OffsetMode As ENUM_LINEOffSETMODE) As String
        'Winkelverdrehung Aufgemessene Feature Punkt mit Bezugslinie ausrichten
        Dim functionReturnValue As String = String.Empty
        ' Places a block behind cmd that refers to a separate command, cmdLine. It reads cmdLine's
        ' measured direction and start point, rotates the line's axis against the feature vector's
        ' axis using cmdLine, and translates on an axis derived from the line and the feature
        ' direction. An offset is added when the derived value exceeds 0.001 in magnitude. Only
        ' OB_ICHK, OB_IPTS and OB_IPTSR are accepted; other types or a Nothing cmdLine return
        ' empty. Otherwise returns the new START_ALIGN ID.
        Try
            If cmdLine Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            Select Case cmdLine.Type
                Case OBTYPE.OB_ICHK, OBTYPE.OB_IPTS, OBTYPE.OB_IPTSR

                    ' The command collection is taken from cmdLine, but the block is inserted
                    ' behind cmd further down, so both must belong to the same program.
                    Dim cmds As PCDLRN.Commands
                    cmds = cmdLine.Parent
                    ' Both the feature center and the feature vector are converted relative to
                    ' cmdLine.
                    Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.MathAttibutesMTA.FeatureCenterCAD.ToLocalCoordinates(cmdLine)
                    Dim vecLocalSollrichtung_Line As Math.WAI.Vektor3 = CSVFeature.MathAttibutesMTA.FeatureVektorCAD.ToLocalCoordinates(cmdLine)
                    ' Empty PointData containers created through COM. GetData below is called
                    ' without coordinate-system or alignment arguments, unlike the other data
                    ' reads in this class.
                    Dim pdVektor As PointData = TryCast(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)
                    Dim ptLine As PointData = TryCast(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)
                    cmdLine.FeatureCommand.GetData(pdVektor, PCDLRN.FDATA_TYPES.DATA_IJK, FDATA_DATASET.DS_MEASURED)
                    cmdLine.FeatureCommand.GetData(ptLine, PCDLRN.FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_MEASURED)
                    Dim vecLine As New Math.WAI.Vektor3(pdVektor)
                    Dim ptStart As New Math.WAI.Point(ptLine)
                    ' The feature axis is derived from the unconverted FeatureVektorCAD, while the
                    ' line axis comes from the measured line direction.
                    Dim enumSollLochaxis As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(CSVFeature.MathAttibutesMTA.FeatureVektorCAD, Nothing)
                    Dim enumLinieAchse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDRotateAxisForVW(vecLine, Nothing)

                    'Referenz Ausrichtung auf Linie
                    Dim sLasLineID As String = cmds.CurrentAlignment.id
                    ' cmdLine's ID is the reference for both the ROTATE_ALIGN and the TRANS_ALIGN.
                    Dim sFeatureID As String = cmdLine.id

                    Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
                    ' The insertion point is set only here, because the earlier steps only read
                    ' data.
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
                    Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                    cmd.Marked = True
                    cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
                    Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
                    cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
                    cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
                    Dim uiDStartAlignment As New ClsUID(cmd)

                    cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
                    Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                    cmd.Marked = True
                    ' Index 1 is the line's axis and index 2 the feature vector's axis.
                    cmd.SetToggleString(1 + enumLinieAchse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
                    cmd.SetToggleString(1 + enumSollLochaxis, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
                    cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)

                    ' The translation axis comes from GetPCDOriginAxisForVW applied to
                    ' Vektor3.Cross of the measured line direction and the converted feature
                    ' direction. It therefore depends on both vectors and on their order.
                    Dim enumTransAchse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDOriginAxisForVW(Math.WAI.Structures.Vektor3.Cross(vecLine, vecLocalSollrichtung_Line))
                    cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
                    Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                    cmd.Marked = True
                    cmd.SetToggleString(1 + enumTransAchse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) ' Zustellen
                    ' The TRANS_ALIGN also refers to cmdLine.
                    cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
                    Dim dOffset As Double = 0
                    ' Point difference used only in DISTANCE_TO_FEATURE_CENTER mode.
                    Dim ptOffsetFeature As Math.WAI.Point = ptStart - ptLocalIstwert
                    ' Example on a Y axis with line start Y = 12.5 and feature center Y = 10.
                    ' IN_CURRENT_ALIGNMENT gives dOffset = -12.5, and DISTANCE_TO_FEATURE_CENTER
                    ' gives -(12.5 - 10) = -2.5. If enumTransAchse matches none of the cases,
                    ' dOffset stays 0 and no offset command is written.
                    Select Case enumTransAchse
                        Case AXIS_TYPE.X_AXIS, AXIS_TYPE.XP_AXIS
                            Select Case OffsetMode
                                Case ENUM_LINEOffSETMODE.IN_CURRENT_ALIGNMENT
                                    dOffset = -ptStart.X
                                Case ENUM_LINEOffSETMODE.DISTANCE_TO_FEATURE_CENTER
                                    dOffset = -ptOffsetFeature.X
                            End Select
                        Case AXIS_TYPE.Y_AXIS, AXIS_TYPE.YP_AXIS
                            Select Case OffsetMode
                                Case ENUM_LINEOffSETMODE.IN_CURRENT_ALIGNMENT
                                    dOffset = -ptStart.Y
                                Case ENUM_LINEOffSETMODE.DISTANCE_TO_FEATURE_CENTER
                                    dOffset = -ptOffsetFeature.Y
                            End Select
                        Case AXIS_TYPE.Z_AXIS, AXIS_TYPE.ZP_AXIS
                            Select Case OffsetMode
                                Case ENUM_LINEOffSETMODE.IN_CURRENT_ALIGNMENT
                                    dOffset = -ptStart.Z
                                Case ENUM_LINEOffSETMODE.DISTANCE_TO_FEATURE_CENTER
                                    dOffset = -ptOffsetFeature.Z
                            End Select
                    End Select

                    'Neg, da die PKte negativ Translatiert werden sollen
                    If System.Math.Abs(dOffset) > 0.001 Then
                        ' With a magnitude of 0.001 or less, nothing is added, so tiny residues do
                        ' not produce an offset step.
                        cmd = cmds.Add(OBTYPE.TRANS_OFFSET_ALIGN, True)
                        Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                        cmd.Marked = True
                        ' ReDraw comes before the value is written into FIELD_TEXT3, as in the
                        ' other conditional offset steps of this class.
                        cmd.SetToggleString(1 + enumTransAchse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                        cmd.ReDraw()
                        ' The value is written as text with ten decimals in the current culture's
                        ' format, for example -2.5 becomes -2.5000000000.
                        cmd.PutText(dOffset.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
                    End If
                    cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
                    Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                    cmd.Marked = True
                    ' Places the cursor behind END_ALIGN directly, and RedrawStartAlignment below
                    ' does the same again.
                    cmds.InsertionPointAfter(cmd)
                    functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
                    functionReturnValue = functionReturnValue

                ' Other command types leave the program unchanged.
                Case Else
                    functionReturnValue = String.Empty
            End Select
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenDerNebenachseAufLineCommand))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function


    ''' <summary>
    ''' obsolete 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function EindrehenAufIstebene1(ByRef cmd As PCDLRN.Command) As String
        'Winkelverdrehung Aufgemessene Feature Punkt mit Istebene 1 ausrichten
        Dim functionReturnValue As String = String.Empty
        ' Levels on the nominal direction of the command stored as Istebene1 in
        ' GemesseneElementeDictionary. It then translates on one axis chosen from
        ' m_FeaturePCDLevelAxis, referring to Istebene1. A translation offset of minus the feature
        ' center coordinate on that axis is added when it exceeds 0.001 in magnitude. Throws into
        ' the message box when there is no Istebene1 entry. Returns the new START_ALIGN ID or
        ' empty.
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            ' The center comes from GetFeatureCenterFlipDependent converted relative to the
            ' anchor, and its coordinates become the offsets below.
            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd)

            'Bei Istebene 1 die Ganze X Achse als Referenzlinie für das in x wiederstehendeähnliche für Y und Z
            Dim pd1 As PointData = TryCast(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)
            Dim vecIstebene1 As New Math.WAI.Vektor3
            Dim sLasLineID As String
            If CSVFeature.GemesseneElementeDictionary.ContainsKey("Istebene1") Then
                Dim uidIstebene1 As PCDWrapper.ClsUID = CSVFeature.GemesseneElementeDictionary.Item("Istebene1")
                ' The stored UID is resolved to the command in this program.
                Dim cmdIstebene1 As PCDLRN.Command = cmds.FindByUniqueID(uidIstebene1.Hi, uidIstebene1.Lo)
                ' Read with CS_USE_PARENT and CurrentAlignment.ID, so the direction is expressed
                ' in the alignment active at the anchor.
                cmdIstebene1.FeatureCommand.GetData(pd1, PCDLRN.FDATA_TYPES.DATA_IJK, PCDLRN.FDATA_DATASET.DS_NOMINAL, PCDLRN.FDATA_COORDSYS.CS_USE_PARENT, CurrentAlignment.ID)
                vecIstebene1 = New Math.WAI.Vektor3(pd1)

                sLasLineID = cmdIstebene1.id
            Else
                Throw New Exception("Istebene1 not found")
            End If

            ' The level axis uses GetPCDLevelAxisForVW on the Istebene1 direction, not
            ' GetPCDRotateAxisForVW as the rotating writers do.
            Dim enumDrehAchse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDLevelAxisForVW(vecIstebene1, False)
            Dim PrimZ As Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            ' These become REF_ID 1 and 2: the GETSETTING value and the alignment active at the
            ' anchor.
            Dim sText() As String = {PrimZ.StringValue, CurrentAlignment.ID}
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            cmd.PutText(sText(0), PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sText(1), PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            Dim uiDStartAlignment As New ClsUID(cmd)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)

            cmd = cmds.Add(PCDLRN.OBTYPE.LEVEL_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(1 + enumDrehAchse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Heruntergerechnet
            ' The LEVEL_ALIGN and the TRANS_ALIGN below both refer to the Istebene1 command.
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)

            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True

            ' The translation axis comes from m_FeaturePCDLevelAxis, not from enumDrehAchse. X
            ' maps to toggle 2, Y to 3 and Z to 1, the same mapping the other translation steps
            ' here use.
            Select Case m_FeaturePCDLevelAxis
                Case AXIS_TYPE.X_AXIS, AXIS_TYPE.XP_AXIS
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                Case AXIS_TYPE.Y_AXIS, AXIS_TYPE.YP_AXIS
                    cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                Case AXIS_TYPE.Z_AXIS, AXIS_TYPE.ZP_AXIS
                    cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            End Select
            cmd.PutText(sLasLineID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)

            'Negative Werte
            Select Case m_FeaturePCDLevelAxis
                ' Example on an X axis: a center X of 3.2 writes an offset of -3.2000000000, while
                ' a center X of 0.0005 adds no offset command.
                Case AXIS_TYPE.X_AXIS, AXIS_TYPE.XP_AXIS
                    If System.Math.Abs(ptLocalIstwert.X) > 0.001 Then
                        cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                        Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                        cmd.Marked = True
                        cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                        cmd.ReDraw()
                        cmd.PutText((-ptLocalIstwert.X).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
                    End If

                Case AXIS_TYPE.Y_AXIS, AXIS_TYPE.YP_AXIS
                    If System.Math.Abs(ptLocalIstwert.Y) > 0.001 Then
                        cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                        Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                        cmd.Marked = True
                        cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                        cmd.ReDraw()

                        cmd.PutText((-ptLocalIstwert.Y).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
                    End If

                Case AXIS_TYPE.Z_AXIS, AXIS_TYPE.ZP_AXIS
                    If System.Math.Abs(ptLocalIstwert.Z) > 0.001 Then
                        cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                        Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                        cmd.Marked = True
                        cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                        cmd.ReDraw()
                        cmd.PutText((-ptLocalIstwert.Z).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
                    End If
            End Select
            ' RedrawStartAlignment runs before END_ALIGN is added, so it treats the last TRANS or
            ' TRANS_OFFSET command as the block end and sets the insertion point behind it. The
            ' END_ALIGN on the next line is added there and gets no arm assignment or mark.
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(EindrehenAufIstebene1))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Manuell vorgelesen Startpunkt des Scannings 
    ''' alignen mit aktueller Ebene auf x/y werte mit Translation 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AusrichtungÜberDenManuellenReadPoint(ByRef cmd As PCDLRN.Command) As String
        ' Moves the origin onto a manually read point. After a START_ALIGN on the current
        ' alignment, three TRANS_ALIGN steps on toggles 2, 3 and 1 refer to the command stored as
        ' Lesepunkt. Each is followed by an offset of minus the matching feature center coordinate
        ' when that exceeds 0.001 in magnitude. Throws into the message box when the key is
        ' missing or its UID does not resolve. Returns the new START_ALIGN ID or empty.
        Dim functionReturnValue As String = String.Empty
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If
            ' Checked before anything is inserted, so a missing key leaves the program unchanged.
            If Not CSVFeature.GemesseneElementeDictionary.ContainsKey("Lesepunkt") Then Throw New Exception("Lesepunkt not found")
            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            Dim oReadPointUID As ClsUID = CSVFeature.GemesseneElementeDictionary.Item("Lesepunkt")
            Dim cmdReadPoint As PCDLRN.Command = cmds.FindByUniqueID(oReadPointUID.Hi, oReadPointUID.Lo)
            ' Also checked before insertion, though CurrentAlignment has already been updated by
            ' this point.
            If cmdReadPoint Is Nothing Then Throw New Exception("cmdReadPoint Is Nothing")
            'Verlauf mit der Ebene Projektion XY nach Z

            Dim ptLocalIstwert As Math.WAI.Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd)
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)

            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' REF_ID 2 is the alignment active at the anchor.
            cmd.PutText(cmds.CurrentAlignment.id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)

            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Zustellen
            ' The read point's ID is the reference for all three translations.
            cmd.PutText(cmdReadPoint.id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            ' Example: a center of (4, 0, -1.5) writes an X offset of -4.0000000000, no Y offset,
            ' and a Z offset of 1.5000000000, each directly behind its own TRANS_ALIGN.
            If System.Math.Abs(ptLocalIstwert.X) > 0.001 Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Zustellen
                cmd.ReDraw()
                cmd.PutText((-ptLocalIstwert.X).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            End If
            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Zustellen
            cmd.PutText(cmdReadPoint.id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            If System.Math.Abs(ptLocalIstwert.Y) > 0.001 Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Zustellen
                cmd.ReDraw()
                cmd.PutText((-ptLocalIstwert.Y).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            End If
            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0) 'Zustellen
            cmd.PutText(cmdReadPoint.id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            If System.Math.Abs(ptLocalIstwert.Z) > 0.001 Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                cmd.ReDraw()
                cmd.PutText((-ptLocalIstwert.Z).ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            End If
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            functionReturnValue = functionReturnValue
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(AusrichtungÜberDenManuellenReadPoint))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Translatiert die Aktuelle Alignment auf achse X Y Z so daß die Koordinatenachse auf SymHit.Vector kommt  
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransAlignVWHitRelevanteAchse(ByRef cmd As PCDLRN.Command, ByVal SymHit As ClsVWHit) As String
        ' Adds a block on the current alignment with a single TRANS_ALIGN that refers to
        ' SymHit.ID, on the axis GetPCDLevelAxisForVW derives from SymHit.Vector. No offset step
        ' is written. The title is built before the Try so the Catch can use it. Returns the new
        ' START_ALIGN ID or empty.
        Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(TransAlignVWHitRelevanteAchse))
        Dim functionReturnValue As String = String.Empty

        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands
            cmds = cmd.Parent
            cmds.InsertionPointAfter(cmd)

            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            ' The axis comes from the hit vector as passed, without conversion. An axis outside
            ' the X, Y and Z cases below leaves the TRANS_ALIGN without an axis toggle.
            Dim enumDrehachse As Math.WAI.Structures.AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDLevelAxisForVW(SymHit.Vector, False)
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)

            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' REF_ID 2 is the alignment active at the anchor.
            cmd.PutText(cmds.CurrentAlignment().id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)

            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' X maps to toggle 2, Y to 3 and Z to 1, as in the other translation writers.
            Select Case enumDrehachse
                Case Math.WAI.Structures.AXIS_TYPE.X_AXIS, Math.WAI.Structures.AXIS_TYPE.XP_AXIS
                    cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                Case Math.WAI.Structures.AXIS_TYPE.Y_AXIS, Math.WAI.Structures.AXIS_TYPE.YP_AXIS
                    cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                Case Math.WAI.Structures.AXIS_TYPE.Z_AXIS, Math.WAI.Structures.AXIS_TYPE.ZP_AXIS
                    cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            End Select
            cmd.PutText(SymHit.ID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            functionReturnValue = functionReturnValue

        Catch ex As Exception
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' The shift of the current alignment into the VW hit along its relevant axis (TransAlignVWHitRelevanteAchse).
    ''' </summary>
    Public Function AusrichtungTransOffsetAufVWHIT(ByRef cmd As PCDLRN.Command, ByVal SymHit As ClsVWHit) As String
        ' A second entry point that writes exactly what TransAlignVWHitRelevanteAchse writes.
        Return TransAlignVWHitRelevanteAchse(cmd, SymHit)
    End Function
    ''' <summary>
    ''' Translatiert die Aktuelle Alignment auf allen Achsen  
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TransAlignAlleAchse(ByRef cmd As PCDLRN.Command, ByVal sFeatureID As String) As String
        ' Adds a block on the current alignment with three TRANS_ALIGN steps on toggles 2, 3 and
        ' 1, all referring to sFeatureID, and no offsets. Unlike the other writers, it creates
        ' START_ALIGN and END_ALIGN first, fills the block from inside, and does no arm
        ' assignment. A Nothing cmd is thrown into the message box rather than returned quietly.
        ' Returns the new START_ALIGN ID or empty.
        Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(TransAlignAlleAchse))
        Dim functionReturnValue As String = String.Empty

        Try
            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
            Dim cmds As PCDLRN.Commands = cmd.Parent

            cmds.InsertionPointAfter(cmd)

            ' Taken from the alignment command active at the anchor and written as REF_ID 2 of the
            ' new START_ALIGN.
            Dim sLevelAlignID As String = cmds.CurrentAlignment.AlignmentCommand.id
            Dim sID As String = GetNextID(Me.CSVFeature, ENUM_GETNEXTID_TYPE.AUSRICHTUNG)

            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            Dim uiDStartAlignment As New ClsUID(cmd)
            ' END_ALIGN is added right after START_ALIGN, so the TRANS steps must be inserted
            ' between them.
            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            cmd.Marked = True
            Dim uiDEndAlignment As New ClsUID(cmd)
            ' Puts the cursor behind START_ALIGN and returns it, so its fields can be filled and
            ' the TRANS steps land inside the block.
            cmd = uiDStartAlignment.FindCommandAndPositionCursorBehindIt()
            cmd.PutText(sID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            cmd.PutText(sLevelAlignID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)

            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            ' Each TRANS_ALIGN is marked after its fields are written.
            cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.Marked = True

            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.Marked = True


            cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
            cmd.PutText(sFeatureID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.Marked = True

            ' cmd is the last TRANS_ALIGN here, so RedrawStartAlignment sets the insertion point
            ' behind it. The next line moves it behind END_ALIGN instead.
            functionReturnValue = RedrawStartAlignment(uiDStartAlignment, cmd)
            cmd = uiDEndAlignment.FindCommandAndPositionCursorBehindIt()
            functionReturnValue = functionReturnValue

        Catch ex As Exception
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Reads the measured center of the circle stored as KreisSuchlauf1, in the current alignment.
    ''' It pairs that center with the unflipped feature vector and the circle's ID in a ClsVWHit and
    ''' hands it, with cmd, to Schreibe_AusrichtungTransOffset_VW_HIT in CIRCLE_MODE. The return
    ''' value is the empty string in every case.
    ''' </summary>
    Public Function AusrichtungMeasCircleSuchlauf1(ByRef cmd As PCDLRN.Command) As String
        Dim functionReturnValue As String = String.Empty
        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            'Den Istwert vom letzten Alignment nehmen
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            ' Item is read without a ContainsKey check, unlike the Lesepunkt and Istebene1
            ' lookups.
            Dim oCmdKreis As ClsUID = CSVFeature.GemesseneElementeDictionary.Item("KreisSuchlauf1")
            Dim cmdKreisSuchlauf1 As PCDLRN.Command = cmds.FindByUniqueID(oCmdKreis.Hi, oCmdKreis.Lo)
            If cmdKreisSuchlauf1 Is Nothing Then Throw New Exception("cmdKreisSuchlauf1 Is Nothing")
            Dim FC As PCDLRN.FeatCmd = cmdKreisSuchlauf1.FeatureCommand
            ' The PointData is only a container, which GetData overwrites with the measured XYZ in
            ' the current alignment.
            Dim pd As PointData = New Math.WAI.Point(cmdKreisSuchlauf1).ToPCDPointData
            FC.GetData(pd, FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_MEASURED, FDATA_COORDSYS.CS_USE_PARENT, cmds.CurrentAlignment.ID, PCDLRN.ENUM_PLANE_TYPE.PT_DEFAULTPLANE)
            Dim vwLesepunkt As New Math.WAI.Point(pd)
            ' The unflipped vector, converted relative to the anchor, becomes the hit direction.
            Dim vwVector As Math.WAI.Vektor3 = CSVFeature.UnflippedVector.ToLocalCoordinates(cmd)
            Dim enumSollLochaxis As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDLevelAxisForVW(vwVector, False)
            Dim symHit As New ClsVWHit(vwLesepunkt, vwVector, cmdKreisSuchlauf1.id)
            Schreibe_AusrichtungTransOffset_VW_HIT(cmd, Me.CSVFeature, symHit, TRANS_OFFSET_MODE.CIRCLE_MODE)
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(AusrichtungMeasCircleSuchlauf1))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Writes an alignment with the fixed ID LKS_ plus the feature name, starting from the current
    ''' alignment. It adds TRANS_ALIGN steps referring to CSVFeature.ID, then a ROTATE_ALIGN
    ''' referring to the line LINIE_ plus the first Elementstift feature name. Throws into the
    ''' message box if the feature, the Elementstift or that line is not found by ID. Returns the
    ''' empty string in every case.
    ''' </summary>
    Public Function ElementSitzNorralor(ByRef cmd As PCDLRN.Command) As String
        Dim functionReturnValue As String = String.Empty

        Try
            If cmd Is Nothing Then
                functionReturnValue = String.Empty
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
            '******************Hier das NorraLor AlignmentKommando******************
            Dim sKugelID As String = CSVFeature.NorralorAttributes.ElementstiftCollection.Item(0).GetCSVFeature().CSVFeatureName
            Dim sKegelID As String = CSVFeature.CSVFeatureName
            ' The three commands are looked up by ID and checked below, before anything is
            ' inserted.
            Dim cmdKegelsitz As PCDLRN.Command = cmds.Item(sKegelID)
            Dim cmdKugelsitz As PCDLRN.Command = cmds.Item(sKugelID)
            Dim cmdLinieElementstift As PCDLRN.Command = cmds.Item("LINIE_" & sKugelID)

            If cmdKegelsitz Is Nothing Then Throw New Exception("cmdElementsitz is Nothing")
            If cmdKugelsitz Is Nothing Then Throw New Exception("cmdElementstift is Nothing")
            If cmdLinieElementstift Is Nothing Then Throw New Exception("cmdLinieElementstift is Nothing")
            ' The ID is built from CSVFeatureName, but RecallLKSElementSitzNorralor builds it from
            ' CSVFeature.ID. Both must give the same text, or the recall names an alignment that
            ' does not exist.
            Dim sLKS_KegelID As String = "LKS_" & sKegelID
            'Tastkugel Sollwert eingeben 
            cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            ' The UID is taken right after the Add and used at the end to redraw the START_ALIGN.
            Dim uiDStartAlignment As New ClsUID(cmd)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' A fixed, name-based ID, not one from GetNextID.
            cmd.PutText(sLKS_KegelID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' REF_ID 2 is the alignment active at the anchor.
            cmd.PutText(cmds.CurrentAlignment.id, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 2)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)

            ' The unflipped vector, converted relative to the anchor, is passed to
            ' GetPCDLevelAxisForVW, as in AusrichtungMeasCircleSuchlauf1.
            Dim enumDrehachse As AXIS_TYPE = Math.WAI.Structures.Vektor3.GetPCDLevelAxisForVW(CSVFeature.UnflippedVector.ToLocalCoordinates(cmd), False)

            Dim bAlignmentRegelLine As Boolean = False
            Dim bAlignmentrRegelLineFP As Boolean = False
            Dim bAlignmentRegelLineTP As Boolean = False
            ' The flags pick the two translations not on the level axis, using the X to 2, Y to 3,
            ' Z to 1 toggle mapping of the other writers. X gives toggles 3 and 1, Y gives 2 and
            ' 1, and Z gives 2 and 3. An axis outside these cases adds no translation.
            Select Case enumDrehachse
                Case AXIS_TYPE.X_AXIS, AXIS_TYPE.XP_AXIS
                    bAlignmentrRegelLineFP = True
                    bAlignmentRegelLineTP = True
                Case AXIS_TYPE.Y_AXIS, AXIS_TYPE.YP_AXIS
                    bAlignmentRegelLine = True
                    bAlignmentRegelLineTP = True
                Case AXIS_TYPE.Z_AXIS, AXIS_TYPE.ZP_AXIS
                    bAlignmentRegelLine = True
                    bAlignmentrRegelLineFP = True
            End Select

            If bAlignmentRegelLine = True Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                cmd.PutText(CSVFeature.ID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            End If
            If bAlignmentrRegelLineFP = True Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                cmd.PutText(CSVFeature.ID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)

            End If

            If bAlignmentRegelLineTP = True Then
                cmd = cmds.Add(PCDLRN.OBTYPE.TRANS_ALIGN, True)
                Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
                cmd.PutText(CSVFeature.ID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            End If
            'Kugel auf  Achse gelegten Kegel ausrichten'
            cmd = cmds.Add(PCDLRN.OBTYPE.ROTATE_ALIGN, True)
            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' Field index 1 is fixed to toggle 2, and index 2 takes the level axis plus one.
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 1)
            cmd.SetToggleString(1 + enumDrehachse, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 2)
            ' The rotation refers to the LINIE_ command found above.
            cmd.PutText(cmdLinieElementstift.ID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)

            cmd = cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            Dim uiDEndAlignment As New ClsUID(cmd)

            Sub_AssignArm(cmd, Me.CSVFeature.ArmAssignment, False)
            cmd.Marked = True
            ' The steps of RedrawStartAlignment are done inline here: the START_ALIGN is redrawn
            ' and the cursor is placed behind END_ALIGN, but its ID is not returned.
            cmd = cmds.FindByUniqueID(uiDStartAlignment.Hi, uiDStartAlignment.Lo)
            cmd.ReDraw()

            cmd = cmds.FindByUniqueID(uiDEndAlignment.Hi, uiDEndAlignment.Lo)
            cmds.InsertionPointAfter(cmd)
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(ElementSitzNorralor))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Adds a RECALL_ALIGN behind cmd that recalls LKS_ plus CSVFeature.ID. The recall command is
    ''' returned and also replaces the caller's cmd. It is added even if the current alignment
    ''' already has that ID, and no arm assignment is done. Returns Nothing when cmd is Nothing or a
    ''' step throws.
    ''' </summary>
    Public Function RecallLKSElementSitzNorralor(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
        Dim functionReturnValue As PCDLRN.Command = Nothing

        Try
            If cmd Is Nothing Then
                functionReturnValue = Nothing
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands = cmd.Parent

            cmds.InsertionPointAfter(cmd)
            cmd = cmds.Add(PCDLRN.OBTYPE.RECALL_ALIGN, True)
            cmd.Marked = True
            ' This must match the ID written by ElementSitzNorralor, or the recall points to no
            ' alignment.
            Dim sLKS_KegelID As String = "LKS_" & CSVFeature.ID
            ' FIELD_TOGGLES6 is set before the REF_ID, in both recall writers.
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES6, 0)
            cmd.PutText(sLKS_KegelID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            functionReturnValue = cmd
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(RecallLKSElementSitzNorralor))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' Adds a RECALL_ALIGN of WKS behind cmd unless the alignment active there already has that ID;
    ''' in that case nothing is written and cmd itself is returned. Otherwise it returns the new
    ''' recall command, which also replaces the caller's cmd. Returns Nothing on a Nothing cmd or an
    ''' error.
    ''' </summary>
    Public Function RecallWKSNorralor(ByRef cmd As PCDLRN.Command) As PCDLRN.Command
        Dim functionReturnValue As PCDLRN.Command = Nothing

        Try
            If cmd Is Nothing Then
                functionReturnValue = Nothing
                Exit Try
            End If

            Dim cmds As PCDLRN.Commands = cmd.Parent

            cmds.InsertionPointAfter(cmd)
            ' Read after moving the insertion point, as in the other writers.
            If cmds.CurrentAlignment.id = "WKS" Then
                functionReturnValue = cmd
                Exit Try
            End If
            cmd = cmds.Add(PCDLRN.OBTYPE.RECALL_ALIGN, True)
            cmd.Marked = True
            Dim sWKSID As String = "WKS"
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES6, 0)
            cmd.PutText(sWKSID, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 0)
            functionReturnValue = cmd
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(RecallWKSNorralor))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return functionReturnValue
    End Function
    ''' <summary>
    ''' For the two ENUM_COMPANIES values listed only, ensures an alignment with ID sAlignID exists.
    ''' If it does not, it searches for an anchor, writes a zero-offset alignment through
    ''' WKSMitNullverschiebung and sets the insertion point again. Any other value returns
    ''' immediately without changes.
    ''' </summary>
    Public Sub WKSIfNotYetPresent(ByVal cmd As Command, ByVal sAlignID As String, ByVal Firma As ENUM_COMPANIES)
        Dim cmds As PCDLRN.Commands
        Try
            Select Case Firma
                Case ENUM_COMPANIES.VW_Do_GP12, ENUM_COMPANIES.VW_Do_MPF

                Case Else
                    Exit Sub
            End Select

            cmds = cmd.Parent
            Dim iUidHi As Integer
            Dim iUidLo As Integer
            ' The caller's command is remembered by UID because cmd is reused while searching for
            ' an anchor.
            cmd.GetUniqueID(iUidHi, iUidLo)
            Dim rxRes As Match = Nothing
            ' An existing command with this ID counts only if it is an alignment. A non-alignment
            ' command with the same ID leads to a new alignment being written.
            Dim cmdA As PCDLRN.Command = cmds.Item(sAlignID)
            Dim bAlignmentPresend As Boolean = False
            If Not cmdA Is Nothing Then
                If cmds.Item(sAlignID).IsAlignment Then bAlignmentPresend = True
            End If
            If bAlignmentPresend = False Then
                cmd = cmds.LastCommand
                ' Anchor search order is the command WKS_ALIGNMENT_VWG, then WKS_ALIGNMENT_S, then
                ' a scan. Prev steps a found command object to its predecessor.
                cmd = cmds.Item("WKS_ALIGNMENT_VWG")
                If Not cmd Is Nothing Then cmd.Prev()
                If cmd Is Nothing Then
                    cmd = cmds.Item("WKS_ALIGNMENT_S")
                    If Not cmd Is Nothing Then cmd.Prev()
                    If cmd Is Nothing Then
                        ' Scans from the first command. The first OB_APT stops the scan one
                        ' command earlier, and so does the first command whose ID matches RegexVW
                        ' at character position 1, going one more step back when that predecessor
                        ' is an OB_ENDAPPEND. If nothing matches, cmd ends on the last command.
                        For i As Integer = 1 To cmds.Count Step 1
                            cmd = cmds.Item(i)
                            If cmd.Type = PCDLRN.OBTYPE.OB_APT Then
                                cmd.Prev()
                                Exit For
                            End If
                            ' Index() = 1 requires the match to begin at the second character of
                            ' the ID, not at its start.
                            rxRes = SharedCompiledRegex.RegexVW.Match(cmd.id)
                            If rxRes.Success = True AndAlso rxRes.Index() = 1 Then
                                cmd.Prev()
                                If Not cmd.Type = OBTYPE.OB_ENDAPPEND Then
                                    Exit For
                                Else
                                    cmd.Prev()
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' rxRes stays Nothing when a named anchor was found, when the first command is an
                ' OB_APT, or when there are no commands. In all of these cases the new alignment
                ' goes behind the caller's command instead of the found position.
                If rxRes Is Nothing Then
                    cmd = cmds.FindByUniqueID(iUidHi, iUidLo)
                End If
                cmds.InsertionPointAfter(cmd)
                ' The zero-offset block is written behind cmd, and cmd comes back referring to its
                ' END_ALIGN.
                WKSMitNullverschiebung(cmd, cmds, sAlignID)
                ' Only after a scan is cmd reset to the caller's command. Otherwise it keeps the
                ' END_ALIGN set by WKSMitNullverschiebung.
                If Not rxRes Is Nothing Then
                    cmd = cmds.FindByUniqueID(iUidHi, iUidLo)
                End If
                Dim myRec As New PCDWrapper.ClsCommandWrapper(cmd, Nothing)
                ' The insertion point ends behind the caller's command after a scan, or behind the
                ' new END_ALIGN otherwise.
                cmds.InsertionPointAfter(cmd)
            End If
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(WKSIfNotYetPresent))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Finishes a block, and cmd must be the block's last command on entry. It saves the last
    ''' command's UID, finds the START_ALIGN by uiDStartAlignment and redraws it, returning its ID.
    ''' It then puts the insertion point behind the last command, which cmd refers to again on
    ''' return. On error the message box is shown and the empty string is returned.
    ''' </summary>
    Private Function RedrawStartAlignment(ByRef uiDStartAlignment As ClsUID, ByRef cmd As PCDLRN.Command) As String
        Dim functionReturnValue As String = String.Empty
        Try
            Dim cmds As PCDLRN.Commands = cmd.Parent
            ' Saved first because cmd is reassigned to the START_ALIGN on the next line.
            Dim uiDEndAlignment As New ClsUID(cmd)
            cmd = cmds.FindByUniqueID(uiDStartAlignment.Hi, uiDStartAlignment.Lo)
            cmd.ReDraw()
            ' The ID is read after ReDraw.
            functionReturnValue = cmd.id
            cmd = cmds.FindByUniqueID(uiDEndAlignment.Hi, uiDEndAlignment.Lo)
            cmds.InsertionPointAfter(cmd)
        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(RedrawStartAlignment))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Writes a no-report comment and, behind it, an alignment with ID sAlignID whose three
    ''' TRANS_OFFSET_ALIGN steps on toggles 2, 3 and 1 all have the value 0. Only the comment and
    ''' the START_ALIGN get an arm assignment. The START_ALIGN's UID is stored in
    ''' m_LastAlignmentUID, and cmd refers to the END_ALIGN on return.
    ''' </summary>
    Private Sub WKSMitNullverschiebung(ByRef cmd As PCDLRN.Command, _Cmds As PCDLRN.Commands, ByVal sAlignID As String)

        Try
            Dim Cmds As PCDLRN.Commands = _Cmds
            Cmds.InsertionPointAfter(cmd)
            Dim prgPart As PCDLRN.PartProgram = Cmds.Parent
            Dim currArm As PCDLRN.PPArm = prgPart.CurrentArm
            Dim enumArmAssignment As ENUM_ARMASSIGNMENT = 0
            ' The assignment depends only on ConnectedToSlave: Slave when connected, otherwise the
            ' zero value of ENUM_ARMASSIGNMENT.
            If prgPart.ConnectedToSlave = True Then
                enumArmAssignment = ENUM_ARMASSIGNMENT.Slave
            End If

            Schreibe_KommentarNoReport(cmd, "$$ WKS ERSTELLEN", enumArmAssignment)
            ' The insertion point is set again after the comment call, so the block is placed
            ' behind cmd as it stands after that call.
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.START_ALIGN, True)
            Sub_AssignArm(cmd, enumArmAssignment, True)
            cmd.Marked = True
            cmd.PutText(sAlignID, PCDLRN.ENUM_FIELD_TYPES.ID, 0)
            Dim oReferenceVar As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(""LangStr(57002)"")")
            cmd.PutText(oReferenceVar.StringValue, PCDLRN.ENUM_FIELD_TYPES.REF_ID, 1)
            ' No REF_ID 2 is written, so this alignment names no previous alignment.
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            Dim uiDStartAlignment As New ClsUID(cmd)

            ' The START_ALIGN's UID is copied into m_LastAlignmentUID.
            cmd.GetUniqueID(m_LastAlignmentUID.Hi, m_LastAlignmentUID.Lo)
            Cmds.InsertionPointAfter(cmd)
            ' END_ALIGN follows START_ALIGN immediately, and the offsets are inserted between them
            ' after the cursor is moved back.
            cmd = Cmds.Add(PCDLRN.OBTYPE.END_ALIGN, True)
            cmd.Marked = True
            Dim uiDEndAlignment As New ClsUID(cmd)

            ' Moves the cursor behind START_ALIGN. Each offset then sets the insertion point
            ' behind itself, so the three stay in the order 2, 3, 1.
            uiDStartAlignment.FindCommandAndPositionCursorBehindIt()
            cmd = Cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
            cmd.Marked = True
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            ' The offset value is the text 0 for all three axes, and no ReDraw precedes it.
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
            cmd.Marked = True
            cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            Cmds.InsertionPointAfter(cmd)
            cmd = Cmds.Add(PCDLRN.OBTYPE.TRANS_OFFSET_ALIGN, True)
            cmd.Marked = True
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
            cmd = uiDStartAlignment.FindCommandAndPositionCursorBehindIt()
            ' The toggle is set to 1 and then to 2, ending with the same value as every other
            ' START_ALIGN in this class.
            cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0)
            cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.FIELD_TOGGLES9, 0) 'angehakt
            ' The cursor ends behind END_ALIGN, and cmd refers to it for the caller.
            cmd = uiDEndAlignment.FindCommandAndPositionCursorBehindIt()
            cmd.ReDraw()


        Catch ex As Exception
            Dim strTitle As String = String.Format("{0} - {1}", NameOf(ClsWriteAlignment), NameOf(WKSMitNullverschiebung))
            MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

End Class

''' <summary>The alignment writer of a VW feature's search run (ClsSchreibeSuchlauf1): ClsWriteAlignment under the name it calls.</summary>
Public Class oWriteAlignmentCommandsForVW
    Inherits ClsWriteAlignment

    ''' <summary>
    ''' Passes the feature to the base constructor, and the subclass adds no members.
    ''' </summary>
    Public Sub New(ByVal curCSVFeature As ClsCSVFeature)
        MyBase.New(curCSVFeature)
    End Sub
End Class

End Namespace
