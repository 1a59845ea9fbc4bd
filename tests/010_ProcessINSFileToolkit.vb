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
End Class
