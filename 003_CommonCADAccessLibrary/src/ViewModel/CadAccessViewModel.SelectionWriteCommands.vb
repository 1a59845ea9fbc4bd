' Adds WPF relay commands that write selected CAD surface points as commands through the PCD
' wrappers, and export them as arrows to an STL file. Every write command resolves its points
' through ResolveCadPoints, makes sure the polyline-on-surface group exists, opens it, puts the
' cursor above its end command, creates a named sub-group, writes each point into it, then closes
' the sub-group and the outer group. CanWriteCadPoints uses the same resolution, so a button is
' enabled exactly when its command would find points. The STL command colours arrows by the
' grouping chosen in SelectedCADPointsGroup.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Common.CADAccessLibrary.ViewModel
Imports Common.PCDWrapper
Imports Common.Helper.ClsExtensionMethods
Imports System.Text.Json
Imports Common.CADAccessLibrary.Enumerations
Imports System.Text
Imports System.ComponentModel

Namespace ViewModel

    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields for the lazily created commands. Once created, the same instance is
        ''' returned on every get, so bound controls keep one command and its CanExecute wiring.
        ''' </summary>
        Private _Command_WriteSelectedPointsOnAutoLineAsMoves As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteAllPointsForTheSelectedCadPoints As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteAutoMoveLinePointsForTheSelectedCadPoints As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteSelectedCadPointsToSTL As Common.BasisKlassen.RelayCommand.RelayCommand
        Private _Command_WriteAllCadPointsToSTL As Common.BasisKlassen.RelayCommand.RelayCommand


        Public ReadOnly Property Command_WriteSelectedPointsOnAutoLineAsMoves As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                ' The command is built on first access only. The execute lambda and the
                ' CanWriteCadPoints predicate are captured once for the life of the view model.
                If _Command_WriteSelectedPointsOnAutoLineAsMoves Is Nothing Then
                    _Command_WriteSelectedPointsOnAutoLineAsMoves = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(parameter)
                            Dim Methodenname = $"{ConstClassName} - Command_WriteSelectedPointsOnAutoLineAsMoves"
                            Try
                                ' The wait cursor is reset in Finally, which also runs when Exit
                                ' Sub leaves early on an empty selection.
                                SwitchCursor(Cursors.Wait)
                                Dim WCadPoints = ResolveCadPoints(parameter)
                                ' This guard is needed even with CanExecute, because the selection
                                ' may change between the enabled check and the click. Without it
                                ' an empty sub-group would be written.
                                If WCadPoints.Count = 0 Then
                                    Exit Sub
                                End If
                                ' Order matters here. The outer group must exist and be open
                                ' before its end command can be located. Placing the cursor above
                                ' that end command makes the new commands land inside the group
                                ' rather than after it.
                                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
                                WGroupCadPolyLinesOnSurface.StartGroupUid.OpenGroup()
                                Dim Cmd = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
                                Dim WCmd = New ClsCommandWrapper(Cmd, Nothing)
                                Dim UID = New ClsUID(Cmd)
                                ' NameOf yields the literal text LCV_AllCADPoints. With a feature
                                ' view named F1, the result is
                                ' "MovesOnAutoLine_SelectedItems_LCV_AllCADPoints_F1".
                                Dim GroupName = $"MovesOnAutoLine_SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"
                                ' Cmd is replaced by the command returned for the new group, so
                                ' the point writes that follow are anchored inside the sub-group.
                                Cmd = UID.CreateAndWriteGroupToPCD(Cmd, GroupName)
                                For Each WACadPoint In WCadPoints
                                    ' Only the projection onto the auto line is written, and it is
                                    ' written as a move point rather than as a vector point.
                                    ' Points are written in the order ResolveCadPoints returned
                                    ' them.
                                    WACadPoint.OnAutoLine.SchreibeVektorpunktAsMovePoint(Cmd, 0)
                                Next
                                ' The sub-group is closed before the outer group so that the
                                ' cursor finishes behind the outer end-group command.
                                Cmd = UID.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                                WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()
                            Catch ex As Exception
                                ' Errors are shown as a warning titled with the command name and
                                ' are not rethrown. Commands already written before the failure
                                ' stay in the program.
                                MessageBox.Show(ex.Message, Methodenname, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                SwitchCursor(Cursors.Arrow)
                            End Try
                        End Sub,
                        Function(parameter) CanWriteCadPoints(parameter))
                End If
                Return _Command_WriteSelectedPointsOnAutoLineAsMoves
            End Get
        End Property

        ''' <summary>
        ''' Writes three vector points per selected CAD point, in a fixed order: the surface point,
        ''' its auto-line projection, and its point on the retract/prehit line. Each uses its own
        ''' ID, so three selected points produce nine commands in the sub-group.
        ''' </summary>
        Public ReadOnly Property Command_WriteAllPointsForTheSelectedCadPoints As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_WriteAllPointsForTheSelectedCadPoints Is Nothing Then
                    _Command_WriteAllPointsForTheSelectedCadPoints = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(parameter)
                            Dim Methodenname = $"{ConstClassName} - Command_WriteAllPointsForTheSelectedCadPoints"
                            Try
                                SwitchCursor(Cursors.Wait)
                                Dim WCadPoints = ResolveCadPoints(parameter)
                                If WCadPoints.Count = 0 Then
                                    Exit Sub
                                End If
                                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
                                WGroupCadPolyLinesOnSurface.StartGroupUid.OpenGroup()
                                Dim Cmd = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
                                Dim WCmd = New ClsCommandWrapper(Cmd, Nothing)
                                Dim PrehitPoint = WCmd.GetCurrentPrehit
                                Dim UID = New ClsUID(Cmd)
                                Dim GroupName = $"RelatedPoints_SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"
                                Cmd = UID.CreateAndWriteGroupToPCD(Cmd, GroupName)
                                For Each WACadPoint In WCadPoints
                                    ' The surface vector point takes the wrapper's ID, while the
                                    ' two derived points pass their own IDs.
                                    WACadPoint.VP.SchreibeVektorpunkt(Cmd, WACadPoint.ID)
                                    WACadPoint.OnAutoLine.SchreibeVektorpunkt(Cmd, WACadPoint.OnAutoLine.ID)
                                    WACadPoint.OnRetractPrehitLine.SchreibeVektorpunkt(Cmd, WACadPoint.OnRetractPrehitLine.ID)
                                Next
                                Cmd = UID.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                                WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, Methodenname, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                SwitchCursor(Cursors.Arrow)
                            End Try
                        End Sub,
                        Function(parameter) CanWriteCadPoints(parameter))
                End If
                Return _Command_WriteAllPointsForTheSelectedCadPoints
            End Get
        End Property

        ''' <summary>
        ''' Like the move variant, but the auto-line projection is written as a regular vector point
        ''' carrying its own ID instead of as a move point.
        ''' </summary>
        Public ReadOnly Property Command_WriteAutoMoveLinePointsForTheSelectedCadPoints As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_WriteAutoMoveLinePointsForTheSelectedCadPoints Is Nothing Then
                    _Command_WriteAutoMoveLinePointsForTheSelectedCadPoints = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(parameter)
                            Dim Methodenname = $"{ConstClassName} - Command_WriteAutoMoveLinePointsForTheSelectedCadPoints"
                            Try
                                SwitchCursor(Cursors.Wait)
                                Dim WCadPoints = ResolveCadPoints(parameter)
                                If WCadPoints.Count = 0 Then
                                    Exit Sub
                                End If
                                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
                                WGroupCadPolyLinesOnSurface.StartGroupUid.OpenGroup()
                                Dim Cmd = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
                                Dim WCmd = New ClsCommandWrapper(Cmd, Nothing)
                                Dim PrehitPoint = WCmd.GetCurrentPrehit
                                Dim UID = New ClsUID(Cmd)
                                Dim GroupName = $"AutoMoveLinePoints_SelectedItems_{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"
                                Cmd = UID.CreateAndWriteGroupToPCD(Cmd, GroupName)
                                For Each WACadPoint In WCadPoints
                                    WACadPoint.OnAutoLine.SchreibeVektorpunkt(Cmd, WACadPoint.OnAutoLine.ID)
                                Next
                                Cmd = UID.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                                WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, Methodenname, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                SwitchCursor(Cursors.Arrow)
                            End Try
                        End Sub,
                        Function(parameter) CanWriteCadPoints(parameter))
                End If
                Return _Command_WriteAutoMoveLinePointsForTheSelectedCadPoints
            End Get
        End Property

        ''' <summary>
        ''' Exports the resolved points as arrows into one STL file in My Documents, then selects
        ''' that file in Explorer. Nothing is written through the PCD wrappers.
        ''' </summary>
        Public ReadOnly Property Command_WriteSelectedCadPointsToSTL As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_WriteSelectedCadPointsToSTL Is Nothing Then
                    _Command_WriteSelectedCadPointsToSTL = New Common.BasisKlassen.RelayCommand.RelayCommand(
                        Sub(parameter)
                            Dim methodenname = $"{ConstClassName} - Command_WriteSelectedCadPointsToSTL"
                            Try
                                SwitchCursor(Cursors.Wait)

                                Dim vps = ResolveCadPoints(parameter)
                                If vps.Count = 0 Then
                                    Exit Sub
                                End If
                                ' The source name is already sanitised, so only the timestamp and
                                ' the count are added to it. For example, 12 points from a
                                ' polyline with ID PL7 give "PL7_<yyyyMMdd_HHmmss>_12pts".
                                Dim sourceName = ResolveSourceName(parameter)
                                Dim timeStamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
                                Dim pointsLabel = $"{vps.Count}pts"
                                Dim baseName = $"{sourceName}_{timeStamp}_{pointsLabel}"
                                Dim dxfName = $"{baseName}_{"HelixToolkit"}"

                                Dim cadDoc = New ACadSharp.CadDocument
                                Dim collector = New Model3DGroup()
                                ' There are ten colours, and groups beyond ten reuse them
                                ' cyclically.
                                Dim palette = New System.Windows.Media.Color() {Colors.Yellow, Colors.Cyan, Colors.Lime, Colors.Magenta, Colors.Orange, Colors.DeepPink, Colors.Aqua, Colors.GreenYellow, Colors.HotPink, Colors.DodgerBlue}
                                Dim groups As IEnumerable(Of IGrouping(Of Object, ClsWrapperCadPointOnSurface)) = Nothing
                                ' Each key is boxed to Object so that all grouping modes share one
                                ' IGrouping type. For the handle-based modes, the null-conditional
                                ' operator puts points without a CADHandle together in one group
                                ' whose key is Nothing.
                                Select Case Me.SelectedCADPointsGroup
                                    Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE
                                        groups = vps.GroupBy(Function(p) CObj(p.IsPointOnLine))
                                    Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE_OFINTEREST
                                        groups = vps.GroupBy(Function(p) CObj(p.IsPointOnLineOfInterest))
                                    Case ENUM_GROUP_CADPOINTS.CAD_POLYLINE_INDEX
                                        groups = vps.GroupBy(Function(p) CObj(p.CadPolyLineIndex))
                                    Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_SEQUENCE
                                        groups = vps.GroupBy(Function(p) CObj(p.CADHandle?.CadSequence))
                                    Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_PARTINSTANCE
                                        groups = vps.GroupBy(Function(p) CObj(p.CADHandle?.PartInstanceId))
                                    Case Else
                                        groups = Nothing
                                End Select
                                ' Any other enum value leaves groups as Nothing and falls back to
                                ' a single colour.
                                If Not groups Is Nothing Then
                                    Dim groupList = groups.ToList()
                                    ' GroupBy keeps the order in which keys first appear, so
                                    ' colours follow that order. For example, group index 11 gets
                                    ' palette(11 Mod 10) = palette(1), which is Cyan.
                                    For i = 0 To groupList.Count - 1
                                        Dim color = palette(i Mod palette.Length)
                                        For Each p In groupList(i)
                                            ClsHelixToolkitDrawing.DrawVectorPointAsArrow(p.VP, collector, 10.0, 2, color)
                                        Next
                                    Next
                                Else
                                    ' Without a grouping, every arrow is yellow, using the same
                                    ' size arguments as the grouped case.
                                    For Each p In vps
                                        ClsHelixToolkitDrawing.DrawVectorPointAsArrow(p.VP, collector, 10.0, 2, Colors.Yellow)
                                    Next
                                End If

                                ' The timestamp resolves to the second, so two exports in the same
                                ' second from the same source with the same count build the same
                                ' path.
                                Dim stlPath = Path.Combine(
                                    Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                                    $"{baseName}.stl")

                                ClsHelixToolkitDrawing.ExportToStl(collector, stlPath, "Model")
                                Trace.WriteLine($"STL wird gespeichert in: {stlPath}")

                                ' Explorer's /select switch opens the folder with the file
                                ' highlighted. It runs only if the export actually produced the
                                ' file.
                                If File.Exists(stlPath) Then
                                    Process.Start("explorer.exe", $"/select,""{stlPath}""")
                                End If

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, methodenname, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                SwitchCursor(Cursors.Arrow)
                            End Try
                        End Sub,
                        Function(parameter) CanWriteCadPoints(parameter))
                End If
                Return _Command_WriteSelectedCadPointsToSTL
            End Get
        End Property

        Public ReadOnly Property Command_WriteAllCadPointsToSTL As Common.BasisKlassen.RelayCommand.RelayCommand
            Get
                If _Command_WriteAllCadPointsToSTL Is Nothing Then
                    ' Unlike the other commands, execute and can-execute are bound to named
                    ' methods instead of lambdas, and CanWriteCadPoints is not used.
                    _Command_WriteAllCadPointsToSTL = New Common.BasisKlassen.RelayCommand.RelayCommand(AddressOf Command_WriteAllCadPointsToSTLFile, AddressOf CanWriteAllCadPointsToSTL)
                End If
                Return _Command_WriteAllCadPointsToSTL
            End Get
        End Property

        ''' <summary>
        ''' Resolves points in a fixed order of precedence. First come the non-null selected items
        ''' of a polyline parameter. Next come the point-typed items of any non-string enumerable
        ''' parameter. Last come the presenter's selected points. A later source is used only when
        ''' the earlier one produced nothing, and the result is never Nothing but may be empty.
        ''' </summary>
        Private Function ResolveCadPoints(parameter As Object) As IList(Of ClsWrapperCadPointOnSurface)
            Dim vps As New List(Of ClsWrapperCadPointOnSurface)
            If TypeOf parameter Is ClsWrapperCADPolyLineOnSurface Then
                Dim pll = CType(parameter, ClsWrapperCADPolyLineOnSurface)
                If Not pll.SelectedItems Is Nothing Then
                    For Each vp In pll.SelectedItems
                        If Not vp Is Nothing Then
                            vps.Add(vp)
                        End If
                    Next
                End If
                ' A polyline with no usable selected items does not return here. It falls through
                ' to the checks below.
                If vps.Count > 0 Then
                    Return vps
                End If
            End If
            ' String is excluded because it is enumerable as Char, so it would otherwise be
            ' scanned item by item for no result.
            If Not parameter Is Nothing AndAlso TypeOf parameter IsNot String AndAlso TypeOf parameter Is System.Collections.IEnumerable Then
                Dim hasItems As Boolean = False
                For Each item In CType(parameter, System.Collections.IEnumerable)
                    ' Items of any other type are skipped silently. A list that contains no points
                    ' therefore falls through to the presenter's selection.
                    Dim vp = TryCast(item, ClsWrapperCadPointOnSurface)
                    If Not vp Is Nothing Then
                        vps.Add(vp)
                        hasItems = True
                    End If
                Next
                If hasItems Then
                    Return vps
                End If
            End If
            ' This fallback is what CanWriteCadPoints relies on when the command parameter is
            ' Nothing.
            If Not Me.CADPointsPresenter Is Nothing AndAlso Not Me.CADPointsPresenter.SelectedCADPoints Is Nothing Then
                For Each vp In Me.CADPointsPresenter.SelectedCADPoints
                    vps.Add(vp)
                Next
            End If
            Return vps
        End Function

        ''' <summary>
        ''' Picks a file-name stem from the parameter, and the order of the checks matters. The
        ''' IGrouping test must come before the general enumerable test, because a grouping is
        ''' enumerable too and would otherwise be named "SelectedPoints".
        ''' </summary>
        Private Function ResolveSourceName(parameter As Object) As String
            Dim sourceName As String = String.Empty
            Dim pll = TryCast(parameter, ClsWrapperCADPolyLineOnSurface)
            If Not pll Is Nothing Then
                sourceName = pll.ID
                ' A polyline with a blank ID falls back to its index. For example, index 3 gives
                ' "PolyLine_3".
                If String.IsNullOrWhiteSpace(sourceName) Then
                    sourceName = $"PolyLine_{pll.Index}"
                End If
            ElseIf TypeOf parameter Is IGrouping(Of Integer, ClsWrapperCadPointOnSurface) Then
                Dim group = CType(parameter, IGrouping(Of Integer, ClsWrapperCadPointOnSurface))
                sourceName = $"CadSequence_{group.Key}"
            ElseIf Not parameter Is Nothing AndAlso TypeOf parameter IsNot String AndAlso TypeOf parameter Is System.Collections.IEnumerable Then
                sourceName = "SelectedPoints"
            Else
                ' With no parameter, the name describes the whole point list, with the feature
                ' view name appended when one is set.
                sourceName = "LCV_AllCADPoints"
                If Not Me.PCDFeatureView Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Me.PCDFeatureView.Name) Then
                    sourceName &= $"_{Me.PCDFeatureView.Name}"
                End If
            End If
            Return SanitizeForFileName(sourceName)
        End Function

        ''' <summary>
        ''' Replaces every character that is invalid in a file name, and every space, with an
        ''' underscore, one for one, so the length is unchanged. For example, "Part A/1" becomes
        ''' "Part_A_1". Null or empty input yields "Unnamed".
        ''' </summary>
        Private Shared Function SanitizeForFileName(ByVal name As String) As String
            If String.IsNullOrEmpty(name) Then
                Return "Unnamed"
            End If
            Dim invalidChars = Path.GetInvalidFileNameChars()
            Dim sb As New System.Text.StringBuilder(name.Length)
            For Each ch In name
                If Array.IndexOf(invalidChars, ch) >= 0 OrElse ch = " "c Then
                    sb.Append("_"c)
                Else
                    sb.Append(ch)
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Runs the full resolution on every CanExecute query. The enabled state therefore follows
        ''' the same precedence rules as the execute body, at the cost of rebuilding the list each
        ''' time.
        ''' </summary>
        Private Function CanWriteCadPoints(parameter As Object) As Boolean
            Dim vps = ResolveCadPoints(parameter)
            Return vps.Count > 0
        End Function

        ''' <summary>
        ''' A plain pass-through to its backing field. The setter raises no PropertyChanged, so
        ''' bindings do not refresh when it is assigned.
        ''' </summary>
        Public Property WCmds As ClsCommandsWrapper
            Get
                Return Me._WCmds
            End Get
            Set(value As ClsCommandsWrapper)
                Me._WCmds = value
            End Set
        End Property

        ''' <summary>
        ''' Same pass-through pattern as WCmds, again with no change notification.
        ''' </summary>
        Public Property WActivePP As ClsPPWrapper
            Get
                Return Me._WActivePP
            End Get
            Set(value As ClsPPWrapper)
                Me._WActivePP = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only, so the localisation object can only be set through the backing field.
        ''' </summary>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return Me._Localize
            End Get
        End Property

#Region "Two Steps Filter - Step 2: Added Filter "
        ''' <summary>
        ''' Each step of the two-step distance filter has its own presenter instance. Assigning a
        ''' new one does not notify bindings.
        ''' </summary>
        Public Property FilterByDistancePresenterD1 As ClsFilterByDistancePresenter
            Get
                Return _FilterByDistancePresenterD1
            End Get
            Set(value As ClsFilterByDistancePresenter)
                _FilterByDistancePresenterD1 = value
            End Set
        End Property
        Public Property FilterByDistancePresenterD2 As ClsFilterByDistancePresenter
            Get
                Return _FilterByDistancePresenterD2
            End Get
            Set(value As ClsFilterByDistancePresenter)
                _FilterByDistancePresenterD2 = value
            End Set
        End Property


#End Region


#Region "Update"

        ''' <summary>
        ''' The constructor does nothing. All defaults come from the field initialisers in this
        ''' class.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Defaults to 5 until it is changed.
        ''' </summary>
        Protected _NewCADHits As Integer = 5
        ''' <summary>
        ''' Hidden from debugger variable windows. The default of Collapsed keeps the element hidden
        ''' until it is changed.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _UpdateButtonVisibility As Visibility = Visibility.Collapsed
#End Region

#Region "DefiniertInDurchzugsrichtung"
        ''' <summary>
        ''' The nullable Boolean gives a third state, Nothing, alongside True and False, and Nothing
        ''' is the starting value.
        ''' </summary>
        Private _IsDefiniertInDurchzugsrichtung As Boolean? = Nothing
#End Region

#Region "Filter & Vector Option"

        ''' <summary>
        ''' The defaults are: all CAD geometry, vectors returned normal to curves, the default
        ''' surface boundary, and intersection at the point closest to the origin.
        ''' </summary>
        Protected _SelectedGeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS = PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_ALL_GEOMETRY
        Private _SelectedCadVectorOption As PCDLRN.ENUM_CAD_VECTOR_OPTION = PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_RETURN_NORMAL_TO_CURVES
        Protected _SelectedCadSurfaceBoundaryOption As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION = PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_DEFAULT
        Protected _SelectedCadLineIntersectFlag As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS = PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_INTERSECT_CLOSEST_ORIGIN
#End Region

    End Class
End Namespace
