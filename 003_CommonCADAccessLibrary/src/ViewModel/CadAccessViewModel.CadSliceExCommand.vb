' Adds to the view model a lazily created asynchronous command that cuts the current CAD model
' with a plane and loads the resulting polylines into the view model. The plane's point and
' direction come from whichever feature object CurrentPCDFeatureView holds, while the tolerance
' and other slice options come from the current OperationCADSliceExView. The user confirms all of
' these values in a message box first. After Cad.CADSliceEx returns, the points are counted with
' throttled progress messages, and the result is then wrapped and handed to the points presenter,
' a list collection view and a polyline view. Cursor and status bar are reset on both the success
' and the failure path.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.Model
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Math.WAI
Imports Common.PCDWrapper

Namespace ViewModel

  Partial Public Class CadAccessViewModel
    Implements INotifyPropertyChanged


#Region "Fields"

    ''' <summary>
    ''' Backing field for Command_CADSliceEx; it stays Nothing until the property is first read.
    ''' </summary>
    Private _Command_CADSliceEx As AsyncRelayCommand

#End Region ' Fields


#Region "Properties"

    Public ReadOnly Property Command_CADSliceEx As AsyncRelayCommand
      Get

        ' Creates the command once; every later read returns the same instance, whose delegates
        ' capture this view model.
        If Me._Command_CADSliceEx Is Nothing Then

          Me._Command_CADSliceEx = New AsyncRelayCommand(
                                        Async Function() As Task

                                          Dim mName As String = $"{ConstClassName} - {NameOf(Command_CADSliceEx)}"

                                          Try

                                            'Wenn schon da ist nun doch nur noch hier initialiseren -----------------------
                                            Me.Cad = Me.PP.CadModel
                                            ' This runs before the confirmation dialog, so even a
                                            ' cancelled run leaves Cad re-read from PP.CadModel,
                                            ' GetEmptyCadHandle called, and CadHandleView and
                                            ' CadPolyLinesOnSurfaceView cleared.
                                            Me.Cad.GetEmptyCadHandle()
                                            Me.CadHandleView = Nothing
                                            '-----------------------------------------------------------------------------------

                                            Dim pSM As Vektor3 = Nothing
                                            Dim pMP As Common.Math.WAI.Point = Nothing
                                            Me.CadPolyLinesOnSurfaceView = Nothing
                                            ' Nothing when the current view is of another type;
                                            ' the tolerance and option reads in the message text
                                            ' then throw, and the Catch below shows that error
                                            ' instead of slicing.
                                            Dim mCadSliceExView As OperationCADSliceExView = TryCast(Me.CurrentView, OperationCADSliceExView)

                                            Dim mPCDFeatureView As PCDFeatureView = Nothing

                                            ' The presenter branch takes its plane direction from
                                            ' CutVector and its point from the wrapped view's
                                            ' Center. If CurrentPCDFeatureView is neither type,
                                            ' pMP and pSM stay Nothing and the first pMP.X read
                                            ' throws into the Catch.
                                            If TypeOf Me.CurrentPCDFeatureView Is ClsPCDFeatureSetPresenter Then
                                              '----- of type ClsPCDFeatureSetPresenter
                                              Dim mClsPCDFeatureSetPresenter As ClsPCDFeatureSetPresenter = TryCast(Me.CurrentPCDFeatureView, ClsPCDFeatureSetPresenter)
                                              pSM = mClsPCDFeatureSetPresenter.CutVector
                                              pMP = mClsPCDFeatureSetPresenter.PCDFeatureView.Center
                                            ElseIf TypeOf Me.CurrentPCDFeatureView Is PCDFeatureView Then
                                              '----- of Type PCDFeatureView
                                              mPCDFeatureView = TryCast(Me.CurrentPCDFeatureView, PCDFeatureView)
                                              pSM = mPCDFeatureView.GetSectionCutVector
                                              pMP = mPCDFeatureView.Center
                                            End If

                                            ' Coordinates print with three decimals and direction
                                            ' components with six, each left-padded to 12
                                            ' characters; X = 12.5 shows as six spaces followed by
                                            ' 12.500, so the columns line up. Cancel skips all
                                            ' remaining work, and any other result proceeds.
                                            If MessageBox.Show($"X = {String.Format("{0:F3}", pMP.X).PadLeft(12)}" & vbCrLf &
                                                               $"Y = {String.Format("{0:F3}", pMP.Y).PadLeft(12)}" & vbCrLf &
                                                               $"Z = {String.Format("{0:F3}", pMP.Z).PadLeft(12)}" & vbCrLf & vbCrLf &
                                                               $"I = {String.Format("{0:F6}", pSM.I).PadLeft(12)}" & vbCrLf &
                                                               $"J = {String.Format("{0:F6}", pSM.J).PadLeft(12)}" & vbCrLf &
                                                               $"K = {String.Format("{0:F6}", pSM.K).PadLeft(12)}" & vbCrLf & vbCrLf &
                                                                "Tolerance = " & String.Format("{0:F3}", mCadSliceExView.CadSliceExTolerance) & vbCrLf &
                                                                "ProjectPoints = " & mCadSliceExView.ProjectPoints.ToString() & vbCrLf &
                                                                "SortPolylines = " & mCadSliceExView.SortPolylines.ToString & vbCrLf &
                                                                "CutoffDistance = " & String.Format("{0:F2}", mCadSliceExView.CutoffDistance) & vbCrLf &
                                                                "TessellationFactor = " & String.Format("{0:F3}", mCadSliceExView.TessellationFactor),
                                                                "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Warning) <> MessageBoxResult.Cancel Then

                                              '======================================================================

                                              Me.SwitchCursor(Cursors.Wait)
                                              ' Progress runs on a 0 to 100 scale. The counting
                                              ' loop fills it up to 50, the wrapping stage is
                                              ' shown at 50, and the final reset hides the bar.
                                              WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(New ClsStatusBarInfo With {
                                                                                                                                    .Message = "CADSliceEx läuft ...",
                                                                                                                                    .IsIndeterminate = False,
                                                                                                                                    .Visibility = Visibility.Visible,
                                                                                                                                    .ProgressbarOne = New ClsProgressbar With {
                                                                                                                                                                .Visibility = Visibility.Visible,
                                                                                                                                                                .IsIndeterminate = False,
                                                                                                                                                                .Maximum = 100,
                                                                                                                                                                .Value = 0
                                                                                                                                                              }
                                                                                                                                   }))
                                              ' Returns control to the dispatcher so the wait
                                              ' cursor and status message can be processed before
                                              ' the synchronous CAD call occupies this thread.
                                              Await Task.Yield()

                                              Trace.WriteLine($"{mName} : {DateHelper.GetFormattedTime}")
                                              ' Start time for the first trace measurement; it is
                                              ' reset after counting so that the second trace
                                              ' times only the wrapping.
                                              Dim mndt As Date = Now

                                              ' Arguments go in this order: plane point X, Y, Z,
                                              ' direction I, J, K, then the tolerance, the two
                                              ' flags, the cutoff distance and the tessellation
                                              ' factor, all read from the confirmed view.
                                              Dim mMyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface =
                                                  Me.Cad.CADSliceEx(pMP.X, pMP.Y, pMP.Z, pSM.I, pSM.J, pSM.K,
                                                                    mCadSliceExView.CadSliceExTolerance,
                                                                    mCadSliceExView.ProjectPoints, mCadSliceExView.SortPolylines, mCadSliceExView.CutoffDistance, mCadSliceExView.TessellationFactor)

                                              ' A Nothing result becomes an exception, so it goes
                                              ' through the same cursor and status reset as any
                                              ' other failure.
                                              If mMyCadPolyLinesOnSurface Is Nothing Then
                                                Throw New Exception("MyCadPolyLinesOnSurface Is Nothing")
                                              End If

                                              '------------------------------------------------------------------------------
                                              Dim mAnzahlPunkte As Integer = 0
                                              '----- der folgende code dient nur dazu, die Anzahl der zurück gegebenen Punkte zu zählen
                                              Dim MyCount As Integer = mMyCadPolyLinesOnSurface.Count
                                              ' TickCount is in milliseconds and is kept in a Long
                                              ' for the difference computed below.
                                              Dim lngStartTime As Long = Environment.TickCount
                                              Dim lngRunningTime As Long

                                              Dim i As Integer
                                              ' The loop reads items 1 to Count; with a Count of 0
                                              ' it is skipped and the point total stays 0.
                                              For i = 1 To MyCount
                                                Dim mCadPolyLineOnSurface As PCDLRN.CadPolyLineOnSurface = mMyCadPolyLinesOnSurface.Item(i)
                                                mAnzahlPunkte += mCadPolyLineOnSurface.CadPoints.Count
                                                lngRunningTime = Environment.TickCount
                                                ' A progress message is sent only when at least 100
                                                ' ms have passed since the last one, so a large
                                                ' result does not flood the status bar. A loop that
                                                ' finishes within 100 ms sends none.
                                                If Not (lngRunningTime - lngStartTime < 100) Then
                                                  lngStartTime = lngRunningTime
                                                  ' Maps the position into the range 0 to 50; for i =
                                                  ' 3 of 12, 3 / 12 * 50 = 12.5, which CInt rounds to
                                                  ' the even value 12.
                                                  Dim iPercent As Integer = CInt(i / MyCount * 50) '----- ergibt 0-50
                                                  WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(New ClsStatusBarInfo With {
                                                                               .Message = $"Zähle CAD-Punkte ... {i}/{MyCount}",
                                                                               .ProgressbarOne = New ClsProgressbar With {
                                                                                                            .Visibility = Visibility.Visible,
                                                                                                            .IsIndeterminate = False,
                                                                                                            .Maximum = 100,
                                                                                                            .Value = iPercent
                                                                                                          }
                                                                           }))
                                                  ' Lets the dispatcher render the new progress value
                                                  ' between items.
                                                  Await Task.Yield()
                                                End If
                                              Next
                                              '----- End of Cod

                                              Trace.WriteLine($"{mName} : Time it takes to return {mAnzahlPunkte} CAD ponts = {DateHelper.GetFormattedTimeSpan(mndt)}")
                                              mndt = Now

                                              ' Marks the counting stage as finished at 50 before
                                              ' the wrapper is built.
                                              WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(New ClsStatusBarInfo With {
                                                                               .Message = $"Verarbeite {mAnzahlPunkte} CAD-Punkte ...",
                                                                               .IsIndeterminate = False,
                                                                               .Visibility = Visibility.Visible,
                                                                               .ProgressbarOne = New ClsProgressbar With {
                                                                                                            .Visibility = Visibility.Visible,
                                                                                                            .IsIndeterminate = False,
                                                                                                            .Maximum = 100,
                                                                                                            .Value = 50
                                                                                                          }
                                                                           }))
                                              Await Task.Yield()
                                              ' Everything built below reads from this wrapper
                                              ' rather than from the raw CAD result, except the
                                              ' polyline view.
                                              Me.WCADPolyLinesOnSurface = New ClsWrapperCADPolyLinesOnSurface(mMyCadPolyLinesOnSurface, 1)

                                              ' Built on both paths, but its point view is used
                                              ' only on the non-test path.
                                              Me.CADPointsPresenter = New ClsCADPointsPresenter(Me.WCADPolyLinesOnSurface)
                                              ' On the test path the section is examined using the
                                              ' slice point, the edge and surface vectors of
                                              ' PCDFeatureView, its name and the direction flag.
                                              ' LCV_AllCADPoints is replaced only when that check
                                              ' returns True; otherwise it keeps its previous
                                              ' value.
                                              If Me.IsIGTest Then
                                                If Me.WCADPolyLinesOnSurface.ExamineSectionForPlungedHoles(pMP,
                                                                        Me.PCDFeatureView.EdgevectorView.Vector,
                                                                        Me.PCDFeatureView.SurfacevectorView.Vector,
                                                                        5, Me.PCDFeatureView.Name, Me.IsDefiniertInDurchzugsrichtung) Then
                                                  Me.LCV_AllCADPoints = Me.WCADPolyLinesOnSurface.LCV_AllCADPoints
                                                End If
                                              Else
                                                Me.LCV_AllCADPoints = Me.CADPointsPresenter.LCV_AllCADPoints
                                                ' Only the non-test path runs the distance
                                                ' computation, and it does so after the point view
                                                ' has been assigned.
                                                Me.Command_ComputeDistanceToPointOnLine.Execute(Nothing)
                                              End If

                                              Trace.WriteLine($"{mName} : Time it takes to wrap the {mAnzahlPunkte} CAD points = {DateHelper.GetFormattedTimeSpan(mndt)}")

                                              ' Copies the wrapper's polylines into a new list.
                                              ' For a list source WPF's default view is a
                                              ' ListCollectionView, so the TryCast returns the
                                              ' view rather than Nothing.
                                              Dim mnewMonitoredItems As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) =
                                              New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(Me.WCADPolyLinesOnSurface)
                                              Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(mnewMonitoredItems), ListCollectionView)


                                              ' Uses Me.PCDFeatureView and the raw result rather
                                              ' than the wrapper, so that property must be set
                                              ' even when the plane came from a
                                              ' ClsPCDFeatureSetPresenter, as on the test path
                                              ' above.
                                              Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(mMyCadPolyLinesOnSurface, Me.CADSettingsView, Me.PCDFeatureView.Cmd)

                                              Me.FirstCADCollection = Me.WCADPolyLinesOnSurface.EnumCadCollections

                                              Trace.WriteLine($"{mName} Done at : {DateHelper.GetFormattedTime()}")
                                              ' Hides the status bar and progress bar again; the
                                              ' cursor is restored right after.
                                              WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(New ClsStatusBarInfo With {
                                                                               .Message = "Ready",
                                                                               .IsIndeterminate = False,
                                                                               .Visibility = Visibility.Hidden,
                                                                               .Value = 0,
                                                                               .ProgressbarOne = New ClsProgressbar With {
                                                                                                .Visibility = Visibility.Hidden
                                                                                 }
                                                                           }))

                                              '======================================================================
                                              Me.SwitchCursor(Cursors.Arrow)

                                            End If
                                          Catch ex As Exception
                                            ' Mirrors the success path's reset, so a failure at
                                            ' any step leaves the arrow cursor and a hidden bar
                                            ' before the message is shown. The exception does not
                                            ' leave the command.
                                            Me.SwitchCursor(Cursors.Arrow)
                                            WeakReferenceMessenger.Default.Send(New UpdateStatusBarMessage(New ClsStatusBarInfo With {
                                                                               .Message = "Ready",
                                                                               .IsIndeterminate = False,
                                                                               .Visibility = Visibility.Hidden,
                                                                               .Value = 0,
                                                                               .ProgressbarOne = New ClsProgressbar With {
                                                                                                .Visibility = Visibility.Hidden
                                                                                 }
                                                                           }))
                                            MessageBox.Show(ex.Message, mName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                          End Try

                                        End Function,
                                        Function()
                                          ' CanExecute checks only that PP and
                                          ' CurrentPCDFeatureView are set; a CurrentView of the
                                          ' wrong type surfaces only when the command runs.
                                          Return Not (Me.PP Is Nothing OrElse Me.CurrentPCDFeatureView Is Nothing)
                                        End Function)

        End If

        Return Me._Command_CADSliceEx

      End Get

    End Property

#End Region ' Properties

  End Class

End Namespace
