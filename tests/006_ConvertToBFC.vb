Imports System.IO
Imports System.Threading
Imports Common.ProcessINSFile

''' <summary>
''' Part 006: the CSV feature model it reads (Common.ProcessINSFile) and the CoreView records it writes.
''' The part's own classes are WPF and cannot run here.
''' </summary>
Public Class ConvertToBFC006Tests

    ''' <summary>
    ''' Reads the file into a new collection, which is passed both as the receiver and as the
    ''' target, then builds the execution-ordered lists. The tests read the ordered lists only after
    ''' Create_TheExecutionOrderedLists has run.
    ''' </summary>
    Private Shared Function ReadCSV(path As String) As ClsCSVFeatures
        Dim all As New ClsCSVFeatures
        all.Einlesen_CSVDatei(path, all, New oCSVSettings, ENUM_OPERATION.Import, Nothing, Nothing)
        all.Create_TheExecutionOrderedLists(CancellationToken.None, Nothing)
        Return all
    End Function

    ''' <summary>
    ''' Writes the lines to a temporary file, reads that file, and deletes it in Finally. The file
    ''' is removed even when reading throws, and the exception still reaches Assert.Throws in the
    ''' rejection tests.
    ''' </summary>
    Private Shared Function ReadLines(ParamArray lines As String()) As ClsCSVFeatures
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllLines(path, lines)
        Try
            Return ReadCSV(path)
        Finally
            File.Delete(path)
        End Try
    End Function

    ''' <summary>
    ''' Resolved against the test output directory, so data/sample.csv must be copied next to the
    ''' built tests.
    ''' </summary>
    Private Shared ReadOnly SamplePath As String = Path.Combine(AppContext.BaseDirectory, "data", "sample.csv")

    <Fact>
    Public Sub Sample_IsReadIntoPlanesFeaturesAndOperationsInExecutionOrder()
        Dim all = ReadCSV(SamplePath)

        ' The plane is kept only in PlaneFeatureDictionary. The next line shows that it does not
        ' appear in the execution order. EDGE_1 there is the operation, and its member features
        ' are not listed on their own.
        Assert.Equal({"PLN_1"}, all.PlaneFeatureDictionary.Keys)
        Assert.Equal({"PT_1", "HOLE_7", "SLOT_3", "EDGE_1"}, all.AllCSVFeaturesAndOperationsInExecutionOrder.Select(Function(x) x.ID))

        Dim hole = all.FindCSVFeatureByName("HOLE_7")
        Assert.Equal("VWG_CA", hole.GetMessStrategyName())
        Assert.Equal("Side_Left", hole.ParentCSV_SET.Name)
        Assert.Same(all.PlaneFeatureDictionary("PLN_1"), hole.SectionCutPlane)
        ' Each tolerance item is flattened to Type|Name|Lower|Upper|OutputFlag, so the order and
        ' all five fields are checked at once; the first item must be "4|D|-0.1|0.1|1".
        Assert.Equal({"4|D|-0.1|0.1|1", "10|X|-0.5|0.5|0"}, hole.TG.TolItems.Select(Function(t) String.Join("|", t.Type, t.Name, t.Lower, t.Upper, t.OutputFlag)))
        Assert.Equal("4", hole.MST.ParamPairs.Single(Function(p) p.ParamName = "VWG_NUM_PROBING_PTS").ParamValue)
        Assert.Equal({"Clip hole, measured from the outside"}, hole.TXT.Items)
        Assert.Null(all.FindCSVFeatureByName("SLOT_3").SectionCutPlane)
        ' The raw input line is kept on the feature; only its prefix is checked here.
        Assert.StartsWith("FEAT;HOLE_7;CIR;CA;", hole.CSVInputLine)
        ' Labels asked for in the settings give the write mode that writes them.
        Assert.Equal(ClsWriteMode.ENUM_WRITTEN_AS.KeyNotSet, New ClsWriteMode(hole, Nothing).IsWrittenAS)
        ' The settings are changed through the feature, and a new ClsWriteMode is built to read
        ' the result.
        hole.CSVSettings.IsWriteLabels = True
        Assert.Equal(ClsWriteMode.ENUM_WRITTEN_AS.WriteCommentAndLabelCmdDblPt, New ClsWriteMode(hole, Nothing).IsWrittenAS)

        ' The flip flag reverses the normal to use and keeps the one read.
        Dim point = all.FindCSVFeatureByName("PT_1")
        Assert.True(point.IsMarkedForFlipVector)
        ' The components are held as strings. K is the flipped value that is used, while
        ' KUnflipped keeps the "1" that was read.
        Assert.Equal({"0", "0", "-1", "1"}, {point.I, point.J, point.K, point.KUnflipped})

        ' The last item in execution order is the operation. It has no feature named EDGE_1, so
        ' its CSVFeature is its first member, and the members keep the order they have in the OPR
        ' line.
        Dim edge = DirectCast(all.AllCSVFeaturesAndOperationsInExecutionOrder.Last(), CSV_OPR)
        Assert.Equal("VWG_EDGE", edge.OperationType)
        Assert.Equal("OPR;EDGE_1;VWG_EDGE;EDGE_1_PT1;EDGE_1_CUT", edge.CSVInputLine)
        Assert.Same(all.FindCSVFeatureByName("EDGE_1_PT1"), edge.CSVFeature)
        Assert.Equal({"EDGE_1_PT1", "EDGE_1_CUT"}, edge.FeatureInExecutionOrder.Select(Function(f) f.CSVFeatureName))
    End Sub

    <Fact>
    Public Sub CoreViewExport_WritesOneFeatureRecordPerFeatureAndOperationMember()
        Dim sw As New StringWriter
        For Each item In ReadCSV(SamplePath).AllCSVFeaturesAndOperationsInExecutionOrder
            ' Each item is exported through its own type, either CSV_OPR or ClsCSVFeature, into
            ' one shared writer, and every export must return True.
            Assert.True(If(TypeOf item Is CSV_OPR, DirectCast(item, CSV_OPR).ExportToCoreView(sw), DirectCast(item, ClsCSVFeature).ExportToCoreView(sw)))
        Next

        ' One record per feature: the operation EDGE_1 gives no record of its own but writes each
        ' member under the member's name, and the plane PLN_1 is not written.
        Assert.Equal({
            "F(PT_1) = FEAT / POINT, CART, 110.0, 50.0, 0.0, 0, 0, -1",
            "F(HOLE_7) = FEAT / CIRCLE, INNER, CART, 120.0, 40.0, 0.0, 0, 0, 1, 12.5",
            "F(SLOT_3) = FEAT / CPARLN, INNER, ROUND, CART, 140.0, 40.0, 0.0, 0, 0, 1, 1, 0, 0, 20.0, 8.0",
            "F(EDGE_1_PT1) = FEAT / POINT, CART, 150.0, 60.0, 0.0, 0, 0, 1",
            "F(EDGE_1_CUT) = FEAT / POINT, CART, 150.0, 62.0, 0.0, 0, -1, 0"},
            sw.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub Operations_OwnFeatureMembersAndReferencesAsTheWritersReadThem()
        Dim culture = Globalization.CultureInfo.CurrentCulture
        ' de-DE uses a decimal comma. The original culture is restored in Finally, so the tests
        ' that follow keep their own.
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim all = ReadCSV(Path.Combine(AppContext.BaseDirectory, "data", "operations.csv"))
            Dim op = Function(name As String) DirectCast(all.FindCSVFeatureOrOPRByName(name, all.AllCSVFeaturesAndOperationsInExecutionOrder), CSV_OPR)

            ' Operations are written on their own; their features and a feature of an operation's name are not.
            Assert.Equal({"DIST_1", "SYM_1", "PLN_1", "PROJ_1", "CUT_1", "DP_VB1", "DA_VA1", "AL_VE1", "DH_VH1", "PIT_2", "PIT_3", "PIT_4", "FRM_1"},
                         all.AllCSVFeaturesAndOperationsInExecutionOrder.Select(Function(x) x.ID))
            ' The feature of the operation's name is its feature (the midpoint written for SYM, read with CDbl); else its first.
            Assert.Same(all.FindCSVFeatureByName("SYM_1"), op("SYM_1").CSVFeature)
            ' CDbl parses with the current culture, de-DE here, so this holds only if X is stored
            ' in a form that culture reads as 120.
            Assert.Equal(120.0, CDbl(op("SYM_1").CSVFeature.X))
            Assert.Same(op("AL_VE1").FeatureInExecutionOrder(0), op("AL_VE1").CSVFeature)
            ' The members stand in the part program under their IDs.
            Assert.Equal({"P1", "P2", "P3", "P4"}, op("PIT_4").FeatureInExecutionOrder.Select(Function(f) f.IDInAttachPP))
            ' IXVIVAN_IPP distances: TolCharacteristic1 is the 3D tolerance (type 4), 2 to 4 are X, Y, Z (10 to 12).
            Dim tols = op("DIST_1").CSVFeature.ImportDictionary
            ' For example, "1.Lower" builds the key TolCharacteristic1.LowerToleranceValue, which
            ' must hold -0.5. Commas are replaced by points first, so the check passes whichever
            ' decimal sign the value was stored with.
            Assert.Equal({"-0.5", "0.2", "0.3", "0.4"}, {"1.Lower", "2.Upper", "3.Upper", "4.Upper"}.Select(Function(k) tols($"TolCharacteristic{k}ToleranceValue").Replace(","c, "."c)))
            ' DIST_1 carries exactly four characteristics, so no fifth key is created.
            Assert.False(tols.ContainsKey("TolCharacteristic5.LowerToleranceValue"))
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CoreViewExport_RefusesUnsupportedKindsAndEmptyOperations()
        ' The operation O has two members: the point P and the hexagon HEX_1.
        Dim all = ReadLines("FEAT;HEX_1;HEX;GA;1;2;3;0;0;1", "FEAT;P;PT;BA;1;2;3;0;0;1", "OPR;O;VWG_EDGE;P;HEX_1")
        Dim sw As New StringWriter

        ' The hexagon kind is refused, and nothing is written for it.
        Assert.False(all.FindCSVFeatureByName("HEX_1").ExportToCoreView(sw))
        Assert.Equal("", sw.ToString())
        ' One unsupported feature fails the whole operation, and none of its features is written.
        Assert.False(DirectCast(all.AllCSVFeaturesAndOperations.Last(), CSV_OPR).ExportToCoreView(sw))
        Assert.Equal("", sw.ToString())
        ' An operation without members is refused as well.
        Assert.False(New CSV_OPR().ExportToCoreView(sw))
    End Sub

    <Theory>
    <InlineData("XYZ;1")>
    <InlineData("TOL;NOPE;4;D;0;0;1")>
    <InlineData("OPR;O;DIST")>
    Public Sub Reader_RejectsUnknownRecordsUnknownFeaturesAndEmptyOperations(line As String)
        Dim ex = Assert.Throws(Of FormatException)(Function() ReadLines("FEAT;P;PT;AA;0;0;0;0;0;1", line))
        Assert.Contains("line 2", ex.Message)
    End Sub

    <Fact>
    Public Sub Ordering_RejectsTwoPlanesOfOneName()
        ' Both lines carry "__" and are read as planes, as in the next test. Two planes with one
        ' name make the read throw.
        Assert.Throws(Of ArgumentException)(Function() ReadLines("FEAT;PLN;PT;__;0;0;0;0;0;1", "FEAT;PLN;PT;__;0;0;5;0;0;1"))
    End Sub

    <Fact>
    Public Sub VerifySectionCutPlane_LogsEachPointsDistanceAndFailsOnAPointOutside()
        ' The plane lies at z 10 with normal (0,0,2). IN sits at 10.005 - 10 = 0.005 and OUT at
        ' 9.5 - 10 = -0.5. The log below shows these exact values, so the normal's length of 2
        ' does not scale the distance, and its sign follows the normal.
        Dim all = ReadLines("FEAT;PLN;PT;__;0;0;10;0;0;2", "FEAT;IN;PT;AA;5;7;10.005;1;0;0", "FEAT;OUT;PT;AA;5;7;9.5;1;0;0")
        Dim plane = all.PlaneFeatureDictionary("PLN")
        Dim points = {"IN", "OUT"}.Select(Function(n) all.FindCSVFeatureByName(n)).ToList()
        Dim tw As New StringWriter

        Assert.True(ClsCSVFeatures.Verify_ThatAllPointsLayInSectionCutPlane(plane, points.Take(1).ToList(), tw))
        ' Every call logs each point it checks, which is why IN appears twice. OUT's -0.5 fails
        ' the check, while IN's 0.005 passes it.
        Assert.False(ClsCSVFeatures.Verify_ThatAllPointsLayInSectionCutPlane(plane, points, tw))
        ' Each log line reads plane; point; signed distance to four decimals; verdict.
        Assert.Equal({"PLN; IN; 0.0050; OK", "PLN; IN; 0.0050; OK", "PLN; OUT; -0.5000; NOT IN PLANE"},
                     tw.ToString().Split(Environment.NewLine, StringSplitOptions.RemoveEmptyEntries))
    End Sub

End Class
