' Command handlers, their enable checks and helpers for a WPF view model that works against the
' PCDLRN part program held in PP. ReadFeature turns the current feature command, or a constant set
' whose hits name other commands, into feature objects, writes them into the settings XML file and
' swaps the shown presenter through CurrentPCDFeatureView. ReadESFFeature reads a command whose
' "VWMP" toolkit data starts with "VW" into CAD point views and a slice view, then hands the
' result to other commands such as Command_ComputeHits or Command_FindCADSlicePointOnCAD. Cursor
' changes, key sending and closing of the ESF dialog are sent as WeakReferenceMessenger messages,
' so other view models can react to them. The polyline group commands share the
' IsGroupCadPolyLinesOnSurfacePresentAlready flag and the group ID that EventHandlerIDHasChanged
' rebuilds.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.Tracing
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Imports ACadSharp.Entities
Imports ACadSharp.Tables

Imports CommunityToolkit.Diagnostics
Imports CommunityToolkit.Mvvm.Messaging

Imports Common.BasisKlassen
Imports Common.BasisKlassen.DateHelper
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.HelperModul_CadAccess
Imports Common.CADAccessLibrary.Messages
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Math
Imports Common.Math.MathConstants
Imports Common.Math.Extentions
Imports Common.Math.ClsCommonMath
Imports Common.PCDConnect
Imports Common.PCDConnect.clsESFDialog
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib

Imports PCDLRN

Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged

#Region "private fields"

#End Region

#Region "Properties"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Commands"
        ''' <summary>
        ''' Opens the settings file through the shell (UseShellExecute True), so the program
        ''' registered for its extension is launched. A missing file or a missing file association
        ''' ends in the warning box and is not thrown on.
        ''' </summary>
        Private Sub ShowSettings()
            Const MethodName As String = ConstClassName & " - " & "Command_ShowSettings"

            Try
                Dim ProcessStartInfo As New ProcessStartInfo With {
                        .FileName = CADSettingsView.SettingsReader.FilePath,
                        .UseShellExecute = True
                        }
                Dim Process As New Process With {
                        .StartInfo = ProcessStartInfo
                            }
                Process.Start()
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                MethodName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when the settings view, its reader and the file on disk all exist. Any
        ''' missing link gives False, which keeps ShowSettings disabled.
        ''' </summary>
        Private Function CanShowSettings() As Boolean
            If CADSettingsView IsNot Nothing AndAlso
                CADSettingsView.SettingsReader IsNot Nothing Then
                Dim FileInfo = New FileInfo(CADSettingsView.SettingsReader.FilePath)
                If FileInfo.Exists Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Reads the part program's current command and makes it the feature being edited. The wait
        ''' cursor set below is reset in Finally on every path, including the early Return of the
        ''' set branch and any exception.
        ''' </summary>
        Private Sub ReadFeature()
            Const MethodName As String = ConstClassName & " - " & "Command_ReadFeature"
            Try
                ' Guard.IsNotNull throws when PP is Nothing. The catch block turns that into a
                ' warning instead of a crash.
                Guard.IsNotNull(PP, "PP")

                SwitchCursor(Cursors.Wait)

                Dim Cmds = PP.Commands
                Dim ClsCommandsWrapperPCD = New ClsCommandsWrapperPCD(Cmds)

                If Cmds Is Nothing Then Throw New Exception("cmds Is Nothing")
                Dim Cmd = Cmds.CurrentCommand
                If Cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
                If Cmd.IsFeature = False Then Throw New Exception("Not a Feature command")

                Dim ClsCommandWrapper = New ClsCommandWrapper(Cmd)
                Dim WFeature = ClsCommandWrapper.WFeature

                Dim ClsPCDFeature As New ClsPCDPointDataWrapper
                Dim ListOfClsCadAccessCommandWrapperForPCDFeaturePoints As New List(Of ClsCommandWrapper)
                ' Only this ID combined with type code 596 is handled as a set. Its hits name
                ' other commands, which are resolved one by one. Every other feature command goes
                ' to the single-feature branch.
                If ClsCommandWrapper.ID = "SCP_CONSTSET" AndAlso
                 CInt(ClsCommandWrapper.Type) = 596 Then
                    Dim ClsPCDFeatureSet = New ClsPCDFeatureSet(ClsCommandWrapper)
                    ' Hits are numbered from 1. For example, a set with 3 hits looks up 3 names. A
                    ' name that ItemInPP does not resolve is skipped, so the set can hold fewer
                    ' features than hits. With 0 hits the loop does not run and an empty set is
                    ' still saved.
                    For k = 1 To ClsCommandWrapper.WFeature.NumHits
                        Dim PointID = ClsCommandWrapper.GetText(ENUM_FIELD_TYPES.LT_NAME_FLD_FULL, k)
                        Dim ClsCadAccessCommandWrapperForPCDFeaturePoint = CType(ClsCommandsWrapperPCD.ItemInPP(PointID), ClsCommandWrapper)
                        If ClsCadAccessCommandWrapperForPCDFeaturePoint IsNot Nothing Then
                            ListOfClsCadAccessCommandWrapperForPCDFeaturePoints.Add(ClsCadAccessCommandWrapperForPCDFeaturePoint)
                            Dim ClsPCDFeaturePoint = New ClsPCDFeature(ClsCadAccessCommandWrapperForPCDFeaturePoint)
                            ClsPCDFeatureSet.PCDFeatures.Add(ClsPCDFeaturePoint)
                        End If
                    Next

                    ' The set replaces the saved set and is written at once to the same file that
                    ' ShowSettings opens, so the file always holds the last read.
                    CADSettingsView.CadAccessSettings.PCDFeatureSet = ClsPCDFeatureSet
                    CADSettingsView.CadAccessSettings.XMLSerialize(CADSettingsView.SettingsReader.FilePath)

                    ' The presenter gets the settings view, PP and the set. Assigning
                    ' CurrentPCDFeatureView switches what the UI shows. The Return skips the
                    ' single-feature branch, and Finally still restores the cursor.
                    PCDFeatureSetPresenter = New ClsPCDFeatureSetPresenter(CADSettingsView, PP, ClsPCDFeatureSet)
                    CurrentPCDFeatureView = PCDFeatureSetPresenter
                    Return
                Else
                    If Not Cmd.IsFeature Then
                        Throw New Exception("Current Cmd is not supported :" & Cmd.Type.ToString)
                    End If
                    Dim ClsPCDFeature2 = New ClsPCDFeature(ClsCommandWrapper)
                    CADSettingsView.CadAccessSettings.PCDFeature = ClsPCDFeature2
                    CADSettingsView.CadAccessSettings.XMLSerialize(CADSettingsView.SettingsReader.FilePath)

                    ' The source command is handed to the view through the initializer, so the
                    ' view keeps a link back to the command it shows.
                    PCDFeatureView = New PCDFeatureView(CADSettingsView, PP, ClsPCDFeature2) With {.Cmd = Cmd}
                    CurrentPCDFeatureView = PCDFeatureView
                End If
                SwitchCursor(Cursors.Arrow)
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                MethodName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            Finally
                SwitchCursor(Cursors.Arrow)
            End Try
        End Sub

        ''' <summary>
        ''' ReadFeature reads the current command of PP, so it can run only when a part program is set.
        ''' </summary>
        Private Function CanReadPCDFeature() As Boolean
            Return PP IsNot Nothing
        End Function

        ''' <summary>
        ''' obj is an optional command label. When it is given and found, that command is read;
        ''' otherwise the current command is read.
        ''' </summary>
        Private Sub ReadESFFeature(obj As Object)
            Const MethodName As String = ConstClassName & " - " & "Command_ReadESFFeature"
            Dim esfDialogCmd As PCDLRN.Command = Nothing

            Try
                SwitchCursor(Cursors.Wait)

                ' The old contour points are cleared before reading, so a failed read leaves no
                ' stale points behind. RunoutPointsCollectionView is also reset.
                Command_ResetContourPointsList.Execute("parameter")
                RunoutPointsCollectionView = Nothing
                ' When PP is not set yet, the application object is taken from the WPF resource
                ' "AppPcd" and its active part program is used. This is why CanAbgleichPCDFeature
                ' does not require PP.
                If PP Is Nothing Then
                    Dim app = TryCast(System.Windows.Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                    If app Is Nothing Then Throw New Exception("PCD is nothing")
                    PP = app.ActivePartProgram
                    If PP Is Nothing Then Throw New Exception("PP is nothing")
                End If
                Dim Cmds = PP.Commands

                Dim cmd As Command = Nothing
                ' A label that resolves to a command also moves the insertion point after it, so
                ' commands added later land behind that command.
                If obj IsNot Nothing Then
                    Dim NewCmdLabel As String = CType(obj, String)
                    If NewCmdLabel IsNot Nothing Then
                        cmd = Cmds.Item(NewCmdLabel)

                        If cmd IsNot Nothing Then
                            Cmds.InsertionPointAfter(cmd)
                        End If
                    End If
                End If
                If cmd Is Nothing Then
                    cmd = Cmds.CurrentCommand
                End If
                If cmd Is Nothing Then Throw New Exception("cmd is nothing")

                ' Open ESF Dialog
                Dim ESFDialog As PCDLRN.DmisDialog = Nothing
                ' When the setting is on, the dialog timer is enabled and the command is
                ' remembered in esfDialogCmd. This lets the catch block close the dialog again if
                ' reading fails later.
                If CADSettingsView.OpenESFDialog = True Then
                    DispatcherTimer_ESFDialog.IsEnabled = True
                    esfDialogCmd = cmd
                    cmd.Dialog2(ESFDialog)
                End If

                ' Determine if Runout points are Available
                VWMPType = CStr(cmd.GetToolkitData("VWMP"))
                ' Only type codes starting with "VW" are accepted. The command is kept in cmdESF
                ' and computed before its data is read, and FeatureID takes its ID.
                If VWMPType.StartsWith("VW") Then
                    cmdESF = cmd
                    cmdESF.Compute()
                    FeatureID = cmd.ID
                Else
                    Throw New Exception("Current command is not of a ESF")
                End If

                Dim RunoutPointR1 As CADPointView = Nothing
                Dim RunoutPointR2 As CADPointView = Nothing

                Dim ListOfCadPoints As New List(Of CADPointView)
                Dim CadPointsCollection As ObservableCollection(Of CADPointView)
                ' Chooses the reading path by type code: "VWAA" is a single point, the listed
                ' "VWB…" codes are contours, and any other code throws.
                Select Case VWMPType
                    Case "VWAA"
                        ' A single point is read, wrapped in a one-item collection, and then
                        ' Command_ComputeHits runs on it.
                        Dim VWPointFeature = New VW_Point
                        VWPointFeature.Read_FromCommand_VWPointFeature(cmd, Nothing)
                        Dim cadPoint = New CADPointView(VWPointFeature.Feature)
                        ListOfCadPoints.Add(cadPoint)
                        CadPointsCollection = New ObservableCollection(Of CADPointView)(ListOfCadPoints)
                        ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointsCollection), ListCollectionView)
                        AddHandler ContourPointsCollectionView.CurrentChanged, Sub(s, e)
                                                                               End Sub

                        Command_ComputeHits.Execute("parameter")
                    Case "VWBA", "VWBD", "VWBK", "VWBF", "VWBH", "VWBM", "VWBN", "VWBP"
                        ' The contour is read from the command. The slice view is placed at the R1
                        ' runout point's position and plane vector, and it also keeps the command.
                        VWContourPoint = New VWContourPoint(VWMPType)
                        VWContourPoint.Read_VWContourPoint_FromCommand(cmd)
                        CADSliceView = New CadSliceView("SliceCADPoint",
                         VWContourPoint.R1RunoutPoint.Point.X,
                         VWContourPoint.R1RunoutPoint.Point.Y,
                         VWContourPoint.R1RunoutPoint.Point.Z,
                         VWContourPoint.R1RunoutPoint.PlaneVector.I,
                         VWContourPoint.R1RunoutPoint.PlaneVector.J,
                         VWContourPoint.R1RunoutPoint.PlaneVector.K,
                         cmd)

                        ' R1 Point
                        If VWContourPoint.R1RunoutPoint IsNot Nothing Then
                            ' R1 gets its own RunoutView. Its CAD point is flagged SLICECUT_POINT
                            ' and added to the list first, so it comes before the internal points.
                            ' RunoutPointView ties the read data, cmdESF and the CAD point
                            ' together.
                            CADSliceView.R1 = New RunoutView
                            RunoutPointR1 = New CADPointView("R1RunoutPoint",
                                                             VWContourPoint.R1RunoutPoint.Point.X,
                                                             VWContourPoint.R1RunoutPoint.Point.Y,
                                                             VWContourPoint.R1RunoutPoint.Point.Z,
                                                             VWContourPoint.R1RunoutPoint.PlaneVector.I,
                                                             VWContourPoint.R1RunoutPoint.PlaneVector.J,
                                                             VWContourPoint.R1RunoutPoint.PlaneVector.K,
                                                             cmd)
                            RunoutPointR1.Status = ENUM_POINTSTATUS.SLICECUT_POINT
                            ListOfCadPoints.Add(RunoutPointR1)
                            CADSliceView.R1.RunoutPointFromFeatureView = New RunoutPointView(VWContourPoint.R1RunoutPoint, cmdESF, RunoutPointR1)
                        End If

                        Select Case VWMPType
                            ' Only these five codes read a second runout point. VWBK, VWBF and
                            ' VWBH stop at R1. For example, VWBD with both points gives the list
                            ' order R1, R2, then the internal points.
                            Case "VWBA", "VWBD", "VWBM", "VWBN", "VWBP"

                                If VWContourPoint.R2RunoutPoint IsNot Nothing Then
                                    CADSliceView.R2 = New RunoutView
                                    RunoutPointR2 = New CADPointView("R2RunoutPoint",
                                     VWContourPoint.R2RunoutPoint.Point.X,
                                     VWContourPoint.R2RunoutPoint.Point.Y,
                                     VWContourPoint.R2RunoutPoint.Point.Z,
                                     VWContourPoint.R2RunoutPoint.PlaneVector.I,
                                     VWContourPoint.R2RunoutPoint.PlaneVector.J,
                                     VWContourPoint.R2RunoutPoint.PlaneVector.K,
                                     cmd)
                                    RunoutPointR2.Status = ENUM_POINTSTATUS.SLICECUT_POINT
                                    ListOfCadPoints.Add(RunoutPointR2)

                                    CADSliceView.R2.RunoutPointFromFeatureView = New RunoutPointView(VWContourPoint.R2RunoutPoint, cmdESF, RunoutPointR2)
                                End If

                            Case Else ' Do nothing
                        End Select

                        ' Add all internal/Contour points to points-list view
                        InternalContourPointsView = VWContourPoint.InternalPointsView

                        ' Add all internal/Contour points to CadPoint-list view
                        For Each FeatureObject In InternalContourPointsView
                            ' Only ClsVWFeature items become CAD points, and items flagged Skip
                            ' are left out. Both kinds stay in InternalContourPointsView.
                            Dim VWFeature = TryCast(FeatureObject, ClsVWFeature)
                            If VWFeature Is Nothing Then Continue For
                            If VWFeature.Skip Then
                                ' do nothing
                            Else
                                Dim cadPoint = New CADPointView(VWFeature)
                                ListOfCadPoints.Add(cadPoint)
                            End If
                        Next

                        ' Add all points to cadPoint-list view
                        CadPointsCollection = New ObservableCollection(Of CADPointView)(ListOfCadPoints)
                        ' GetDefaultView of an ObservableCollection yields a ListCollectionView in
                        ' WPF. The contour view therefore holds the runout points and the internal
                        ' points, and Command_FindCADSlicePointOnCAD then runs on CADSliceView.
                        ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointsCollection), ListCollectionView)
                        AddHandler ContourPointsCollectionView.CurrentChanged, Sub(s, e)
                                                                               End Sub

                        ' Compute
                        Command_FindCADSlicePointOnCAD.Execute(CADSliceView)

                    Case Else
                        ' An unknown code lands in the catch block, which also closes an ESF
                        ' dialog that was opened.
                        Throw New Exception($"Selected ESF is not supported : {VWMPType}")
                End Select

                ' Close ESF Dialog
                If CADSettingsView.OpenESFDialog = True Then
                    ' Closing is requested by a message that carries cmdESF and the process
                    ' handle. Whoever receives the message does the actual closing.
                    Dim CloseESFDialog = New Messages.CloseESFDialog(cmdESF, PCDConnect.PCDConnect.Get_PCDProcessHandle())
                    WeakReferenceMessenger.Default.Send(CloseESFDialog)
                End If

                SwitchCursor(Cursors.Arrow)
            Catch ex As Exception
                ' On failure the cursor is restored first. The dialog timer is stopped and a close
                ' message is sent only if a dialog was opened, that is, only if esfDialogCmd was
                ' set.
                SwitchCursor(Cursors.Arrow)
                If esfDialogCmd IsNot Nothing Then
                    DispatcherTimer_ESFDialog.IsEnabled = False
                    WeakReferenceMessenger.Default.Send(New Messages.CloseESFDialog(esfDialogCmd, PCDConnect.PCDConnect.Get_PCDProcessHandle()))
                End If
                MessageBox.Show(ex.Message,
                                MethodName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' ReadESFFeature fetches the part program itself but reads the settings view first.
        ''' </summary>
        Private Function CanAbgleichPCDFeature() As Boolean
            Return CADSettingsView IsNot Nothing
        End Function

        ''' <summary>
        ''' Exposes the same flag that the create and delete checks below use.
        ''' </summary>
        Private Function IsGroupCadPolyLinesOnSurfacePresent() As Boolean
            Return IsGroupCadPolyLinesOnSurfacePresentAlready
        End Function

        ''' <summary>
        ''' Creating the group is delegated. The trace lines record the start and end times, and the
        ''' cursor shows wait in between.
        ''' </summary>
        Private Sub CreateCADPolyLinesOnSurfaceGroup()
            SwitchCursor(Cursors.Wait)
            Trace.WriteLine($"Command_CreateCADPolyLinesOnSurfaceGroup : {GetFormattedTime()}")
            AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
            Trace.WriteLine($"Command_CreateCADPolyLinesOnSurfaceGroup Done at : {GetFormattedTime()}")
            SwitchCursor(Cursors.Arrow)
        End Sub

        ''' <summary>
        ''' The create check and the delete check are opposites of one flag, so exactly one of the
        ''' two commands is enabled at any time.
        ''' </summary>
        Private Function CanCreateCADPolyLinesOnSurfaceGroup() As Boolean
            Return Not IsGroupCadPolyLinesOnSurfacePresentAlready
        End Function

        Private Sub DeleteCADPolyLinesOnSurfaceGroup()
            SwitchCursor(Cursors.Wait)
            Trace.WriteLine($"Command_DeleteCADPolyLinesOnSurfaceGroup : {GetFormattedTime()}")
            ' Builds a local UID from CmdGroupStart and Cmds. It shadows the field of the same
            ' name that EventHandlerIDHasChanged sets.
            Dim uidGroupCADPolyLinesOnSurface As New ClsUID(CmdGroupStart, Cmds)
            Dim GroupCADPolyLinesOnSurface = New ClsGroup(uidGroupCADPolyLinesOnSurface, Cmds)
            GroupCADPolyLinesOnSurface.Delete()
            Trace.WriteLine($"Command_DeleteCADPolyLinesOnSurfaceGroup Done at : {GetFormattedTime()}")
            SwitchCursor(Cursors.Arrow)
        End Sub

        Private Function CanDeleteCADPolyLinesOnSurfaceGroup() As Boolean
            Return IsGroupCadPolyLinesOnSurfacePresentAlready
        End Function

        ''' <summary>
        ''' Deletes the commands through Command_DeleteCommands, then empties the point collection
        ''' in place and fetches its view again. The collection instance stays the same.
        ''' </summary>
        Private Sub ResetCADPointList()
            Try
                Command_DeleteCommands.Execute("parameter")
                If CadPointObservableCollection IsNot Nothing Then
                    CadPointObservableCollection.Clear()
                    CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointObservableCollection), ListCollectionView)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, $"{NameOf(CADAccessViewModel)} - {NameOf(Command_ResetCADPointList)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub ResetContourPointsList()
            Try
                ' Clearing the view drops every contour point. ReadESFFeature does this before
                ' each read.
                ContourPointsCollectionView = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message, $"{NameOf(CADAccessViewModel)} - {NameOf(Command_ResetContourPointsList)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub ResetCADPointsListForAllFeaturePoints()
            Try
                ' When ContourPointsCollectionView is Nothing, the loop throws and the message box
                ' shows the error. Items that are not a CADPointView are passed over by the ?.
                ' call.
                For Each ItemModel In ContourPointsCollectionView
                    Dim CadPointView = TryCast(ItemModel, CADPointView)
                    CadPointView?.Command_ResetAllCADPointsList.Execute("Parameter")
                Next
            Catch ex As Exception
                MessageBox.Show(ex.Message, $"{NameOf(CADPointView)} - {NameOf(Command_ResetCADPointsListForAllFeaturePoints)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

#Region "private methods"
        Private Function ExamineIfPointsLayonCircle(group As Object) As Boolean
            Dim MethodName As String = $"{ConstClassName} - {NameOf(ExamineIfPointsLayonCircle)}"

            Dim IsModified As Boolean = False
            Return IsModified
        End Function
        ''' <summary>
        ''' Only packs the keys and the target command into a message. The message's receiver does
        ''' the actual sending.
        ''' </summary>
        Private Sub SendKeys(_Keys As String, _cmd As Command)
            Dim MethodName As String = $"{ConstClassName} - {NameOf(SendKeys)}"
            Try
                Dim keys = New Messages.SendKeys(_Keys, _cmd)
                WeakReferenceMessenger.Default.Send(keys)
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Returns Nothing when no part program is set, or after showing an error that came from
        ''' reading the current command.
        ''' </summary>
        Private Function GetCurrentCommand() As Command
            Dim ReturnValue As Command = Nothing
            Dim MethodName As String = ConstClassName & " - " & NameOf(GetCurrentCommand)

            Try
                If PP Is Nothing Then Return Nothing
                ReturnValue = PP.Commands.CurrentCommand
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
            End Try

            Return ReturnValue
        End Function
        ''' <summary>
        ''' Sets the cursor on the main window when one exists, and also broadcasts it so other view
        ''' models can follow. A failed send only breaks into the debugger; the user sees no
        ''' message.
        ''' </summary>
        Private Sub SwitchCursor(_Cursor As Cursor)
            Dim MethodName As String = ConstClassName & " - " & NameOf(SwitchCursor)
            Try
                ' Do it locally:
                If MyMainWindow IsNot Nothing Then MyMainWindow.Cursor = _Cursor

                ' Own it to another viewmodel
                Dim SwitchCursorMsg = New Messages.SwitchCursor(_Cursor)
                Try
                    WeakReferenceMessenger.Default.Send(SwitchCursorMsg)
                Catch ex As Exception
                    Debugger.Break()
                End Try
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Rebuilds the group ID as ID &amp; "_CadPolyLinesOnSurface". For example, "F1" gives
        ''' "F1_CadPolyLinesOnSurface". An empty ID only breaks under a debugger and still yields
        ''' "_CadPolyLinesOnSurface".
        ''' </summary>
        Private Sub EventHandlerIDHasChanged(Optional ID As String = Nothing)
            Dim MethodName As String = $"{ConstClassName} - {NameOf(EventHandlerIDHasChanged)}"

            Try
                If String.IsNullOrEmpty(ID) = True Then
                    If Debugger.IsAttached Then Debugger.Break()
                End If

                _GroupIDCadPolyLinesOnSurface = ID & "_CadPolyLinesOnSurface"
                ' The UID is cleared first. Without a part program, or without a command under the
                ' new ID, it stays Nothing.
                uidGroupCADPolyLinesOnSurface = Nothing
                If PP Is Nothing Then
                Else
                    ' Looks up the group command by its ID. When it exists, the UID is made from
                    ' it and gets the ClsGroup that the remove command deletes through.
                    Dim CmdGroupCADPolyLinesOnSurface = PP.Commands.Item(_GroupIDCadPolyLinesOnSurface)
                    If CmdGroupCADPolyLinesOnSurface IsNot Nothing Then
                        uidGroupCADPolyLinesOnSurface = New ClsUID(CmdGroupCADPolyLinesOnSurface)
                        uidGroupCADPolyLinesOnSurface.Group = New ClsGroup(uidGroupCADPolyLinesOnSurface, PP.Commands) ' the remove command deletes through it
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                                MethodName,
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub
#End Region

#Region "protected methods"
        ''' <summary>
        ''' Raises PropertyChanged with the given name. The method is Overridable, so derived
        ''' classes can add their own handling.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region

    End Class
End Namespace
