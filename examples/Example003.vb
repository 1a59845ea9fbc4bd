Imports System.IO
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDWrapper

''' <summary>
''' 003: does the host's part for the CAD access library (the WPF application with the resources
''' AppPcd, AppLocalize, AppStatusBar and AppCursor, and the settings view model), then creates the
''' view model over a part program of the measuring program stand-in, reads a feature, slices the
''' CAD model (a block of triangles) at it, writes the points into the part program, prints what was
''' written and exports the points to STL and DXF. It reads a VW contour point, finds its runout point on
''' CAD and exports the slice point to an XYZ file. Then the plunged-hole view model reads the feature
''' from the current command, and last a read with a non-feature command current shows its message.
''' </summary>
Module Example003

    Public Sub Run(args As String())
        Dim host As New System.Windows.Application()
        Dim pcd As New PCDLRN.Application()
        Dim pp As PCDLRN.PartProgram = pcd.PartPrograms.Add("Example003")
        host.Resources("AppPcd") = pcd
        host.Resources("AppLocalize") = New LocalizeCSV()
        host.Resources("AppStatusBar") = New Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter()
        host.Resources("AppCursor") = System.Windows.Input.Cursors.Arrow
        host.MainWindow = New Window() ' the view model and the cursor handler set its cursor

        ' The feature to work on: a vector point at (10, 20, 0) pointing up; its nominal is kept in the eFeatK_Nom* fields.
        Dim feature As PCDLRN.Command = pp.Commands.Add(PCDLRN.OBTYPE.eMeasPointVectorCmd, True)
        feature.ID = "PNT1"
        For Each f In {(PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosX, "10"), (PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosY, "20"), (PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosz, "0"),
                       (PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomI, "0"), (PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomJ, "0"), (PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomK, "1")}
            feature.PutText(f.Item2, f.Item1, 0)
        Next
        pp.Commands.InsertionPointAfter(feature)
        ' The CAD model: a block 40 x 40 x 10 whose top face (z = 0) holds the feature, as 12 triangles with outward normals.
        Dim c = {(0, 0, -10), (40, 0, -10), (40, 40, -10), (0, 40, -10), (0, 0, 0), (40, 0, 0), (40, 40, 0), (0, 40, 0)}
        For Each tri In {(0, 2, 1), (0, 3, 2), (4, 5, 6), (4, 6, 7), (0, 1, 5), (0, 5, 4), (1, 2, 6), (1, 6, 5), (2, 3, 7), (2, 7, 6), (3, 0, 4), (3, 4, 7)}
            Dim a = c(tri.Item1), b = c(tri.Item2), d = c(tri.Item3)
            pp.CadModel.AddTriangle(a.Item1, a.Item2, a.Item3, b.Item1, b.Item2, b.Item3, d.Item1, d.Item2, d.Item3)
        Next

        Dim settings As New CadAccessSettingsViewModel(5, 10.0, 1.0, False)
        Dim vm As New CadAccessViewModel(settings, pp)
        vm.Command_ReadFeature.Execute(Nothing)
        Console.WriteLine($"Feature read: {vm.PCDFeatureView.Name} at ({vm.PCDFeatureView.X}, {vm.PCDFeatureView.Y}, {vm.PCDFeatureView.Z})")

        vm.SelectedCadOperation = Common.CADAccessLibrary.Enumerations.ENUM_CAD_OPERATION.CADSlice
        vm.Command_ProcessSelectedCADOperation.Execute(Nothing)
        Dim before As Integer = pp.Commands.Count
        vm.Command_WriteCadPolyLinesOnSurface.Execute(Nothing)
        For n As Integer = before + 1 To pp.Commands.Count
            Dim cmd As PCDLRN.Command = pp.Commands.Item(n)
            Console.WriteLine($"Written: {cmd.Type} {cmd.ID}" & If(cmd.IsFeature, $" at ({cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosX)}, {cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosY)}, {cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosz)})", ""))
        Next

        Dim points As New List(Of ClsWrapperCadPointOnSurface)
        For Each polyLine As ClsWrapperCADPolyLineOnSurface In vm.CadPolyLinesOnSurfaceListCollectionView
            points.AddRange(polyLine.WCadPoints)
        Next
        Console.WriteLine($"{points.Count} CAD points")
        Dim exportStart As DateTime = DateTime.UtcNow
        vm.Command_WriteSelectedCadPointsToSTL.Execute(points)
        vm.Command_WriteSelectedCadPointsToDXF.Execute(points)
        For Each file In Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)).Where(Function(f) IO.File.GetLastWriteTimeUtc(f) >= exportStart)
            Console.WriteLine($"Exported: {file}")
        Next

        ' A contour point (VW toolkit command VWBK) with its runout point R1 on the block's edge at (40, 20, 0), slice plane normal
        ' (0, 1, 0), and its defining points DP1 on the top face and DP2 on the side; reading it finds R1 on CAD.
        Dim esf As PCDLRN.Command = pp.Commands.Add(PCDLRN.OBTYPE.TOOLKITCOMMAND, True)
        esf.ID = "BK1"
        For Each t In {("VWMP", "VWBK"), ("ID", "BK1"), ("R1", "40;20;0;0;1;0;0;0;1;1;0;0"), ("DP1", "35;20;0;0;0;1"), ("DP1.ACTL", "35;20;0;0;0;1"), ("DP2", "40;20;-5;1;0;0"), ("DP2.ACTL", "40;20;-5;1;0;0")}
            esf.PutToolkitData(t.Item2, t.Item1)
        Next
        vm.Command_ReadESFFeature.Execute(esf.ID)
        vm.CADSliceView.Command_XYZFile.Execute(Nothing) ' the slice point as found on CAD, into XYZCadSamples in the current folder
        Dim xyzFile As String = Environment.CurrentDirectory & "\XYZCadSamples\CADSlicePoint.xyz"
        Dim r1 As RunoutPointView = vm.CADSliceView.R1.RunoutPointFromCADView
        Console.WriteLine($"Contour point {esf.ID} read: R1 on CAD at ({r1.X}, {r1.Y}, {r1.Z}), {vm.CADSliceView.R1.RunoutPointStatus}")
        Console.WriteLine($"Slice point (R1 on CAD stepped back along its edge) exported to {xyzFile}: {File.ReadAllLines(xyzFile).Last()}")

        ' The plunged-hole view model reads the current command: the insertion point goes behind the feature.
        pp.Commands.InsertionPointAfter(feature)
        Dim plungedHole As New CadAccessPlungedHoleViewModel(settings, New Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature(), pp)
        plungedHole.Command_ReadFeature.Execute(Nothing)
        Dim read As PCDFeatureView = plungedHole.PCDFeatureView
        Console.WriteLine($"Plunged hole feature read: {read.Name} at ({read.X}, {read.Y}, {read.Z}), vector ({read.I}, {read.J}, {read.K})")

        ' A mistake the library checks for: reading with the written group's start current, which is no feature.
        pp.Commands.InsertionPointAfter(pp.Commands.Item("PNT1_CadPolyLinesOnSurface"))
        Console.WriteLine("Reading with the group PNT1_CadPolyLinesOnSurface current: the library shows why in a message box")
        vm.Command_ReadFeature.Execute(Nothing)
        Console.WriteLine($"The feature read stays {vm.PCDFeatureView.Name}")
    End Sub

End Module
