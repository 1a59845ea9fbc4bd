''' <summary>
''' The unique ID (Hi, Lo) of one command in a part program; finds the command again after other
''' commands were added or removed.
''' </summary>
Public Class ClsUID

    Public Property Hi As Integer
    Public Property Lo As Integer
    Public Property Cmds As Commands
    ''' <summary>The group written by CreateAndWriteGroupToPCD.</summary>
    Public Property Group As ClsGroup

    Public Sub New()
    End Sub

    Public Sub New(ByVal Cmd As Command, Optional ByVal Cmds As Commands = Nothing)
        Me.Cmds = If(Cmds, Cmd.Parent)
        Cmd.GetUniqueID(_Hi, _Lo)
    End Sub

    Public Function FindCommandAndPositionCursorBehindIt() As Command
        Dim Cmd As Command = Cmds.FindByUniqueID(Hi, Lo)
        If Cmd IsNot Nothing Then Cmds.InsertionPointAfter(Cmd)
        Return Cmd
    End Function

    ''' <summary>Returns the command before this one and puts the cursor behind it, i.e. above this command.</summary>
    Public Function FindCommandAndPositionCursorAboveIt() As Command
        Dim Cmd As Command = Cmds.Item(Cmds.IndexOf(Cmds.FindByUniqueID(Hi, Lo)) - 1)
        Cmds.InsertionPointAfter(Cmd)
        Return Cmd
    End Function

    ''' <summary>Opens the group that starts at this command: the cursor goes behind its start.</summary>
    Public Function OpenGroup() As Command
        Return FindCommandAndPositionCursorBehindIt()
    End Function

    ''' <summary>
    ''' Writes a group with the ID behind Cmd; this UID then names the group start, and the
    ''' returned start command is the cursor for the commands inside the group.
    ''' </summary>
    Public Function CreateAndWriteGroupToPCD(ByVal Cmd As Command, ByVal ID As String) As Command
        Group = New ClsGroup(Cmd, Cmd.Parent, ID)
        Cmds = Group.StartGroupUid.Cmds
        Hi = Group.StartGroupUid.Hi
        Lo = Group.StartGroupUid.Lo
        Return FindCommandAndPositionCursorBehindIt()
    End Function

End Class

''' <summary>A group in the part program: its start (PC_GROUP) and end (PC_GROUPEND) command.</summary>
Public Class ClsGroup

    Private ReadOnly Cmds As Commands
    Public Property StartGroupUid As ClsUID
    Public Property EndGroupUid As ClsUID

    ''' <summary>The group that starts at the command of Uid; its end is the matching PC_GROUPEND.</summary>
    Public Sub New(ByVal Uid As ClsUID, ByVal Cmds As Commands)
        Me.Cmds = Cmds
        StartGroupUid = Uid
        Dim Depth As Integer = 0
        For i As Integer = Cmds.IndexOf(Cmds.FindByUniqueID(Uid.Hi, Uid.Lo)) To Cmds.Count
            Dim Cmd As Command = Cmds.Item(i)
            If Cmd.Type = OBTYPE.PC_GROUP Then Depth += 1
            If Cmd.Type = OBTYPE.PC_GROUPEND Then Depth -= 1
            If Depth = 0 Then
                EndGroupUid = New ClsUID(Cmd, Cmds)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Writes a new, empty group with the ID behind Cmd.</summary>
    Public Sub New(ByVal Cmd As Command, ByVal Cmds As Commands, ByVal ID As String)
        Me.Cmds = Cmds
        Cmds.InsertionPointAfter(Cmd)
        Dim StartCmd As Command = Cmds.Add(OBTYPE.PC_GROUP, True)
        StartCmd.ID = ID
        StartCmd.ReDraw()
        StartGroupUid = New ClsUID(StartCmd, Cmds)
        Cmds.InsertionPointAfter(StartCmd)
        EndGroupUid = New ClsUID(Cmds.Add(OBTYPE.PC_GROUPEND, True), Cmds)
    End Sub

    Public Function CloseGroupAndPositionCursonBehindEndGroupCommand() As Command
        Return EndGroupUid.FindCommandAndPositionCursorBehindIt()
    End Function

    ''' <summary>Removes the group with every command inside it.</summary>
    Public Sub Delete()
        Dim First As Integer = Cmds.IndexOf(Cmds.FindByUniqueID(StartGroupUid.Hi, StartGroupUid.Lo))
        For i As Integer = Cmds.IndexOf(Cmds.FindByUniqueID(EndGroupUid.Hi, EndGroupUid.Lo)) To First Step -1
            Cmds.Item(i).Remove()
        Next
    End Sub

End Class
