' Builds the child entries of this view model from a part program's command list, and converts a
' toolkit command's internal commands into ordinary part program commands. The constructors walk a
' wrapped command collection and call the base class's Create_Children for each entry. They report
' progress either through IProgress or through a BackgroundWorker, and the BackgroundWorker path
' can split the collection into read areas handled by parallel threads that share one counter
' under a lock. The conversion path starts in ConvertToInnerCommands_FromBackgroundWorker, which
' fills the shared toolkit, commands, part program and application fields before starting the
' worker. bwAsync_DoWork then sorts the internal commands, wraps the output in a group and writes
' each command through the Schreibe_ helpers, while the progress and completion handlers read the
' start time it records. CreateInstanceAsync runs the IProgress constructor off the calling
' thread.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.WriteToPCD
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.Write_CommentCommands
Imports Common.WriteToPCD.Write_CommandsToPP
Imports PCDLRN
Imports Application = System.Windows.Application

Namespace ViewModel_TreeView
Public Class ViewModel_PCDCommands

    Inherits ViewModel_TreeView_Base


    ''' <summary>
    ''' Command collection walked by LoadChildren; items are read by 1-based index from 1 to Count.
    ''' </summary>
    Private ReadOnly _Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Worker shared by the conversion path, which creates it, and by the threaded constructor,
    ''' which stores the worker it was handed; LoadChildren and ThreadWorkCreateChildren report
    ''' progress through it.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker
    ''' <summary>
    ''' Default thread count; the threaded constructor replaces it from the NumberOfThreads resource
    ''' and forces 1 when multithreading is off.
    ''' </summary>
    Private NumThreads As Integer = 32
    Private IsMultiThreadingEnabled As Boolean = False


    ''' <summary>
    ''' Not Used anymore
    ''' Only for information 
    ''' </summary>
    Sub ConvertToInnerCommands_FromBackgroundWorker(_PCDToolkitInternalCommandsViewModel As  ViewModel_PCDToolkitInternalCommands)


        Try

            ' Returns without starting anything while a previous conversion is still running;
            ' otherwise a new worker replaces the old one and gets the three handlers attached.
            If i_AsyncWorker IsNot Nothing AndAlso i_AsyncWorker.IsBusy Then Return
            i_AsyncWorker = New BackgroundWorker

            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork

            i_AsyncWorker.WorkerReportsProgress = True
            i_AsyncWorker.WorkerSupportsCancellation = True

            ' The fields set from here down to Pcd are what bwAsync_DoWork reads, so they must all
            ' be filled before RunWorkerAsync is called.
            ToolkitInternalCommands = _PCDToolkitInternalCommandsViewModel.ToolkitInternalCommands

            ToolkitCmd = ToolkitInternalCommands.Parent
            ' The command checked here is the parent of the internal command collection;
            ' conversion goes on only when it reports itself as a toolkit command.
            If Not CBool(ToolkitCmd.IsToolkitCommand) Then
                MessageBox.Show("The current selected command is not a  toolkit command.", "No a Toolkit Command", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return
            End If
            ' The unique ID is kept so DoWork can get the toolkit command again by ID after new
            ' commands have been inserted next to it.
            uidESF = New ClsUID(ToolkitCmd)
            Cmds = ToolkitCmd.Parent
            Pp = Cmds.Parent
            Pcd = Pp.Application
            If Pcd Is Nothing Then Return
            If Pp Is Nothing Then Return

            ' The status bar info carries the worker so a receiver can reach it; its progress bar
            ' runs from 0 to the number of internal commands.
            Dim _StatusbarInfo As New ClsStatusBarInfo With {
                .AsyncWorker = i_AsyncWorker
            }
            _StatusbarInfo.ProgressbarOne.Maximum = CDbl(ToolkitInternalCommands.Count)
            _StatusbarInfo.ProgressbarOne.Visibility = Visibility.Visible
            _StatusbarInfo.ProgressbarOne.Value = 0
            _StatusbarInfo.Cursor = Input.Cursors.Wait
            _StatusbarInfo.AsyncWorker.WorkerReportsProgress = True
            _StatusbarInfo.AsyncWorker.WorkerSupportsCancellation = True

            _StatusbarInfo.AsyncWorker.ReportProgress(1, _StatusbarInfo)

            ' The application window is hidden for the conversion; the completion handler's
            ' Finally block and both Catch blocks make it visible again.
            Pcd.Visible = False

            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                i_AsyncWorker.RunWorkerAsync()
            End If

        Catch ex As Exception
            ' Restores the window hidden above, because a failure here is reported directly rather
            ' than through the completion handler.
            If Not Pcd Is Nothing Then Pcd.Visible = True
            MessageBox.Show(ex.Message, "Module_ConvertToInnerCommands - ConvertToInnerCommands_FromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return

        End Try

    End Sub

#Region "Variablen"

    ''' <summary>
    ''' Unique ID of the toolkit command being converted; its Hi and Lo parts are passed to
    ''' FindByUniqueID.
    ''' </summary>
    Dim uidESF As ClsUID = Nothing
    Dim ToolkitInternalCommands As PCDLRN.ToolkitInternalCommands
    Dim ToolkitCmd As PCDLRN.Command
    Dim Cmds As PCDLRN.Commands
    Dim Pp As PCDLRN.PartProgram
    Dim Pcd As PCDLRN.Application
    ''' <summary>
    ''' Start time set at the top of bwAsync_DoWork; the progress and completion handlers subtract
    ''' it from the current time.
    ''' </summary>
    Dim i_Date1 As DateTime
    ''' <summary>
    ''' Running count of command wrappers processed across all threads; it is changed inside the
    ''' _ProgressLock block.
    ''' </summary>
    Dim iCount As Integer
    Const ConstClassName As String = "ViewModel_PCDCommands"
    ''' <summary>
    ''' Number of processed commands between two progress reports, derived as Count / 100 rounded by
    ''' CInt and never below 1.
    ''' </summary>
    Private UpdateIntervalValue As Integer
    Private _WCommandsWrapper As PCDWrapper.ClsCommandsWrapper
    ' Backing field for commandsWrapper
    Private _IsModified As Boolean
    ''' <summary>
    ''' Guards iCount and the shared StatusbarInfo so threads do not interleave their updates or
    ''' lose increments.
    ''' </summary>
    Private ReadOnly _ProgressLock As New Object

    ' Backing field for IsModified property
#End Region


    ''' <summary>
    ''' Runs on the worker thread. Sorts the toolkit's internal commands by type, writes an external
    ''' alignment recall and a group after the toolkit command, then writes each listed internal
    ''' command. Finally it removes the temporary alignment command and returns the insertion point
    ''' to the toolkit command.
    ''' </summary>
    Private Sub bwAsync_DoWork(sender As Object, e As DoWorkEventArgs)


        Dim ThisMethod_Name As String = String.Format("{0} - {1}", ConstClassName, "bwAsync_DoWork")
        ' Keeps its default value when the toolkit command is neither master nor slave arm; if
        ' both flags are set, the slave check runs second and wins.
        Dim ENUM_ARM As ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT

        Try
                i_Date1 = Date.Now


                Dim ToolkitCmdLoop As Command = Nothing
                Dim INNER_FIRSTCMD As Command = Nothing
                Dim LOOP_Cmd As PCDLRN.Command
                Dim ACTUAL_Cmd As PCDLRN.Command

                ' The alias list for temporary IDs is cleared so aliases from an earlier
                ' conversion do not carry over.
                Module_PublicProperties._ListAliasesForTempIDs.Clear()
                Cmds.InsertionPointAfter(ToolkitCmd)
                If ToolkitCmd.MasterArm Then
                    ENUM_ARM = ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.ARM_MASTER
                    Pp.CurrentArm = 1
                End If
                If ToolkitCmd.SlaveArm Then
                    ENUM_ARM = ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT.ARM_SLAVE
                    Pp.CurrentArm = 2
                End If

                Dim _ListOfToolkitCommands As New List(Of PCDLRN.Command)
                Dim _ListOfInnerCommands As New List(Of PCDLRN.Command)

                Dim _StatusbarInfo As New ClsStatusBarInfo
                _StatusbarInfo.PGBMaximum = ToolkitCmd.ToolkitInternalCommands.Count
                ' Internal commands are read by 1-based index, and each step reports i as the
                ' progress value.
                For i = 1 To ToolkitCmd.ToolkitInternalCommands.Count
                    LOOP_Cmd = CType(ToolkitCmd.ToolkitInternalCommands.Item(i), PCDLRN.Command)
                    i_AsyncWorker.ReportProgress(i, _StatusbarInfo)


                    ' Types in this list are handed to the writers below; any other type goes to
                    ' _ListOfToolkitCommands and is not written, and when that list is not empty
                    ' and a debugger is attached, execution breaks.
                    Select Case LOOP_Cmd.Type
                        Case PCDLRN.OBTYPE.cmd_CENTER, PCDLRN.OBTYPE.cmd_CIRCLE, PCDLRN.OBTYPE.cmd_CONE, PCDLRN.OBTYPE.cmd_CURVE, PCDLRN.OBTYPE.cmd_CYLINDER, PCDLRN.OBTYPE.cmd_PARALLELPLANE, PCDLRN.OBTYPE.cmd_DISTANCE_FREE, PCDLRN.OBTYPE.cmd_DISTANCE_OFFSET, PCDLRN.OBTYPE.cmd_DISTANCE_TWOFEATURE, PCDLRN.OBTYPE.cmd_ELLIPSE, PCDLRN.OBTYPE.cmd_GROOVE, PCDLRN.OBTYPE.cmd_LINE, PCDLRN.OBTYPE.cmd_PLANE, PCDLRN.OBTYPE.cmd_POINT, PCDLRN.OBTYPE.cmd_SLOT, PCDLRN.OBTYPE.cmd_SPHERE, PCDLRN.OBTYPE.cmd_SPLINE, PCDLRN.OBTYPE.cmd_ALIGNMENT_2D, PCDLRN.OBTYPE.cmd_ALIGNMENT, PCDLRN.OBTYPE.cmd_3DFORMFAMILY_BEGIN, PCDLRN.OBTYPE.cmd_3DFREEFORMFOLLOWPROFILE4_IPS, PCDLRN.OBTYPE.cmd_END, PCDLRN.OBTYPE.cmd_END_OF_LOOP, PCDLRN.OBTYPE.cmd_FRAME_TYPE_2D, PCDLRN.OBTYPE.cmd_FRAME_TYPE_3D, PCDLRN.OBTYPE.cmd_FRAME_TYPE_3D_COMPOUND, PCDLRN.OBTYPE.cmd_GOTO_STEP, PCDLRN.OBTYPE.cmd_IF, PCDLRN.OBTYPE.cmd_IF_IMM, PCDLRN.OBTYPE.cmd_ELSE_IMM, PCDLRN.OBTYPE.cmd_OPEN_END_IMM, PCDLRN.OBTYPE.cmd_LOOP, PCDLRN.OBTYPE.cmd_LOOP_SINGLE_STEP, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_ON_LINE_2D, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_ON_LINE_3D, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_PATTERN_2D, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_PATTERN_3D, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_PATTERN_MULTI_POINTS_2D, PCDLRN.OBTYPE.cmd_MEASURE_POINTS_PATTERN_MULTI_POINTS_3D, PCDLRN.OBTYPE.cmd_MOVE_2D, PCDLRN.OBTYPE.cmd_MOVE_2D_INC, PCDLRN.OBTYPE.cmd_MOVE_3D, PCDLRN.OBTYPE.cmd_MOVE_3D_INC, PCDLRN.OBTYPE.cmd_MOVE_4D, PCDLRN.OBTYPE.cmd_MOVE_4D_INC, PCDLRN.OBTYPE.cmd_MOVE_CART_INC, PCDLRN.OBTYPE.cmd_MOVE_COORDSYS, PCDLRN.OBTYPE.cmd_MOVE_JOINTS, PCDLRN.OBTYPE.cmd_SAVE, PCDLRN.OBTYPE.cmd_SAVE_P100, PCDLRN.OBTYPE.cmd_SELECTJOINTMODE, PCDLRN.OBTYPE.cmd_STARTCOORDSYS, PCDLRN.OBTYPE.cmd_STOP_FLAG, PCDLRN.OBTYPE.cmd_TRANSFER, PCDLRN.OBTYPE.cmd_VELOCITY_VEL, PCDLRN.OBTYPE.cmd_WAIT_FLAG, PCDLRN.OBTYPE.cmd_TRIGGER_SET_FLAG,
                                 PCDLRN.OBTYPE.cmd_GET_PLANARITY, PCDLRN.OBTYPE.cmd_GET_GROUP_POINT, PCDLRN.OBTYPE.cmd_GET_GROUP_LINE, PCDLRN.OBTYPE.cmd_CALIBRATE_END_SYSTEM, PCDLRN.OBTYPE.cmd_CALIBRATE_END_FOR_ANGLE_CONTROL, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_NOMINAL_VALUES, PCDLRN.OBTYPE.cmd_ALIGNMENT_NORMALIZE_SPACE, PCDLRN.OBTYPE.cmd_ALIGNMENT_POINT, PCDLRN.OBTYPE.cmd_ALIGNMENT_LINE, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_OVERALL_TRANSLATION, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_OVERALL_ROTATION, PCDLRN.OBTYPE.cmd_ALIGNMENT_CALIBRATE, PCDLRN.OBTYPE.cmd_ALIGNMENT_STORE_CALIBRATE, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_REFINING_TRANSFORMATION, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_INCREMENTAL_TRANSLATION, PCDLRN.OBTYPE.cmd_ALIGNMENT_SET_INCREMENTAL_ROTATION, PCDLRN.OBTYPE.cmd_ALIGNMENT_END,
                                 PCDLRN.OBTYPE.ctrlTXT_FRAME_TYPE, PCDLRN.OBTYPE.cmd_REF_DISTANCE_X, PCDLRN.OBTYPE.cmd_REF_DISTANCE_Y, PCDLRN.OBTYPE.cmd_REF_DISTANCE_Z,
                                 PCDLRN.OBTYPE.cmd_SET_REFERENCE_COORDINATE_SYSTEM_FROM_MEAS_POINT,
                                 PCDLRN.OBTYPE.cmd_SET_REFERENCE_COORDINATE_SYSTEM, PCDLRN.OBTYPE.cmd_SET_WORKPIECE_COORDINATE_SYSTEM,
                                 PCDLRN.OBTYPE.ctrlTXT_DBF_COMMAND_POINT, PCDLRN.OBTYPE.ctrlTXT_FLAG_POS, PCDLRN.OBTYPE.ctrlTXT_DBF_GOTO_LABEL,
                                 PCDLRN.OBTYPE.cmd_LOOP_COUNT, PCDLRN.OBTYPE.cmd_END_LOOP_COUNT, PCDLRN.OBTYPE.cmd_LOOP_INDEX, PCDLRN.OBTYPE.cmd_END_LOOP_INDEX


                            _ListOfInnerCommands.Add(LOOP_Cmd)
                        Case Else
                            _ListOfToolkitCommands.Add(LOOP_Cmd)
                    End Select
                Next

                If _ListOfToolkitCommands.Count > 0 AndAlso System.Diagnostics.Debugger.IsAttached Then
                    System.Diagnostics.Debugger.Break()
                End If

                ' The returned command is kept so it can be removed once all inner commands are
                ' written.
                Dim ToolkitSWP As Command = Schreibe_DMISLikeToPP.Schreibe_WKS_RecallAlignmentExternal(ToolkitCmd)

                ' The toolkit command is looked up again by its saved unique ID after the
                ' alignment recall has been inserted.
                ToolkitCmd = Cmds.FindByUniqueID(uidESF.Hi, uidESF.Lo)
                ' Writes a group named after the toolkit ID with the suffix _VWG; the command
                ' placed in ToolkitCmdLoop becomes the anchor for everything written next.
                Write_CommandsToPP.Write_Group.Schreibe_GroupCommandStartEnd(ToolkitCmd, ToolkitCmd.ID & "_VWG", ToolkitCmdLoop, INNER_FIRSTCMD)
                ToolkitCmd = ToolkitCmdLoop


            Cmds.InsertionPointAfter(ToolkitCmd)
            ' ACTUAL_Cmd stays fixed on this anchor for the whole loop; every writer receives it
            ' together with the source command and the arm.
            ACTUAL_Cmd = ToolkitCmd
            For Each LOOP_Cmd1 In _ListOfInnerCommands
                ' IndexOf gives the zero-based position of the first equal entry, so progress here
                ' runs from 0 to Count - 1.
                Dim LoopIndex As Integer = _ListOfInnerCommands.IndexOf(LOOP_Cmd1)
                i_AsyncWorker.ReportProgress(LoopIndex, _StatusbarInfo)


                Dim ACTUAL_Cmd1 As Command = Nothing
                ' The checks run in this order and the first matching flag picks the writer, so a
                ' command that is both a feature and modal goes to the feature writer.
                If LOOP_Cmd1.IsFlowControl Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_FlowControlCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsAlignment Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_AlignmentCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsFeature Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_FeatureCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsModal Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_ModalCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsMove Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_MoveCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsComment Then
                    ACTUAL_Cmd1 = Write_CommentCommands.Schreibe_SET_COMMENT(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                ElseIf LOOP_Cmd1.IsDimension Then
                    ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_DimensionCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                Else
                    ' Reached only when none of the flags above is set. The first two cases leave
                    ' through Continue For, so only cmd_DISTANCE_TWOFEATURE or an unlisted type
                    ' reaches the insertion point step below.
                    Select Case LOOP_Cmd1.Type
                        Case OBTYPE.cmd_ALIGNMENT_SET_OVERALL_TRANSLATION
                            ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_AlignmentCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                            Continue For
                        Case OBTYPE.cmd_MEASURE_POINTS_PATTERN_MULTI_POINTS_3D
                            ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_FeatureCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                            Continue For
                        Case OBTYPE.cmd_DISTANCE_TWOFEATURE
                            ACTUAL_Cmd1 = Schreibe_DMISLikeToPP.Schreibe_DimensionCommand(ACTUAL_Cmd, LOOP_Cmd1, ENUM_ARM)
                    End Select

                    ' Moves the insertion point after the written command so the next one follows
                    ' it; the flag-based branches above leave the insertion point where it is.
                    If Not ACTUAL_Cmd1 Is Nothing Then Cmds.InsertionPointAfter(ACTUAL_Cmd1)
                End If
            Next

            ' Removes the temporary alignment recall written before the loop, if one was created.
            If Not ToolkitSWP Is Nothing Then ToolkitSWP.Remove()

            ' Gets the toolkit command again by ID and puts the insertion point back after it.
            ToolkitCmd = Cmds.FindByUniqueID(uidESF.Hi, uidESF.Lo)
            Cmds.InsertionPointAfter(ToolkitCmd)

            Catch ex As Exception
            ' Makes the application visible again before showing the error; the completion handler
            ' also does so in its Finally block, since DoWork returns normally from here.
            If Not Pcd Is Nothing Then Pcd.Visible = True
            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return

        End Try

    End Sub

    ''' <summary>
    ''' An error recorded by the worker is shown in a plain message box, a cancelled run shows
    ''' nothing, and a normal end builds an elapsed-time summary.
    ''' </summary>
    Private Sub bwAsync_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Dim ThisMethod_Name As String = String.Format("{0} - {1}", ConstClassName, "bwAsync_RunWorkerCompleted")

        Try

            If e.Error IsNot Nothing Then
                MessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then
            Else

                Dim Date_2 As Date = System.DateTime.Now
                ' Elapsed time since DoWork started: 3,725 seconds gives 01:02:05. Hours ignores
                ' whole days, so 25 hours shows as 01.
                Dim timeSpan As TimeSpan = New System.TimeSpan(Date_2.Ticks - i_Date1.Ticks)
                Dim strElapsedTime As String = "Time to Convert the inner commands :"
                Dim strProgramSummary1 As String = String.Empty
                strProgramSummary1 &= strElapsedTime & vbCrLf
                strProgramSummary1 &= vbCrLf
                strProgramSummary1 &= "      " & timeSpan.Hours.ToString().PadLeft(2, "0"c) & ":" & timeSpan.Minutes.ToString().PadLeft(2, "0"c) & ":" & timeSpan.Seconds.ToString().PadLeft(2, "0"c)
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Error)
            ' Exit Sub still passes through Finally, so the application window is shown again on
            ' every path out of this handler.
            Exit Sub
        Finally
            'General Error Handling
            If Not Pcd Is Nothing Then Pcd.Visible = True

        End Try
    End Sub

    ''' <summary>
    ''' Runs for each ReportProgress call; computes the elapsed time from i_Date1 in HH:MM:SS form
    ''' and reads the user state as ClsStatusBarInfo.
    ''' </summary>
    Private Sub bwAsync_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        Try

            Dim obj As Object = e.UserState
            Dim Date_2 As Date = System.DateTime.Now
            Dim timeSpan As TimeSpan = New System.TimeSpan(Date_2.Ticks - i_Date1.Ticks)
            Dim strElapsedTime As String = timeSpan.Hours.ToString().PadLeft(2, "0"c) + ":" + timeSpan.Minutes.ToString().PadLeft(2, "0"c) + ":" + timeSpan.Seconds.ToString().PadLeft(2, "0"c)

            ' TryCast yields Nothing when the report carried no ClsStatusBarInfo, as with the
            ' single-argument ReportProgress in LoadChildren.
            Dim ClsDiSt As ClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)


        Catch ex As Exception
            If Not Pcd Is Nothing Then Pcd.Visible = True
            MessageBox.Show(ex.Message, "bwAsync_ProgressChanged()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Builds no children; the base receives Nothing and False.
    ''' </summary>
    Public Sub New()
        ' This constructor is required for XAML
        MyBase.New(Nothing, False)


    End Sub


    ' Zusätzliche Sub New für Instanzen mit Parametern
    Public Sub New(WrappedPP As PCDWrapper.ClsPPWrapper, progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken)
        ' Builds one child per wrapped command on the calling thread, reporting through progress;
        ' CreateInstanceAsync calls it from a thread-pool task.
        MyBase.New(Nothing, False)

        Dim ThisMethod_Name As String = String.Format("{0} - Sub New()", ConstClassName)
        Try

            If WrappedPP Is Nothing Then Return
            If WrappedPP.WrappedCommands Is Nothing Then Return
            WCommandsWrapper = WrappedPP.WrappedCommands
            ' CInt rounds half to even: 150 commands give 2, 250 give 2 and 49 give 0, which the
            ' next line lifts to 1.
            UpdateIntervalValue = CInt(WCommandsWrapper.Count / 100) ' Update after every 1% progress
            If UpdateIntervalValue = 0 Then UpdateIntervalValue = 1

            Dim CommandsArray() As PCDWrapper.ClsCommandWrapper = WCommandsWrapper.ToArray
            Dim CommandsCount As Integer = CommandsArray.Length
            For i = 0 To CommandsArray.Length - 1
                ' Cancellation throws OperationCanceledException, which the empty Catch below
                ' swallows, so the instance keeps the children built so far.
                cancellationToken.ThrowIfCancellationRequested()
                Dim CommandWrapper = CommandsArray(i)

                ' Below 200 commands every step is reported; otherwise only indices divisible by
                ' the interval, so 1000 commands report at 0, 10, 20 and so on.
                If CommandsCount < 200 OrElse i Mod UpdateIntervalValue = 0 Then

                    If Not progress Is Nothing Then
                        progress.Report(New ClsStatusBarInfo With {.Message = String.Format("{0}", WrappedPP.Name), .AnyKindOfObject = CommandWrapper, .Value = i, .PGBMaximum = CommandsCount})
                    End If

                End If
                ' No worker is passed, since this path reports through IProgress.
                MyBase.Create_Children(CommandWrapper, Me, Nothing)

            Next


        Catch ex As OperationCanceledException
        Catch ex As Exception
            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one child per wrapped command for a BackgroundWorker caller, optionally across
    ''' several threads, and returns only after all of them finish.
    ''' </summary>
    Public Sub New(_wrappedCommands As PCDWrapper.ClsCommandsWrapper, _StatusbarInfo As Common.BasisKlassen.ClsStatusBarInfo, sender As BackgroundWorker, e As DoWorkEventArgs)
        MyBase.New(Nothing, False)

        Dim _StartCallTime As Date = Date.Now

        Dim ThisMethod_Name As String = String.Format("{0} - Sub New(1)", ConstClassName)
        Try

            If _wrappedCommands Is Nothing Then Return
            WCommandsWrapper = _wrappedCommands
            ' Both settings come from application resources when present; otherwise multithreading
            ' is off and the thread count defaults to 32.
            IsMultiThreadingEnabled = IIf(Not Application.Current.TryFindResource("IsMultiThreadingEnabled") Is Nothing, Application.Current.Resources("IsMultiThreadingEnabled"), False)
            'get the numberOfThreads from the resource
            NumThreads = IIf(Not Application.Current.TryFindResource("NumberOfThreads") Is Nothing, Application.Current.Resources("NumberOfThreads"), 32)
            If Not IsMultiThreadingEnabled Then NumThreads = 1

            ' A status bar info without a worker ends construction with no children; a Nothing
            ' status bar info raises an exception that the Catch reports.
            If _StatusbarInfo.AsyncWorker Is Nothing Then Return
            StatusbarInfo = _StatusbarInfo
            i_AsyncWorker = sender
            _StatusbarInfo.PGBMaximum = _wrappedCommands.Count
            Dim _ThreadList As New List(Of Thread)
            ' Read areas are 1-based index ranges that ThreadWorkCreateChildren turns into
            ' zero-based item positions; the list is indexed up to NumThreads - 1.
            Dim _ReadAreaList As List(Of ClsReadArea) = ClsReadArea.CreateReadAreas(_wrappedCommands.Count, NumThreads)
            UpdateIntervalValue = CInt(_wrappedCommands.Count / 100) ' Update after every 1% progress
            UpdateIntervalValue = IIf(UpdateIntervalValue = 0, 1, UpdateIntervalValue)

            ' With multithreading off, NumThreads = 1 gives one read area over all commands, and
            ' the calling thread builds the nodes itself.
            If IsMultiThreadingEnabled Then
                ' The shared counter starts at zero so progress values run from 1 to the command
                ' count.
                iCount = 0
                For Z As Integer = 1 To NumThreads
                    Dim _Thread As New Thread(AddressOf ThreadWorkCreateChildren)
                    Dim _ThreadWorkObject = New ClsCommandsWrapper.ClsThreadWorkObject(_Thread, Z, _ReadAreaList(Z - 1), sender, e)
                    _ThreadList.Add(_Thread)
                    ' Each thread gets its own work object holding its number, its read area, the
                    ' worker and the DoWork arguments.
                    _Thread.Start(_ThreadWorkObject) 'Uses the ThreadWorkObject parameter to pass thread specific information to the method  
                Next

                ' Wait for all threads to end
                Console.WriteLine("Main thread: Call Join(), to wait until all ThreadProc ends.")
                For Each thrdAny As Thread In _ThreadList
                    ' Joining every thread keeps the constructor from returning, and the timing
                    ' trace below from running, before all children exist.
                    thrdAny.Join() 'Blocks the calling thread until the thread terminates
                Next
            Else
                ' The calling thread processes the first read area directly, with no Thread object
                ' in the work object.
                ThreadWorkCreateChildren(New ClsCommandsWrapper.ClsThreadWorkObject(Nothing, 1, _ReadAreaList(0), sender, e))
            End If

            Dim _EndCreateTime As TimeSpan = Date.Now - _StartCallTime
            ' The mm\:ss format shows only the minutes and seconds of the elapsed time.
            Trace.WriteLine(String.Format("Time for ViewModel_PCDCommands Sub New(): {0:mm\:ss}", _EndCreateTime))


        Catch ex As Exception

            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub


    Public Property WCommandsWrapper() As PCDWrapper.ClsCommandsWrapper
        Get
            Return _WCommandsWrapper
        End Get
        Set(ByVal value As PCDWrapper.ClsCommandsWrapper)
            _WCommandsWrapper = value
        End Set
    End Property

    Public Property IsModified() As Boolean
        Get
            Return _IsModified
        End Get
        Set(ByVal value As Boolean)
            _IsModified = value
            ' Raises the change notification on every assignment, even when the value is
            ' unchanged.
            OnPropertyChanged("IsModified")
        End Set
    End Property


    ''' <summary>
    ''' Processes one read area: StartIndex to EndIndex inclusive, each mapped to item i - 1 of the
    ''' wrapped commands.
    ''' </summary>
    Public Sub ThreadWorkCreateChildren(_ThreadWorkObject As PCDWrapper.ClsCommandsWrapper.ClsThreadWorkObject)
        Try
            Dim _ReadArea As ClsReadArea = _ThreadWorkObject.ReadArea
            For i = _ReadArea.StartIndex To _ReadArea.EndIndex
                Dim CommandWrapper = WCommandsWrapper.Item(i - 1)
                ' The lock keeps the shared counter and the shared StatusbarInfo consistent while
                ' several threads report, so each report carries the object and value set by the
                ' same thread.
                SyncLock _ProgressLock
                iCount += 1
                StatusbarInfo.AnyKindOfObject = CommandWrapper
                StatusbarInfo.Value = iCount

                ' Under 200 commands every step is reported; otherwise every
                ' UpdateIntervalValue-th count, so 500 commands give an interval of 5 and reports
                ' at 5, 10, 15.
                If WCommandsWrapper.Count < 200 Then i_AsyncWorker.ReportProgress(iCount, StatusbarInfo) Else If iCount Mod UpdateIntervalValue = 0 Then i_AsyncWorker.ReportProgress(iCount, StatusbarInfo) ' Update after every 'Number of commands' steps
                End SyncLock

                ' Runs outside the lock, so calls from different threads overlap.
                Create_Children(CommandWrapper, Me, i_AsyncWorker)
            Next

        Catch ex As Exception
            ' An exception ends only this thread's read area; other threads continue and Join
            ' still returns.
            Dim ThisMethod_Name As String = String.Format("{0} - {1}", ConstClassName, "ThreadWorkCreateChildren")
            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Walks the PCDLRN command collection by 1-based index, moving the insertion point after each
    ''' command before building its child, and reports i as progress when a worker is set.
    ''' </summary>
    Protected Overrides Sub LoadChildren()

        Try


            For i As Integer = 1 To _Cmds.Count
                Dim _Cmd As PCDLRN.Command = _Cmds.Item(i)
                _Cmds.InsertionPointAfter(_Cmd)
                Create_Children(_Cmd, Me, i_AsyncWorker)
                If i_AsyncWorker IsNot Nothing Then i_AsyncWorker.ReportProgress(i)
            Next


        Catch ex As Exception
            Dim ThisMethod_Name As String = String.Format("{0} - {1}", ConstClassName, "LoadChildren")
            MessageBox.Show(ex.Message, ThisMethod_Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


    End Sub

    ''' <summary>
    ''' Runs the IProgress constructor inside Task.Run so the caller's thread stays free; a token
    ''' already cancelled before the task starts makes the Await throw instead of returning a view
    ''' model.
    ''' </summary>
    Public Shared Async Function CreateInstanceAsync(wrappedPP As PCDWrapper.ClsPPWrapper, progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken) As System.Threading.Tasks.Task(Of ViewModel_PCDCommands)
        Dim viewModel As ViewModel_PCDCommands = Nothing
        Await Task.Run(Sub() viewModel = New ViewModel_PCDCommands(wrappedPP, progress, cancellationToken), cancellationToken)
        Return viewModel
    End Function

End Class
End Namespace
