Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports CSVConverter.Viewmodel.Base

''' <summary>
''' 007: connects to the measuring program (its stand-in), opens a new part program, reads a CSV
''' file (default data\sample.csv) and writes the features and operations named, in one call (default
''' the point PT_1, the circle HOLE_7 with its diameter tolerance, the slot SLOT_3 and the operation
''' EDGE_1); then prints each command in it with ID, type, fields and a feature's size data.
''' Arguments: [CSV file] [name...].
''' </summary>
Module Example007

    Public Sub Run(args As String())
        Dim csvFile = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.csv"))
        Dim names = If(args.Length > 1, args.Skip(1).ToArray(), {"PT_1", "HOLE_7", "SLOT_3", "EDGE_1"})

        ' The writer looks up its texts in the resources of the running WPF application.
        Dim app As New Application With {.ShutdownMode = ShutdownMode.OnExplicitShutdown}
        app.Resources("AppLocalize") = New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

        Dim isRunning, isUserActive As Boolean
        Dim errorText As String = Nothing
        Dim pcd As PCDLRN.Application = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(isRunning, isUserActive, errorText)
        If pcd Is Nothing Then
            Console.WriteLine("No measuring program: " & errorText)
            Return
        End If
        Dim pp As PCDLRN.PartProgram = pcd.PartPrograms.Add(Path.Combine(Path.GetTempPath(), "Example007.PRG"))

        ' A new part program starts with its startup alignment; the writer begins behind it.
        Dim cmd As PCDLRN.Command = pp.Commands.Add(PCDLRN.OBTYPE.START_ALIGN, True)
        cmd.ID = "STARTUP"
        cmd = pp.Commands.Add(PCDLRN.OBTYPE.END_ALIGN, True)
        If args.Length > 0 AndAlso args(0) = "vw" Then RunVW(pcd, cmd, args.Skip(1).ToArray()) : Return

        Dim all As New ClsCSVFeatures
        all.Einlesen_CSVDatei(csvFile, all, New oCSVSettings With {.CreateDimensions = True}, ENUM_OPERATION.Import, Nothing, Nothing)
        all.Create_TheExecutionOrderedLists(CancellationToken.None, Nothing)
        Dim items As New List(Of ViewModelBase_Feature)
        For Each f In all.AllCSVFeaturesAndOperationsInExecutionOrder.Where(Function(x) names.Contains(x.ID))
            f.IsMarkedForWriteIt = True
            items.Add(New ViewModelBase_Feature With {.FeatureOrOperation = f, .ID = f.ID, .IsMarkedForWriteIt = True})
        Next

        Dim recent As ObservableCollection(Of ClsCommandWrapper) = Nothing
        Dim writer As New ClsWriteFeaturesToPP(cmd, all, New ClsPPsWrapper(pcd.PartPrograms), Nothing)
        writer.Schreibe_CSVFeaturesInsMessprogramm(items, all, cmd, False, True, False, recent)

        For Each item In items
            Console.WriteLine($"{item.ID}: {If(item.IsFeatureCouldNotBeWritten, "not written", "written")}")
        Next
        Dim fields = [Enum].GetValues(GetType(PCDLRN.ENUM_FIELD_TYPES)).Cast(Of PCDLRN.ENUM_FIELD_TYPES).Distinct().ToList()
        For i As Integer = 1 To pp.Commands.Count
            Dim c As PCDLRN.Command = pp.Commands.Item(i)
            Dim texts = From f In fields From n In Enumerable.Range(0, 5) Let t = c.GetText(f, n)
                        Where t <> "" AndAlso f <> PCDLRN.ENUM_FIELD_TYPES.ID AndAlso f <> PCDLRN.ENUM_FIELD_TYPES.FEAT_ID_FIELD Select $"{f}[{n}]={t}"
            Dim move = If(c.IsMove AndAlso c.MoveCommand.XYZ IsNot Nothing, $" XYZ=({c.MoveCommand.XYZ.X}, {c.MoveCommand.XYZ.Y}, {c.MoveCommand.XYZ.Z})", "")
            ' An auto feature's diameter or slot length is its length data, a slot's width its station data.
            Dim sizes As String = ""
            For Each s In {("length", Common.PCDConst.FDATA_LENGTH), ("station", Common.PCDConst.FDATA_STATION)}
                Dim pd As PCDLRN.PointData = Nothing
                If c.IsFeature AndAlso c.FeatureCommand.GetData(pd, s.Item2, Common.PCDConst.FDAT_ALL) Then sizes &= $" {s.Item1}={pd.X}"
            Next
            Console.WriteLine($"{i,3} {c.ID,-16} {c.TypeDescription,-28} {String.Join(", ", texts)}{move}{sizes}")
        Next
    End Sub

    ''' <summary>
    ''' The VW run ("007 vw [CSV file]"): with the company setting Teltara each feature and operation of the CSV file
    ''' (default data\vw.csv, one feature a measuring principle group) is written on its own through
    ''' ClsWriteFeaturesToPP, and a line lists whether it was written, the number of commands it added and the kind
    ''' of the command named after it, the probe tip written for it and the alignments it recalls; a last line names
    ''' the IDs borne by more than one command (a recall bears the ID of the alignment it recalls, so recalls are
    ''' left out). A principle that gives a message shows it in a message box.
    ''' </summary>
    Private Sub RunVW(pcd As PCDLRN.Application, cmd As PCDLRN.Command, args As String())
        Dim csvFile = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "vw.csv"))
        Dim cmds As PCDLRN.Commands = cmd.Parent
        Dim all As New ClsCSVFeatures
        Dim settings As New oCSVSettings With {.Firma = Common.CommonEnumerations.ENUM_COMPANIES.Teltara, .CreateDimensions = True, .IsWriteTip = True}
        all.Einlesen_CSVDatei(csvFile, all, settings, ENUM_OPERATION.Import, Nothing, Nothing)
        all.Create_TheExecutionOrderedLists(CancellationToken.None, Nothing)
        Dim writer As New ClsWriteFeaturesToPP(cmd, all, New ClsPPsWrapper(pcd.PartPrograms), Nothing)
        For Each f In all.AllCSVFeaturesAndOperationsInExecutionOrder
            f.IsMarkedForWriteIt = True
            Dim item As New ViewModelBase_Feature With {.FeatureOrOperation = f, .ID = f.ID, .IsMarkedForWriteIt = True}
            Dim n As Integer = cmds.Count
            writer.Schreibe_CSVFeaturesInsMessprogramm({item}.ToList(), all, cmd, False, True, False, Nothing)
            Dim feature As PCDLRN.Command = cmds.Item(f.ID)
            Dim added = Enumerable.Range(n + 1, cmds.Count - n).Select(Function(i) cmds.Item(i)).ToList()
            Dim tip As PCDLRN.Command = added.FirstOrDefault(Function(c) c.IsActiveTip)
            Dim recalls = added.Where(Function(c) c.Type = PCDLRN.OBTYPE.RECALL_ALIGN).Select(Function(c) c.ID).ToList()
            Console.WriteLine($"{f.ID} ({f.GetCSVFeature.VWMP}): {If(item.IsFeatureCouldNotBeWritten, "not written", "written")}, {cmds.Count - n} commands" &
                              $"{If(feature Is Nothing, "", ", the feature a " & feature.TypeDescription)}{If(tip Is Nothing, "", ", tip " & tip.ActiveTipCommand.TipID)}" &
                              $"{If(recalls.Count = 0, "", ", recalls " & String.Join(", ", recalls))}")
        Next
        Dim sharedIDs = Enumerable.Range(1, cmds.Count).Select(Function(i) cmds.Item(i)).Where(Function(c) c.ID <> "" AndAlso c.Type <> PCDLRN.OBTYPE.RECALL_ALIGN).
                     GroupBy(Function(c) c.ID).Where(Function(g) g.Count() > 1).Select(Function(g) g.Key).ToList()
        Console.WriteLine($"IDs of more than one command: {If(sharedIDs.Count = 0, "none", String.Join(", ", sharedIDs))}")
    End Sub

End Module
