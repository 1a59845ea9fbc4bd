Imports System.Threading
Imports Common.PCDCommandsMVVM
Imports Common.PCDCommandsMVVM.ViewModel_TreeView
Imports Common.PCDWrapper
Imports PCDLRN

''' <summary>
''' 004: connects to the measuring program, opens a part program with a few commands of different
''' kinds, builds the command tree from it, prints each node and shows the tree in a window
''' ("nowindow" as argument only prints).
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
        pp.Commands.Add(OBTYPE.CIRCLE).ID = "CIR1"
        pp.Commands.Add(OBTYPE.MODAL_PREHITDIST)
        pp.Commands.Add(OBTYPE.MOVEPT)
        pp.Commands.Add(OBTYPE.COMMENT).ID = "C1"
        Dim toolkit As Command = pp.Commands.Add(OBTYPE.TOOLKITCOMMAND)
        toolkit.PutToolkitData("VWCA", "VWMP")
        toolkit.PutToolkitData("CA1", "ID")
        toolkit.PutToolkitData("100;50;0;0;0;1", "Feature")
        pp.Commands.Add(OBTYPE.TOOLKITCOMMAND).PutToolkitData("VWBA", "VWMP")

        Dim tree As New ViewModel_PCDCommands(New ClsPPWrapper(pp), Nothing, CancellationToken.None)
        Print(tree, "")

        If args.Contains("nowindow") Then Return
        app.Run(New Window With {.Title = "UcPCDCommands", .Width = 400, .Height = 300,
                                 .Content = New UcPCDCommands With {.DataContext = tree}})
    End Sub

    Private Sub Print(node As ViewModel_TreeView_Base, indent As String)
        If node.HasDummyChild Then Return ' not loaded yet: only the lazy-loading placeholder
        For Each child In node.Children
            Console.WriteLine("{0}{1} {2}", indent, child.GetType().Name, TryCast(child, ViewModel_PCDCommand_Base)?.ID)
            Print(child, indent & "  ")
        Next
    End Sub

End Module
