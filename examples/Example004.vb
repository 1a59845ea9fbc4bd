Imports System.Threading
Imports Common.PCDCommandsMVVM
Imports Common.PCDCommandsMVVM.ViewModel_TreeView
Imports Common.PCDWrapper
Imports PCDLRN

''' <summary>
''' 004: connects to the measuring program, opens a part program with a few commands of different
''' kinds (a basic scan with its hits, a toolkit command with inner commands, an alignment block with
''' a trans-offset alignment), builds the command tree from it, prints each node as the tree shows it
''' and what the tree's and the alignment view's converters make of the alignment rows, and shows the
''' tree in a window ("nowindow" as argument only prints).
''' </summary>
Module Example004

    Public Sub Run(args As String())
        ' The host merges the library's icons and settings into its resources.
        Dim app As New System.Windows.Application()
        app.Resources.MergedDictionaries.Add(New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/Common.PCDCommandsMVVM;component/Resources/PCDCommandsResources.xaml")})

        Dim isRunning, isUserActive As Boolean
        Dim errorText As String = ""
        Dim pcd As PCDLRN.Application = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(isRunning, isUserActive, errorText)

        Dim pp As PartProgram = pcd.PartPrograms.Add("Example004.prg")
        pp.Commands.Add(OBTYPE.START_ALIGN).ID = "A1"
        pp.Commands.Add(OBTYPE.TRANS_OFFSET_ALIGN)
        pp.Commands.Add(OBTYPE.END_ALIGN)
        pp.Commands.Add(OBTYPE.CIRCLE).ID = "CIR1"
        pp.Commands.Add(OBTYPE.MODAL_PREHITDIST)
        pp.Commands.Add(OBTYPE.MOVEPT)
        pp.Commands.Add(OBTYPE.COMMENT).ID = "C1"
        ' A basic scan's hits are the BASICHIT commands after it.
        Dim scan As Command = pp.Commands.Add(OBTYPE.BASICSCAN)
        scan.ID = "SCN1"
        scan.FeatureCommand.NumHits = 2
        For n As Integer = 1 To 2
            Dim hit As FeatCmd = pp.Commands.Add(OBTYPE.BASICHIT).FeatureCommand
            hit.PutPoint(FPOINT_TYPES.FPTYP_POINT, FDATA_DATASET.FDATA_THEO, 10 * n, 0, 0)
            hit.PutVector(FVECTOR_TYPES.FVTYP_NORMAL, FDATA_DATASET.FDATA_THEO, 0, 0, 1)
        Next
        Dim toolkit As Command = pp.Commands.Add(OBTYPE.TOOLKITCOMMAND)
        toolkit.PutToolkitData("VWCA", "VWMP")
        toolkit.PutToolkitData("CA1", "ID")
        toolkit.PutToolkitData("100;50;0;0;0;1", "Feature")
        toolkit.ToolkitInternalCommands.Add(OBTYPE.CIRCLE).ID = "CA1_CIR"
        toolkit.ToolkitInternalCommands.Add(OBTYPE.MOVEPT)
        pp.Commands.Add(OBTYPE.TOOLKITCOMMAND).PutToolkitData("VWBA", "VWMP")

        Dim tree As New ViewModel_PCDCommands(New ClsPPWrapper(pp), Nothing, CancellationToken.None)
        Print(tree, "")
        ' The tree hides an END_ALIGN row (on the plain command node); the alignment view collapses
        ' its Axis row for a translation alignment (by the type's name).
        For Each node As ViewModel_PCDCommand_Base In tree.Children.OfType(Of ViewModel_PCDCommand_Base).Where(Function(n) n.IsAlignment)
            Console.WriteLine("{0} ({1}): tree row {2}{3}", node.Type, node.GetType().Name,
                              New Converter_CommandTypeToVisibility().Convert(node, GetType(Visibility), Nothing, Nothing),
                              If(TypeOf node Is ViewModel_PCDAlignment, ", Axis row " & New Converter_AlignmentTypeToVisibility().Convert(node.Type, GetType(Visibility), Nothing, Nothing).ToString(), ""))
        Next

        If args.Contains("nowindow") Then Return
        app.Run(New Window With {.Title = "UcPCDCommands", .Width = 800, .Height = 500,
                                 .Content = New UcPCDCommands With {.DataContext = tree}})
    End Sub

    Private Sub Print(node As ViewModel_TreeView_Base, indent As String)
        node.IsExpanded = True ' loads a lazy node's children, as expanding it in the tree does
        For Each child As Object In node.Children
            ' What the tree shows: a hit's text, the inner-command count, else the ID the binding
            ' finds, late bound like the binding (a VW node's own ID, not the command's).
            Dim shown As Object = If(TypeOf child Is ViewModel_ScanHit, child.DisplayText,
                                     If(TypeOf child Is ViewModel_PCDToolkitInternalCommands, "Internal commands: " & child.Count, child.ID))
            Console.WriteLine("{0}{1} {2}", indent, child.GetType().Name, shown)
            Print(child, indent & "  ")
        Next
    End Sub

End Module
