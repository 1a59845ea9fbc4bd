Imports Common.PCDWrapper
Imports PCDLRN

''' <summary>The rules the command tree (004), the writers (007) and the CAD access views (003) rest on.</summary>
Public Class CommonPCDWrapperTests

    Private Shared Function NewProgram(ParamArray Types As OBTYPE()) As PartProgram
        Dim PP As PartProgram = New Application().PartPrograms.Add("C:\Parts\Door.prg")
        For n As Integer = 0 To Types.Length - 1
            PP.Commands.Add(Types(n), True).ID = "C" & (n + 1)
        Next
        Return PP
    End Function

    ''' <summary>The part program read into wrappers, in order and with the flags of each command's type, the same on one or three threads.</summary>
    <Fact>
    Public Sub WrappedCommands_KeepOrderAndFlags_OnAnyNumberOfThreads()
        Dim PP = NewProgram(OBTYPE.START_ALIGN, OBTYPE.CIRCLE, OBTYPE.CONCIRCLE, OBTYPE.BASICHIT, OBTYPE.MOVEPT)
        Dim W = New ClsPPWrapper(PP).WrappedCommands
        Assert.Equal({"C1", "C2", "C3", "C4", "C5"}, W.ToArray.Select(Function(c) c.ID))
        Assert.True(W.Item(0).IsAlignment)
        Assert.True(W.Item(1).IsMeasuredFeature AndAlso Not W.Item(1).IsConstructedFeature)
        Assert.True(W.Item(2).IsConstructedFeature AndAlso Not W.Item(2).IsMeasuredFeature)
        Assert.True(W.Item(3).IsHit AndAlso W.Item(4).IsMove AndAlso Not W.Item(4).IsFeature)
        Assert.Equal(W.ToArray.Select(Function(c) c.ID), New ClsCommandsWrapper(PP.Commands, 3).ToArray.Select(Function(c) c.ID))
        Assert.Equal(4, W.Item(3).Index)
        Assert.Equal("C2", New ClsPPWrapper(PP).WrappedCommandsPCD.ItemInPP("c2").ID)
        Assert.Null(New ClsPPWrapper(PP).WrappedCommandsPCD.ItemInPP("C9"))
    End Sub

    ''' <summary>A basic scan is known by its type; its hits are the BASICHIT commands after it, at most NumHits, read from their feature data.</summary>
    <Fact>
    Public Sub BasicScan_ReadsTheHitsThatFollowIt()
        Dim PP = NewProgram(OBTYPE.BASICSCAN, OBTYPE.BASICHIT, OBTYPE.BASICHIT, OBTYPE.BASICHIT)
        PP.Commands.Item(1).FeatureCommand.NumHits = 2
        For n As Integer = 2 To 4
            PP.Commands.Item(n).FeatureCommand.PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDATA_THEO, n, 0, 0)
        Next
        Dim W = New ClsPPWrapper(PP).WrappedCommands.Item(0)
        Assert.True(W.IsBasicScan AndAlso W.IsScan)
        Assert.Equal({2.0, 3.0}, New ClsBasicScanWrapper(W.Uid).GetAllHits(FDATA_DATASET.PRPRLTV_DATA, FDATA_COORDSYS.CARTESIAN_RAWD, "").Select(Function(H) H.X))
    End Sub

    ''' <summary>Read areas cover 1..Count once, in order, one per thread even when there are fewer commands than threads.</summary>
    <Fact>
    Public Sub CreateReadAreas_SplitsEvenlyAndAlwaysGivesOnePerThread()
        Assert.Equal({"1-4", "5-7", "8-10"}, ClsReadArea.CreateReadAreas(10, 3).Select(Function(a) $"{a.StartIndex}-{a.EndIndex}"))
        Assert.Equal({"1-1", "2-2", "3-2", "3-2"}, ClsReadArea.CreateReadAreas(2, 4).Select(Function(a) $"{a.StartIndex}-{a.EndIndex}"))
    End Sub

    ''' <summary>A UID finds its command after commands were inserted before it; the group written around new commands is found and deleted as a whole.</summary>
    <Fact>
    Public Sub UidAndGroup_FindCommandAfterInsertsAndDeleteWholeGroup()
        Dim PP = NewProgram(OBTYPE.CIRCLE, OBTYPE.LINE)
        Dim Cmds = PP.Commands
        Dim Uid As New ClsUID(Cmds.Item(2))
        Cmds.InsertionPointAfter(Cmds.Item(1))
        Cmds.Add(OBTYPE.POINT, True)
        Assert.Equal("C2", Uid.FindCommandAndPositionCursorBehindIt().ID)

        Dim Cursor = Uid.CreateAndWriteGroupToPCD(Cmds.Item(3), "GRP")
        Dim Vp As New ClsWrapperVectorPoint(New Common.Math.WAI.Point(1, 2, 3), New Common.Math.WAI.Vektor3(0, 0, 1), "")
        Vp.SchreibeVektorpunkt(Cursor, "P1")
        Vp.SchreibeVektorpunkt(Cursor, "P2")
        Assert.Equal("PC_GROUPEND", Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand().Type.ToString())
        Assert.Equal({"C1", "", "C2", "GRP", "P1", "P2", ""}, Enumerable.Range(1, Cmds.Count).Select(Function(i) Cmds.Item(i).ID))
        Assert.Equal("3", Cmds.Item("P1").GetText(ENUM_FIELD_TYPES.eFeatK_NomPosz, 0))
        Dim Nominal As ClsFeatureWrapper = New ClsCommandWrapper(Cmds.Item("P1")).WFeature
        Assert.Equal({1.0, 2.0, 3.0, 1.0}, {Nominal.TheoCenter.X, Nominal.TheoCenter.Y, Nominal.TheoCenter.Z, Nominal.TheoVector.K})

        Dim Found As New ClsGroup(Uid, Cmds)
        Assert.Equal("P2", Found.EndGroupUid.FindCommandAndPositionCursorAboveIt().ID)
        Found.Delete()
        Assert.Equal(3, Cmds.Count)
    End Sub

    ''' <summary>A section of the CAD model gives its points, each with the handle of the face it lies on.</summary>
    <Fact>
    Public Sub SectionPoints_CarryTheirFace()
        Dim Cad As CadModel = NewProgram().CadModel
        Cad.AddTriangle(0, 0, 0, 10, 0, 0, 0, 10, 0)
        Cad.AddTriangle(10, 0, 0, 10, 10, 0, 0, 10, 0)
        Dim Line As New ClsWrapperCADPolyLineOnSurface(Cad.CADSlice(0, 5, 0, 0, 1, 0, 0.1).Item(1), 1)
        Assert.Equal({0.0, 5.0, 10.0}, Line.WCadPoints.Select(Function(P) P.X).OrderBy(Function(X) X))
        Assert.Equal({1, 2}, Line.WCadPoints.Select(Function(P) P.CadSequence).Distinct().OrderBy(Function(F) F))
    End Sub

    ''' <summary>The prehit in force is the last MODAL_PREHITDIST before the command, 0 without one.</summary>
    <Fact>
    Public Sub GetCurrentPrehit_TakesLastPrehitBeforeTheCommand()
        Dim PP = NewProgram(OBTYPE.CIRCLE, OBTYPE.MODAL_PREHITDIST, OBTYPE.LINE, OBTYPE.MODAL_PREHITDIST, OBTYPE.POINT)
        PP.Commands.Item(2).PutText("2.5", ENUM_FIELD_TYPES.FLD_DISTANCE, 0)
        PP.Commands.Item(4).PutText("4", ENUM_FIELD_TYPES.FLD_DISTANCE, 0)
        Assert.Equal(0.0, New ClsCommandWrapper(PP.Commands.Item(1)).GetCurrentPrehit())
        Assert.Equal(2.5, New ClsCommandWrapper(PP.Commands.Item(3)).GetCurrentPrehit())
        Assert.Equal(4.0, New ClsCommandWrapper(PP.Commands.Item(5)).GetCurrentPrehit())
    End Sub

End Class
