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
End Class
