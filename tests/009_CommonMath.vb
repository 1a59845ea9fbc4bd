Imports Common.Math
Imports Common.Math.WAI

''' <summary>The geometry rules that the CAD search (003) and the part-program writers (007) rest on.</summary>
Public Class CommonMathTests

    Private Shared Sub AssertVector(i As Double, j As Double, k As Double, v As Vektor3)
        Assert.Equal(i, v.I, 9) : Assert.Equal(j, v.J, 9) : Assert.Equal(k, v.K, 9)
    End Sub

    ''' <summary>The avoidance move's line-plane hit, and Nothing for a line parallel to the plane.</summary>
    <Fact>
    Public Sub IntersectLinePlane_HitsPlaneOrNothingWhenParallel()
        Dim plane As New Plane(New Point(0, 0, 20), New Vektor3(0, 0, 2), "")
        Dim hit = Structures.Point3.IntersectLinePlane(New Line(New Point(3, 4, 3.5), New Vektor3(0, 0, -1)), plane)
        Assert.Equal("3.0000 4.0000 20.0000", hit.ToString())
        Assert.Null(Point3.IntersectLinePlane(New Line(New Point(3, 4, 3.5), New Vektor3(1, 0, 0)), plane))
    End Sub

    ''' <summary>Signed point-plane distance (sign follows the plane vector) and the foot point on the plane.</summary>
    <Fact>
    Public Sub DistanceAndProjection_PointOntoPlane()
        Dim plane As New Plane(New Point(1, 1, 1), New Vektor3(0, 3, 4))
        Assert.Equal(5.0, Point3.DistancePointPlane(New Point(1, 4, 5), plane), 9)
        Assert.Equal(-5.0, Point3.DistancePointPlane(New Point(1, -2, -3), plane), 9)
        Dim foot = Point3.ProjectPointToPlane(New Point(7, 4, 5), plane)
        Assert.Equal("7.0000 1.0000 1.0000", foot.ToString())
        Assert.Equal(0.0, Point3.DistancePointPlane(foot, plane), 9)
    End Sub

    ''' <summary>Unsigned angle between vectors, and the signed turn about an axis used for the alignment offset.</summary>
    <Fact>
    Public Sub Angles_BetweenVectorsAndAboutAxis()
        Assert.Equal(90.0, Vektor3.WinkelZwischen(New Vektor3(2, 0, 0), New Vektor3(0, 0, 5)), 9)
        Assert.Equal(180.0, Vektor3.WinkelZwischen(New Vektor3(1, 1, 0), New Vektor3(-1, -1, 0)), 9)
        Assert.Equal(45.0, Vektor3.WinkelZwischen(New Vektor3(1, 0, 0), New Vektor3(1, 1, 0)), 9)
        Dim axis As New Vektor3(0, 0, 1)
        Assert.Equal(90.0, Winkel.GetWinkelToVector(axis, New Vektor3(1, 0, 0), New Vektor3(0, 1, 0.7)), 9)
        Assert.Equal(-90.0, Winkel.GetWinkelToVector(axis, New Vektor3(0, 1, 0), New Vektor3(1, 0, 0)), 9)
    End Sub

    ''' <summary>Normalize works in place and gives NaN for a zero vector (callers test IsNaN(.Lenght)); the shared form copies.</summary>
    <Fact>
    Public Sub Normalize_InPlaceCopyAndZeroVector()
        Dim v As New Vektor3(0, 3, 4)
        v.Normalize()
        AssertVector(0, 0.6, 0.8, v)
        Dim source As New Vektor3(2, 0, 0)
        AssertVector(1, 0, 0, Structures.Vektor3.Normalize(source))
        AssertVector(2, 0, 0, source)
        Dim zero As New Vektor3()
        zero.Normalize()
        Assert.True(Double.IsNaN(zero.Lenght))
    End Sub

    ''' <summary>Projection onto a direction turns it towards the vector; projection into a plane removes the normal part.</summary>
    <Fact>
    Public Sub Projections_OntoDirectionAndIntoPlane()
        AssertVector(0, 0, -0.8, Vektor3.GetOrthoganalProjectedVector(New Vektor3(0, 0.6, -0.8), New Vektor3(0, 0, 1)))
        Assert.True(New Vektor3(0, 0, 1).IstGegenläufig(New Vektor3(1, 0, -0.1)))
        AssertVector(0, 0.6, 0, Vektor3.GetOrthoganalProjectedVectorToPlane(New Vektor3(0, 0.6, 0.8), New Vektor3(0, 0, 1)))
        Dim workPlane As New Plane(New Point(5, 5, 5), New Vektor3(0, 0, 1), "")
        AssertVector(0, 1, 0, New Vektor3(0, 0.6, 0.8).ProjectIntoPlane(workPlane))
        Assert.Equal("2.0000 0.0000 0.0000", New Point(2, 3, 0).ProjectToLine(New Line(New Point(0, 0, 0), New Point(10, 0, 0))).ToString())
    End Sub

    ''' <summary>The plane-plane line, the crossing point of two lines, and Nothing for parallels.</summary>
    <Fact>
    Public Sub Intersections_PlanePlaneAndLineLine()
        Dim p1 As New Plane(New Point(0, 0, 2), New Vektor3(0, 0, 1))
        Dim p2 As New Plane(New Point(3, 0, 0), New Vektor3(1, 0, 0))
        Dim l = Line.IntersetctPlanePlane(p1, p2)
        Assert.Equal("3.0000 0.0000 2.0000", l.Point.ToString())
        AssertVector(0, 1, 0, l.Vector)
        Assert.Equal("3.0000 0.0000 2.0000", Point3.FromPlanePlaneLineIntersection(p1, p2).ToString())
        Assert.Null(Line.IntersetctPlanePlane(p1, New Plane(New Point(), New Vektor3(0, 0, -1))))
        Dim crossing = Point3.IntersectLineLine(New Line(New Point(0, 0, 0), New Point(4, 4, 0)), New Line(New Point(0, 4, 0), New Vektor3(1, -1, 0)))
        Assert.Equal("2.0000 2.0000 0.0000", crossing.ToString())
        Assert.Null(Point3.IntersectLineLine(New Line(New Point(), New Vektor3(1, 0, 0)), New Line(New Point(0, 1, 0), New Vektor3(-2, 0, 0))))
    End Sub

    ''' <summary>The PCD axis of a vector: signed with PCDLRN's numbers (0 +Z, 1 +X, 2 +Y, 3 -Z, 4 -X, 5 -Y); rotate axis unsigned.</summary>
    <Fact>
    Public Sub AxisForVW_SignedLevelAndUnsignedRotateAxis()
        Assert.Equal(4, CInt(Vektor3.GetPCDLevelAxisForVW(New Vektor3(-0.9, 0.3, 0.3), False)))
        Assert.Equal(Structures.AXIS_TYPE.ZP_AXIS, New Vektor3(0.1, 0.2, 0.97).GetPCDLevelAxisForVW(False))
        Assert.Equal(AXIS_TYPE.Z_AXIS, Vektor3.GetPCDLevelAxisForVW(New Vektor3(0.1, 0.2, 0.97), True))
        Assert.Equal(AXIS_TYPE.YP_AXIS, Vektor3.GetPCDRotateAxisForVW(New Vektor3(0, -1, 0), Nothing))
        Assert.Equal(AXIS_TYPE.XP_AXIS, Vektor3.GetPCDOriginAxisForVW(Vektor3.Cross(New Vektor3(0, 1, 0), New Vektor3(0, 0, 1))))
    End Sub

    ''' <summary>A CAD point goes into part coordinates by the current alignment's CAD-to-part matrix (unchanged before any), and the move lands behind the command.</summary>
    <Fact>
    Public Sub ToLocalCoordinates_ByCurrentAlignment_AndMoveWrittenBehind()
        Dim cmds = New PCDLRN.Application().PartPrograms.Add("T").Commands
        Dim cmd = cmds.Add(PCDLRN.OBTYPE.COMMENT)
        Assert.Equal("1.0000 2.0000 3.0000", New Point(1, 2, 3).ToLocalCoordinates(cmd).ToString())
        cmd = cmds.Add(PCDLRN.OBTYPE.START_ALIGN)
        cmd.AlignmentCommand.CadToPartMatrix.Offset = Point3.CreatePointData(New Point(10, 0, 0))
        Dim local = New Point(1, 2, 3).ToLocalCoordinates(cmd)
        Assert.Equal("11.0000 2.0000 3.0000", local.ToString())
        AssertVector(0, 0, 1, New Vektor3(0, 0, 1).ToLocalCoordinates(cmd))
        local.WriteMoveCommand(cmd)
        Assert.Equal(PCDLRN.OBTYPE.MOVEPT, cmd.Type)
        Assert.Equal(3, cmds.IndexOf(cmd))
        Assert.Equal(11.0, cmd.MoveCommand.XYZ.X, 9)
    End Sub

End Class
