Imports Common.ProcessINSFile.ProcessINSFile

Public Class ProcessINSFileToolkitTests
    ''' <summary>A VW circle's toolkit data is read into its settings, safe point and feature point.</summary>
    <Fact>
    Public Sub VW_CA_ReadsToolkitData()
        Dim cmd = New PCDLRN.Application().PartPrograms.Add("P").Commands.Add(PCDLRN.OBTYPE.TOOLKITCOMMAND)
        cmd.PutToolkitData("CA1", "ID")
        cmd.PutToolkitData("2.5", "ShortDepth")
        cmd.PutToolkitData("12", "TheoDiameter")
        cmd.PutToolkitData("1;2;3", "SafeMovePnt")
        cmd.PutToolkitData("10;20;30;0;0;1", "Feature")
        Dim ca As New VW_CA(New oCSVSettings)
        ca.Read_FromCommand_VWHoleFeature(cmd)
        Assert.Equal("CA1", ca.ID)
        Assert.Equal(2.5, ca.ShortDepth)
        Assert.Equal(12.0, ca.TheoDiameter)
        Assert.Equal(3.0, ca.SafeMovePnt.Z)
        Assert.Equal(30.0, ca.Feature.NOM.Point.Z)
        Assert.Equal(1.0, ca.Feature.NOM.Vector.K)
        Assert.Null(ca.Feature.ACTL)
    End Sub

    ''' <summary>The writers branch on EnumVWMP: the method code names the principle, with or without the VWMP_ prefix.</summary>
    <Theory>
    <InlineData("CK", ENUM_VWMP.CK)>
    <InlineData("CA", ENUM_VWMP.VWMP_CA)>
    <InlineData("ZZ", ENUM_VWMP.UNKNOWN)>
    Public Sub EnumVWMP_FromMethodCode(code As String, expected As ENUM_VWMP)
        Assert.Equal(expected, New ClsCSVFeature With {.VWMP = code}.EnumVWMP)
    End Sub

    ''' <summary>A round hole's VW hit pattern: VAP 5 mm and plane hits 3 mm beyond the edge, four wall hits at the measuring depth probed towards the axis, vectors reversed on the flipped side.</summary>
    <Fact>
    Public Sub VWLochMessung_RoundHolePattern()
        Dim f As New ClsCSVFeature With {.CSVFeatureName = "L1", .PCDType = "CIRCLE", .X = "0", .Y = "0", .Z = "0", .IUnflipped = "0", .JUnflipped = "0", .KUnflipped = "1", .Var1 = "10", .MeasureDepth = 2}
        Dim m = f.Berechne_AlleVWLochPunkteInCADReference(Nothing)
        Assert.Equal(10.0, m.GetVAPFlipDependent.Point.Lenght, 9)
        Assert.Equal(8.0, m.AlignHits(1).Point.Lenght, 9)
        Assert.Equal({"L1_P6", "L1_P7", "L1_P8", "L1_P9"}, m.FeatHits.HitsList)
        Dim h = m.FeatHits(2)
        Assert.Equal(-2.0, h.Point.Z, 9)
        Assert.Equal(0.0, (h.Point + 5 * h.Vector - New Common.Math.WAI.Point(0, 0, -2)).Lenght, 9)
        f.IsMarkedForFlipVector = True
        Assert.Equal(-1.0, m.GetIstebene1HitsFlipDependent.Vektor.K, 9)
    End Sub

    ''' <summary>
    ''' A slot's and a rectangular hole's VW hit patterns (20 x 8 along X): VAP 5 mm and plane hits 3 mm beyond the edge
    ''' along both axes; six wall hits at the measuring depth probed towards the inside, on the end half circles of the
    ''' round slot and on the sides of the rectangle; an edge point per wall hit; the rectangle keeps its short sides.
    ''' </summary>
    <Fact>
    Public Sub VWLochMessung_SlotAndRectanglePattern()
        For Each form In {"ROUND", "FLAT"}
            Dim f As New ClsCSVFeature With {.CSVFeatureName = "S", .PCDType = "SLOT", .Attr1 = form, .X = "0", .Y = "0", .Z = "0", .IUnflipped = "0", .JUnflipped = "0", .KUnflipped = "1",
                                             .I1 = "1", .J1 = "0", .K1 = "0", .Var1 = "20", .Var2 = "8", .MeasureDepth = 2}
            Dim m = f.Berechne_AlleVWLochPunkteInCADReference(Nothing)
            Assert.Same(m.MP.Moves, f.FeatureMoves)
            Assert.Equal(15.0, m.GetVAPFlipDependent.Point.X, 9)
            Assert.Equal({13.0, 7.0}, {m.AlignHits(0).Point.X, m.AlignHits(1).Point.Y})
            Assert.Equal(6, m.FeatHits.Count)
            Assert.Equal(6, m.MP.VWEdgePoints.SurfaceHitsIDList.Count)
            Assert.All(m.FeatHits, Sub(h) Assert.Equal(-2.0, h.Point.Z, 9))
            If form = "ROUND" Then
                ' Each wall hit lies on its end half circle (radius 4 about X = +-6) and is probed towards its center.
                Assert.All(m.FeatHits, Sub(h) Assert.Equal(0.0, (h.Point + 4 * h.Vector - New Common.Math.WAI.Point(6 * System.Math.Sign(h.Point.X), 0, -2)).Lenght, 9))
                Assert.Equal(0.0, (m.FeatHits(1).Point - New Common.Math.WAI.Point(10, 0, -2)).Lenght, 9)
            Else
                ' The middle of each short side, two hits on each long side at a quarter of the length.
                Dim expected = {(10, 0, -1, 0), (5, 4, 0, -1), (-5, 4, 0, -1), (-10, 0, 1, 0), (-5, -4, 0, 1), (5, -4, 0, 1)}
                For i As Integer = 0 To 5
                    Dim e = expected(i), h = m.FeatHits(i)
                    Assert.Equal(0.0, (h.Point - New Common.Math.WAI.Point(e.Item1, e.Item2, -2)).Lenght + (h.Vector - New Common.Math.WAI.Vektor3(e.Item3, e.Item4, 0)).Lenght, 9)
                Next
                Dim ek = Assert.IsType(Of Common.ProcessINSFile.VWLochmessung.ClsEK)(m.MP)
                Assert.Equal(6, ek.RLKFeatureHitsFürBerechnung.Count)
                Assert.Equal({10.0, -10.0}, ek.RLKFeatureHitsAufKurzerSeiteList.Select(Function(id) m.MP.VWEdgePoints.Single(Function(e) e.HitOnFeatureID = id).HitOnFeature.Point.X))
            End If
        Next
    End Sub
End Class
