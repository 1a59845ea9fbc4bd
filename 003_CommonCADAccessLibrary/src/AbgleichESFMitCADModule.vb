' Matches the current ESF command of the active part program against CAD on a background worker.
' The entry method takes the cursor, PCD application and status bar from WPF application
' resources, stores them in module fields and starts the worker. DoWork reads the current command
' and classifies it by its VWMP toolkit string. It builds a list of CADPointView contour points,
' hands them to the shared CadAccessViewModel as a collection view, and runs a view-model command
' that either computes hits or finds the slice point on CAD. RunWorkerCompleted clears the worker
' field, shows PCD again, clears the status bar progress and restores the cursor.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Localization
Imports Common.Math.WAI
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile

Friend Module AbgleichESFMitCADModule

#Region "Fields"

    ''' <summary>
    ''' Holds the worker of the current run. RunWorkerCompleted sets it back to Nothing, so the busy
    ''' guard of the next entry call passes.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker
    Private i_IsVerifySelectedOnly As Boolean
    ''' <summary>
    ''' Set at each start and read only during completion, to make PCD visible again.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    ''' <summary>
    ''' The AppCursor resource acts only as a flag: when it is found, the wait cursor is set at
    ''' start and the override is cleared at completion. The resource's own cursor is never applied.
    ''' </summary>
    Private i_Cursor As Cursor
    Private _CadAccessViewModel As CadAccessViewModel
    Private _StatusBarView As ClsStatusBarPresenter

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Entry point for matching the current ESF command with CAD. Each call creates a new worker
    ''' and wires fresh handlers; a call while a run is still busy returns at once. Setup errors
    ''' are shown in a message box and are not rethrown, so callers never see an exception.
    ''' </summary>
    Public Sub MatchESFWithCAD_FromBackgroundWorker(_CadAccessViewModel As CadAccessViewModel, Optional ByVal IsVerifySelectedOnly As Boolean = False)
        Try
            If i_AsyncWorker IsNot Nothing AndAlso i_AsyncWorker.IsBusy Then Return
            i_AsyncWorker = New BackgroundWorker

            i_Cursor = TryCast(Application.Current.TryFindResource("AppCursor"), Cursor)

            ' The parameter shadows the module field of the same name, so this assigns through the
            ' property into the field that DoWork reads later.
            CadAccessViewModel = _CadAccessViewModel

            i_PCD = TryCast(Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
            ' Throwing here skips handler wiring and the start, and leaves an idle worker in
            ' i_AsyncWorker, so a later call is not blocked by the busy guard.
            If (i_PCD Is Nothing) Then Throw New Exception("PCD is nothing")

            ' The stored presenter is replaced only when the resource is found; otherwise the one
            ' from an earlier call is kept.
            Dim statusBar = TryCast(Application.Current.TryFindResource("AppStatusBar"), ClsStatusBarPresenter)

            If (statusBar IsNot Nothing) Then
                StatusBarView = statusBar
            End If

            ' Handlers go onto the freshly created worker, so no instance ever gets a handler
            ' attached twice.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
            AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork

            i_AsyncWorker.WorkerReportsProgress = True
            If i_AsyncWorker.IsBusy Then
                'cancel if bgw is already running
                i_AsyncWorker.CancelAsync()
            Else
                If i_Cursor IsNot Nothing Then
                    ' OverrideCursor applies to the whole application until RunWorkerCompleted
                    ' resets it to Nothing.
                    Mouse.OverrideCursor = Cursors.Wait
                End If

                ' DoWork runs on a thread pool thread. RunWorkerCompleted is raised on the
                ' synchronization context captured here, which is the WPF dispatcher when this is
                ' called from the UI thread.
                i_AsyncWorker.RunWorkerAsync()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "MatchESFWithCAD_FromBackgroundWorker - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Properties"

    Public Property CadAccessViewModel() As CadAccessViewModel
        Get
            Return _CadAccessViewModel
        End Get
        Set(ByVal value As CadAccessViewModel)
            _CadAccessViewModel = value
        End Set
    End Property

    ''' <summary>
    ''' Looked up anew on every access and Nothing when the resource is absent, which is why the
    ''' completion handler checks it before use.
    ''' </summary>
    Public ReadOnly Property Localize As CSVConverterView.ViewModel.LocalizeCSV
        Get
            Dim loc = TryCast(Application.Current.TryFindResource("AppLocalize"), CSVConverterView.ViewModel.LocalizeCSV)
            Return loc
        End Get
    End Property

    Public Property StatusBarView() As ClsStatusBarPresenter
        Get
            Return _StatusBarView
        End Get
        Set(value As ClsStatusBarPresenter)
            _StatusBarView = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Every exception is caught and shown here, so the worker always finishes without an error and
    ''' RunWorkerCompleted takes its success branch.
    ''' </summary>
    Private Sub bwAsync_DoWork(sender As Object, e As DoWorkEventArgs)
        Try

            ' Runs before any validation, so even a run that fails below starts from a reset
            ' contour list and no runout view.
            CadAccessViewModel.Command_ResetContourPointsList.Execute("parameter")
            CadAccessViewModel.RunoutPointsCollectionView = Nothing

            ' The part program is fetched only when the view model has none; an existing PP is
            ' reused on later runs.
            If CadAccessViewModel.PP Is Nothing Then
                Dim pcd = TryCast(Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                If pcd Is Nothing Then Throw New Exception("PCD is nothing")

                CadAccessViewModel.PP = pcd.ActivePartProgram
                If CadAccessViewModel.PP Is Nothing Then Throw New Exception("PP is nothing")
            End If

            'Check if the command is of a ESF and populate the fields
            Dim _cmds As PCDLRN.Commands = CadAccessViewModel.PP.Commands
            Dim _cmdESF As PCDLRN.Command = Nothing
            If _cmdESF Is Nothing Then
                _cmdESF = _cmds.CurrentCommand
            End If
            If (_cmdESF Is Nothing) Then Throw New Exception("cmd is nothing")

            ' Any VWMP value starting with "VW" passes this check; the Select below narrows it
            ' further. For example "VWBA" is handled, while another "VW" value reaches Case Else.
            ' A Nothing value makes StartsWith throw, which ends in the message box.
            CadAccessViewModel.VWMPType = CType(_cmdESF.GetToolkitData("VWMP"), String)
            If CadAccessViewModel.VWMPType.StartsWith("VW") Then
                CadAccessViewModel.cmdESF = _cmdESF
            Else
                Throw New Exception("Current command is not of a ESF")
            End If

            Dim _R1RunoutPoint As CADPointView = Nothing
            Dim _R2RunoutPoint As CADPointView = Nothing
            Dim _contourPoints As New List(Of CADPointView)
            Select Case CadAccessViewModel.VWMPType

                ' Single-point type: the point feature read from the command becomes the only
                ' contour point, and hits are computed directly instead of through a slice search.
                Case "VWAA"
                    Dim _VWPoint As New VW_Point
                    _VWPoint.Read_FromCommand_VWPointFeature(_cmdESF, Nothing)
                    Dim _cadPoint As New CADPointView(_VWPoint.Feature)
                    _contourPoints.Add(_cadPoint)
                    Dim contourPoints = New ObservableCollection(Of CADPointView)(_contourPoints)
                    ' The default view of an ObservableCollection in WPF is a ListCollectionView,
                    ' so this TryCast yields a view that the next line can attach to.
                    CadAccessViewModel.ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(contourPoints), ListCollectionView)
                    AddHandler CadAccessViewModel.ContourPointsCollectionView.CurrentChanged, Sub(s, f) Return
                    CadAccessViewModel.Command_ComputeHits.Execute("parameter")

                ' Slice-based types: read the contour point from the command, define a slice from
                ' the R1 runout point, add the runout points, then the internal feature points.
                Case "VWBA",
                     "VWBD",
                     "VWBK",
                     "VWBF",
                     "VWBH",
                     "VWBM",
                     "VWBN",
                     "VWBP"

                    CadAccessViewModel.VWContourPoint = New VWContourPoint(CadAccessViewModel.VWMPType, Nothing)
                    CadAccessViewModel.VWContourPoint.Read_VWContourPoint_FromCommand(_cmdESF, False)

                    ' The slice plane takes its origin and normal from the R1 runout point's
                    ' position and plane vector.
                    CadAccessViewModel.CADSliceView = New CadSliceView("SliceCADPoint", CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.X,
                                                      CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.Y,
                                                      CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.Z,
                                                      CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.I,
                                                      CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.J,
                                                      CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.K,
                                                      _cmdESF)

                    If CadAccessViewModel.VWContourPoint.R1RunoutPoint IsNot Nothing Then
                        CadAccessViewModel.CADSliceView.R1 = New RunoutView
                        _R1RunoutPoint = New CADPointView("R1RunoutPoint", CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.X,
                                                  CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.Y,
                                                  CadAccessViewModel.VWContourPoint.R1RunoutPoint.Point.Z,
                                                  CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.I,
                                                  CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.J,
                                                  CadAccessViewModel.VWContourPoint.R1RunoutPoint.PlaneVector.K,
                                                  _cmdESF)
                        ' The SLICECUT_POINT status sets the runout points apart from the internal
                        ' contour points added further down.
                        _R1RunoutPoint.Status = ENUM_POINTSTATUS.SLICECUT_POINT
                        ' List order is R1, then R2, then the internal points, and the collection
                        ' view keeps that order.
                        _contourPoints.Add(_R1RunoutPoint)
                        CadAccessViewModel.CADSliceView.R1.RunoutPointFromFeatureView = New RunoutPointView(CadAccessViewModel.VWContourPoint.R1RunoutPoint, CadAccessViewModel.cmdESF, _R1RunoutPoint)

                    End If

                    ' Only these five types get a second runout point; VWBK, VWBF and VWBH end
                    ' with R1 alone.
                    Select Case CadAccessViewModel.VWMPType
                        Case "VWBA",
                             "VWBD",
                             "VWBM",
                             "VWBN",
                             "VWBP"
                            If CadAccessViewModel.VWContourPoint.R2RunoutPoint IsNot Nothing Then
                                CadAccessViewModel.CADSliceView.R2 = New RunoutView
                                _R2RunoutPoint = New CADPointView("R2RunoutPoint", CadAccessViewModel.VWContourPoint.R2RunoutPoint.Point.X,
                                                          CadAccessViewModel.VWContourPoint.R2RunoutPoint.Point.Y,
                                                          CadAccessViewModel.VWContourPoint.R2RunoutPoint.Point.Z,
                                                          CadAccessViewModel.VWContourPoint.R2RunoutPoint.PlaneVector.I,
                                                          CadAccessViewModel.VWContourPoint.R2RunoutPoint.PlaneVector.J,
                                                          CadAccessViewModel.VWContourPoint.R2RunoutPoint.PlaneVector.K,
                                                          _cmdESF)
                                _R2RunoutPoint.Status = ENUM_POINTSTATUS.SLICECUT_POINT
                                _contourPoints.Add(_R2RunoutPoint)
                                CadAccessViewModel.CADSliceView.R2.RunoutPointFromFeatureView = New RunoutPointView(CadAccessViewModel.VWContourPoint.R2RunoutPoint, CadAccessViewModel.cmdESF, _R2RunoutPoint)

                            End If
                    End Select

                    CadAccessViewModel.InternalContourPointsView = CadAccessViewModel.VWContourPoint.InternalPointsView
                    For Each _point In CadAccessViewModel.InternalContourPointsView
                        Dim _cl = TryCast(_point, ClsVWFeature)
                        ' Entries that are not ClsVWFeature, and features flagged Skip, are left
                        ' out, so the list can hold just the runout points.
                        If _cl Is Nothing Then Continue For
                        If _cl.Skip Then Continue For

                        Dim _vwCadPoint As New CADPointView(_cl)
                        _contourPoints.Add(_vwCadPoint)
                    Next

                    Dim contourPointsList = New ObservableCollection(Of CADPointView)(_contourPoints)
                    CadAccessViewModel.ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(contourPointsList), ListCollectionView)
                    AddHandler CadAccessViewModel.ContourPointsCollectionView.CurrentChanged, Sub(s, f) Return
                    ' The slice search receives the slice view built above, whose R1 and R2 carry
                    ' the runout point views linked to the contour points.
                    CadAccessViewModel.Command_FindCADSlicePointOnCAD.Execute(CadAccessViewModel.CADSliceView)

                Case Else
                    Throw New Exception("Selected ESF is not supported : " & CadAccessViewModel.VWMPType)
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_MatchESFWithCAD - bwAsync_DoWork()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' On an error the handler returns early, but the Finally block still clears the worker, shows
    ''' PCD and resets the status bar and cursor. A cancelled run leaves the activity text
    ''' unchanged, and a successful run sets it to Ready.
    ''' </summary>
    Private Sub bwAsync_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try
            If e.Error IsNot Nothing Then
                MessageBox.Show(e.Error.Message)
                Return
            ElseIf e.Cancelled Then
            Else
                If Localize IsNot Nothing AndAlso Localize.Activity IsNot Nothing AndAlso StatusBarView IsNot Nothing Then
                    StatusBarView.Hauptaktivität.Text = Localize.Activity.Ready
                End If
            End If

            i_AsyncWorker = Nothing

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_MatchESFWithCAD - bwAsync_RunWorkerCompleted()", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Repeats the reset done inside Try so it also happens after an exception or the early
            ' return.
            i_AsyncWorker = Nothing

            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If

            If StatusBarView IsNot Nothing Then
                StatusBarView.Progress.Text = String.Empty
                StatusBarView.ProgressBar.Visibility = Visibility.Hidden
            End If

            If i_Cursor IsNot Nothing Then
                Mouse.OverrideCursor = Nothing
            End If
        End Try
    End Sub

    Private Sub bwAsync_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Try
            ' A user state of another type throws an InvalidCastException, which is shown in the
            ' message box.
            Dim x = DirectCast(e.UserState, ClsStatusBarInfo)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Module_MatchESFWithCAD - bwAsync_ProgressChanged()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Module
