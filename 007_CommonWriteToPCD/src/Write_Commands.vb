Imports PCDLRN
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP

Namespace Write_FeatureCommands
Public Module Write_FeatureCommands
    ''' <summary>A point projected onto a plane: input IDs point then plane.</summary>
    Public Function Schreibe_CONST_PROJ_POINT(ByRef cmd As Command, sID As String, sInputIDs As String(), arm As ENUM_ARMASSIGNMENT) As Command
        ' The input IDs are passed on in the order given, so sInputIDs(0) must be the point and
        ' sInputIDs(1) the plane.
        Return Schreibe_CONST_FEATURE(cmd, OBTYPE.CONPOINTPROJ, sInputIDs.ToList, arm, sID, Nothing, Nothing, False)
    End Function
End Module
End Namespace

Namespace Write_CommandsToPP
Public Module Write_Group
    ''' <summary>A group start and its end directly after cmd; the start is where the group's commands go.</summary>
    Public Function Schreibe_GroupCommandStartEnd(cmd As Command, sGroupID As String, ByRef Start_GroupCmd As Command, ByRef End_GroupCmd As Command) As Boolean
        Start_GroupCmd = NewCmd(cmd, OBTYPE.PC_GROUP, 0)
        Start_GroupCmd.ID = sGroupID
        Done(Start_GroupCmd)
        End_GroupCmd = Done(NewCmd(cmd, OBTYPE.PC_GROUPEND, 0))
        ' Moves the insertion point back to just behind the group start, so commands added
        ' afterwards land between the start and the end rather than behind the end.
        Start_GroupCmd.Parent.InsertionPointAfter(Start_GroupCmd)
        ' The result is always True; callers get both new commands through the ByRef parameters.
        Return True
    End Function
End Module
End Namespace

Public Module Write_CommentCommands
    ''' <summary>A copy of the comment src after cmdAfter.</summary>
    Public Function Schreibe_SET_COMMENT(cmdAfter As Command, src As Command, arm As ENUM_ARMASSIGNMENT) As Command
        Dim c As Command = CopyCmd(cmdAfter, src, arm, OBTYPE.CO_COMMENT)
        ' The comment type comes from src and is set before the text; only the comment field at
        ' index 0 is copied over.
        c.CommentCommand.CommentType = src.CommentCommand.CommentType
        c.PutText(src.GetText(ENUM_FIELD_TYPES.PCDFIELD_COMMENT, 0), ENUM_FIELD_TYPES.PCDFIELD_COMMENT, 0)
        Return c
    End Function
End Module

Namespace WriteAusrichtungNS
Public Module Module_RMEASAusrichtung
    ''' <summary>VE: alignment relative to the reference point, the second feature of the operation (level, origin in it).</summary>
    Public Function Schreibe_AlignmentForVE(ByRef cmd As Command, curOPR As CSV_OPR) As String
        Dim arm As ENUM_ARMASSIGNMENT = curOPR.ArmAssignment
        ' The reference is the operation's second feature in execution order (index 1), resolved
        ' to its name in the part program that holds cmd.
        Dim sRef As String = GiveMe.TheFeatureNameFromPartProgram(curOPR.FeatureInExecutionOrder(1), cmd.Parent)
        Dim sID As String = "VE_" & curOPR.Name
        ' Read before the new alignment is started, so it names the alignment in force until now;
        ' when there is none, no recall ID is written.
        Dim cur As Command = cmd.Parent.CurrentAlignment
        NewCmd(cmd, OBTYPE.START_ALIGN, arm)
        cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
        If cur IsNot Nothing Then cmd.PutText(cur.ID, ENUM_FIELD_TYPES.REF_ID, 1)
        Done(cmd)
        NewCmd(cmd, OBTYPE.LEVEL_ALIGN, arm)
        cmd.PutText(sRef, ENUM_FIELD_TYPES.REF_ID, 0)
        Done(cmd)
        ' Writes one origin translation to the reference feature per toggle value, in the order 2,
        ' 3, 1.
        For Each t As Integer In {2, 3, 1}
            NewCmd(cmd, OBTYPE.TRANS_ALIGN, arm)
            cmd.SetToggleString(t, ENUM_FIELD_TYPES.FIELD_TOGGLES17, 0)
            cmd.PutText(sRef, ENUM_FIELD_TYPES.REF_ID, 0)
            Done(cmd)
        Next
        Done(NewCmd(cmd, OBTYPE.END_ALIGN, arm))
        ' Callers get back the ID given to the alignment start, so they can refer to the new
        ' alignment.
        Return sID
    End Function
End Module
End Namespace
