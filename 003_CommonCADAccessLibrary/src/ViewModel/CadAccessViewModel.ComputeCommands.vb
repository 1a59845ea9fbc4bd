' Locates the runout points R1 and R2 of the current slice on the CAD model, turns them and every
' contour point's computed hit into one list of CAD points, and exposes these and other operations
' as lazily created WPF commands. Command_FindCADSlicePointOnCAD first tries to take each runout
' point where it is pierced at the feature location and falls back to a search on the CAD. It
' stores the result and its status on CADSliceView and then runs Command_ComputeHits itself.
' Command_ComputeHits reads R1 and R2 back from CADSliceView, runs each contour point's own
' ComputeHit command and tracks the largest distance to the feature. From that distance and any
' errors it sets CadPointsListCollectionView, MaxDistanceESFToCAD, UpdateStatus and
' UpdateButtonVisibility. The other commands only forward to view model methods, so CADSliceView,
' UpdateStatus and CursorView are the state that the commands here share.
Option Strict On
Option Explicit On
Option Infer Off


Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Data
Imports System.Windows
Imports System.Collections.ObjectModel
Imports System.Windows.Threading

Imports Common.PCDConnect
Imports Common.BasisKlassen.RelayCommand
Imports Common.ProcessINSFile
Imports Common.Localization
Imports Common.WPFCustomControlLib.HelperClasses
Imports Common.Math.WAI
Imports Common.Presentation.Core.Helper
Imports Common.CADAccessLibrary.Enumerations

Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged
#Region "private Fields"
        ''' <summary>
        ''' Backing fields for the command properties below. Each stays Nothing until its property
        ''' is first read, and from then on holds the one RelayCommand instance that every binding
        ''' and every direct Execute call in this file uses.
        ''' </summary>
        Private _Command_FindCADSlicePointOnCAD As RelayCommand
        Private _Command_ResetCADPointList As RelayCommand
        Private _Command_ResetContourPointsList As RelayCommand
        Private _Command_ResetCADPointsListForAllFeaturePoints As RelayCommand
        Private _Command_ComputeHits As RelayCommand
        Private _Command_UpdateFeature As RelayCommand
        Private _Command_PreviewMouseRightButtonDown As RelayCommand
        Private _Command_ComputeDistance As RelayCommand
        Private _Command_ComputeDistanceToPointOnLine As RelayCommand
        Private _Command_ComputeFinalMoves As RelayCommand
        Private _Command_WriteCountourPointHits As RelayCommand
        Private _Command_DeleteCommands As RelayCommand
        Private _Command_ProcessSelectedCADOperation As RelayCommand
        Private _Command_CADProjectPoint As RelayCommand
        Private _Command_IntersectCADWithLine As RelayCommand
        Private _Command_CADIntersectLine As RelayCommand

#End Region

#Region "Command properties"

        ''' <summary>
        ''' Holt das Kommando CommandFindCADSlicePointOnCAD.
        ''' </summary>
        Public ReadOnly Property Command_FindCADSlicePointOnCAD As RelayCommand
            Get
                ' The command is created on the first get and cached. Its CanExecute always
                ' returns True, so it can be run whenever it is bound or invoked, and
                ' Command_ComputeHits is triggered at the end of its action.
                If _Command_FindCADSlicePointOnCAD Is Nothing Then
                    _Command_FindCADSlicePointOnCAD = New RelayCommand(Sub(obj)
                                                                           Try
                                                                               ' Holds the R1 candidate that is finally accepted.
                                                                               ' It stays Nothing until a search succeeds, and the
                                                                               ' Nothing check further down depends on that.
                                                                               Dim oRunoutPointR1 As ProcessINSFile.ProcessINSFile.oRunoutPoint = Nothing
                                                                               ' The R1 runout point and its CAD point view are
                                                                               ' read from the feature view of R1. If R1 or its
                                                                               ' RunoutPointFromFeatureView is not set, the
                                                                               ' exception is caught below and shown as a warning.
                                                                               Dim oRunoutPointR1FromCAD As ProcessINSFile.ProcessINSFile.oRunoutPoint = Me.CADSliceView.R1.RunoutPointFromFeatureView.RunoutPoint
                                                                               Dim oCADPointView As CADPointView = Me.CADSliceView.R1.RunoutPointFromFeatureView.CADPointView
                                                                               ' The status starts as UNKNOWN and is replaced by
                                                                               ' IS_FOUND_ON_CAD or IS_PIERCED_AT_FEATURE_LOCATION
                                                                               ' once a search path has been chosen.
                                                                               Dim oStatus As ENUM_STATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.UNKNOWN

                                                                               ' Only the listed VWMPType values are handled. Any
                                                                               ' other value throws, the Catch shows its message,
                                                                               ' and nothing on CADSliceView is changed.
                                                                               Select Case Me.VWMPType
                                                                                   Case "VWBK", "VWBH", "VWBD", "VWBA", "VWBM", "VWBN", "VWBF", "VWBP"
                                                                                       ' First attempt: the point pierced at the feature
                                                                                       ' location. When it returns Nothing, the CAD search
                                                                                       ' further down is used instead.
                                                                                       oRunoutPointR1 = Me.FindRunoutpointAtFeatureLocation(oRunoutPointR1FromCAD, Me.CADSliceView, False)

                                                                                       If Not oRunoutPointR1 Is Nothing Then
                                                                                           ' The pierced point is checked against DP1 and DP2
                                                                                           ' of VWContourPoint, which both have to be available
                                                                                           ' at this point.
                                                                                           Dim PointR As Common.Math.WAI.Point = oRunoutPointR1.Point
                                                                                           Dim p1 As Common.Math.WAI.Point = Me.VWContourPoint.DP1.ACTL.Point
                                                                                           Dim p2 As Common.Math.WAI.Point = Me.VWContourPoint.DP2.ACTL.Point

                                                                                           ' v runs from p1 to the pierced point and vp1p2 runs
                                                                                           ' from p2 to p1. Both are needed to decide which
                                                                                           ' side of the DP1/DP2 direction the pierced point
                                                                                           ' lies on.
                                                                                           Dim v As Vektor3 = (PointR - p1).ToVector
                                                                                           Dim vp1p2 As Vektor3 = (p1 - p2).ToVector
                                                                                           Dim vP1P2Orthogonal As Vektor3

                                                                                           ' The vector built from vp1p2 and v is compared by
                                                                                           ' angle with v in the next step. The order of the
                                                                                           ' two arguments is significant for the result.
                                                                                           vP1P2Orthogonal = Structures.Vektor3.GetOrthoganalProjectedVector(vp1p2, v)

                                                                                           ' The angle is rounded to a whole number by CInt
                                                                                           ' before it is matched, so for example 0.4 counts as
                                                                                           ' 0 and 179.6 counts as 180. At 0 the pierced point
                                                                                           ' is discarded and the CAD search takes over. At
                                                                                           ' 180, or at any other angle, the pierced point is
                                                                                           ' kept.
                                                                                           Select Case CInt(Structures.Vektor3.WinkelZwischen(vP1P2Orthogonal, v))
                                                                                               Case 0
                                                                                                   oRunoutPointR1 = Nothing
                                                                                               Case 180

                                                                                           End Select

                                                                                       End If

                                                                                       ' A point that was discarded or not found is
                                                                                       ' searched for on the CAD, starting from R1's
                                                                                       ' feature point and its CAD point view. The status
                                                                                       ' records which of the two paths produced the point.
                                                                                       If oRunoutPointR1 Is Nothing Then
                                                                                           oRunoutPointR1 = Me.FindRunoutPointOnCADModifiedRefactored(oRunoutPointR1FromCAD, oCADPointView)
                                                                                           oStatus = ENUM_STATUS_RUNOUTPOINT.IS_FOUND_ON_CAD
                                                                                       Else
                                                                                           oStatus = ENUM_STATUS_RUNOUTPOINT.IS_PIERCED_AT_FEATURE_LOCATION
                                                                                       End If

                                                                                       If Not oRunoutPointR1 Is Nothing Then
                                                                                           ' The accepted R1 is wrapped in a new
                                                                                           ' RunoutPointView with cmdESF. This replaces any
                                                                                           ' earlier CAD view of R1, and the X/Y/Z and I/J/K
                                                                                           ' values read next are taken from it.
                                                                                           Me.CADSliceView.R1.RunoutPointFromCADView = New RunoutPointView(oRunoutPointR1, cmdESF, Nothing)
                                                                                           ' The slice point writes R1's CAD point (XYZ file, vector point, update).
                                                                                           Me.CADSliceView.XFromCAD = Me.CADSliceView.R1.XFromCAD
                                                                                           ' These copies make the slice's own CAD coordinates
                                                                                           ' and vector follow R1, so the values of R1 and of
                                                                                           ' the slice always match after this command has run.
                                                                                           Me.CADSliceView.YFromCAD = Me.CADSliceView.R1.YFromCAD
                                                                                           Me.CADSliceView.ZFromCAD = Me.CADSliceView.R1.ZFromCAD
                                                                                           Me.CADSliceView.IFromCAD = Me.CADSliceView.R1.IFromCAD
                                                                                           Me.CADSliceView.JFromCAD = Me.CADSliceView.R1.JFromCAD
                                                                                           Me.CADSliceView.KFromCAD = Me.CADSliceView.R1.KFromCAD
                                                                                           ' The status is stored both on the R1 view and on
                                                                                           ' the view model, so each of the two carries the
                                                                                           ' same result.
                                                                                           Me.CADSliceView.R1.RunoutPointStatus = oStatus
                                                                                           Me.R1RunoutPointStatus = oStatus
                                                                                       End If
                                                                                   Case Else
                                                                                       Throw New Exception("Not yet supported: " & Me.VWMPType)
                                                                               End Select

                                                                               ' When R1 could not be found by either path, the
                                                                               ' slice is marked MISSING_R1RUNOUTPOINT and the
                                                                               ' update status MISSING_RUNOUTPOINT_R1. The command
                                                                               ' then returns without looking for R2 and without
                                                                               ' computing hits.
                                                                               If oRunoutPointR1 Is Nothing AndAlso oRunoutPointR1 Is Nothing Then
                                                                                   Me.CADSliceView.Status = ENUM_POINTSTATUS.MISSING_R1RUNOUTPOINT
                                                                                   Me.UpdateStatus = ENUM_UPDATE_STATUS.MISSING_RUNOUTPOINT_R1

                                                                                   Return
                                                                               End If

                                                                               ' Second step, R2. VWBK, VWBH and VWBF use R1 alone.
                                                                               ' The other types handled above also need R2. Types
                                                                               ' outside the first list never get here, because the
                                                                               ' first Select throws for them.
                                                                               Select Case Me.VWMPType
                                                                                   Case "VWBK", "VWBH", "VWBF"
                                                                                       'Do nothing at beveled holes
                                                                                   Case "VWBD", "VWBA", "VWBM", "VWBN", "VWBP"
                                                                                       ' R2 is searched for with the CAD point view and the
                                                                                       ' runout point from R2's own feature view.
                                                                                       Dim oCADSliceViewR1 As CADPointView = Me.CADSliceView.R2.RunoutPointFromFeatureView.CADPointView
                                                                                       Dim oRunoutPointR2 As ProcessINSFile.ProcessINSFile.oRunoutPoint = Me.CADSliceView.R2.RunoutPointFromFeatureView.RunoutPoint
                                                                                       Dim oRunoutpointR2FromCAD As ProcessINSFile.ProcessINSFile.oRunoutPoint = oRunoutPointR2
                                                                                       ' R1's delta, which is the offset between its CAD
                                                                                       ' point and its feature point, is subtracted from
                                                                                       ' the R2 point that is used as the start of the CAD
                                                                                       ' search. For example, with an R1 delta of (0.1, 0,
                                                                                       ' 0) the search starts 0.1 lower in X.
                                                                                       oRunoutpointR2FromCAD.Point -= Me.CADSliceView.R1.RunoutPointDeltaView.Point

                                                                                       ' As with R1, the point pierced at the feature
                                                                                       ' location is tried first. Unlike R1, no angle check
                                                                                       ' against DP1/DP2 is made here.
                                                                                       oRunoutPointR2 = Me.FindRunoutpointAtFeatureLocation(oRunoutPointR2, Me.CADSliceView, False)

                                                                                       If oRunoutPointR2 Is Nothing Then
                                                                                           oRunoutPointR2 = Me.FindRunoutPointOnCADModifiedRefactored(oRunoutpointR2FromCAD, oCADSliceViewR1)
                                                                                           oStatus = ENUM_STATUS_RUNOUTPOINT.IS_FOUND_ON_CAD
                                                                                       Else
                                                                                           oStatus = ENUM_STATUS_RUNOUTPOINT.IS_PIERCED_AT_FEATURE_LOCATION
                                                                                       End If

                                                                                       ' A found R2 is stored with its status, in the same
                                                                                       ' way as R1. Without an R2, the slice is marked
                                                                                       ' MISSING_R2RUNOUTPOINT and the command returns
                                                                                       ' before computing hits, while the R1 values written
                                                                                       ' above stay in place.
                                                                                       If Not oRunoutPointR2 Is Nothing Then
                                                                                           Me.CADSliceView.R2.RunoutPointFromCADView = New RunoutPointView(oRunoutPointR2, cmdESF, Nothing)
                                                                                           Me.CADSliceView.R2.RunoutPointStatus = oStatus
                                                                                           Me.R2RunoutPointStatus = oStatus
                                                                                       Else
                                                                                           Me.CADSliceView.Status = ENUM_POINTSTATUS.MISSING_R2RUNOUTPOINT
                                                                                           Me.UpdateStatus = ENUM_UPDATE_STATUS.MISSING_RUNOUTPOINT_R2

                                                                                           Return
                                                                                       End If
                                                                                   Case Else
                                                                               End Select

                                                                               ' Hits are computed only after the runout points
                                                                               ' that are needed have been stored.
                                                                               ' Command_ComputeHits reads them back from
                                                                               ' CADSliceView, so running it earlier would produce
                                                                               ' the list from stale points.
                                                                               Me.Command_ComputeHits.Execute(Me.CADSliceView)

                                                                           Catch ex As Exception
                                                                               ' Any failure in the steps above ends up here.
                                                                               ' Values that were already written to CADSliceView
                                                                               ' before the exception remain set.
                                                                               System.Windows.MessageBox.Show(ex.Message, "CADAccessViewModel - Command_FindCADSlicePointOnCAD()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                           End Try
                                                                       End Sub,
                                                                       Function() True)
                End If

                Return _Command_FindCADSlicePointOnCAD
            End Get
        End Property

        ''' <summary>
        ''' This command resets the CADPointspresenter
        ''' </summary>
        Public ReadOnly Property Command_ResetCADPointList As RelayCommand
            Get
                ' This command always executes, and it ignores its parameter.
                If _Command_ResetCADPointList Is Nothing Then
                    _Command_ResetCADPointList = New RelayCommand(Sub(x) Me.ResetCADPointList(),
                                                        Function(y) True)
                End If

                Return _Command_ResetCADPointList
            End Get
        End Property
        ''' <summary>
        ''' This command resets the the ContourPointsPresenter list at contourpoints
        ''' </summary>
        Public ReadOnly Property Command_ResetContourPointsList As RelayCommand
            Get
                If _Command_ResetContourPointsList Is Nothing Then
                    _Command_ResetContourPointsList = New RelayCommand(Sub(x) Me.ResetContourPointsList(),
                                                                              Function(y) True)
                End If

                Return _Command_ResetContourPointsList
            End Get
        End Property
        ''' <summary>
        ''' This command resets the the ContourPointsPresenter list at contourpoints
        ''' </summary>
        Public ReadOnly Property Command_ResetCADPointsListForAllFeaturePoints As RelayCommand
            Get
                If _Command_ResetCADPointsListForAllFeaturePoints Is Nothing Then
                    ' The title above describes the contour points list, but this command calls
                    ' ResetCADPointsListForAllFeaturePoints.
                    _Command_ResetCADPointsListForAllFeaturePoints = New RelayCommand(Sub(x) Me.ResetCADPointsListForAllFeaturePoints(),
                                                                              Function(y) True)

                End If

                Return _Command_ResetCADPointsListForAllFeaturePoints
            End Get
        End Property
        ''' <summary>
        ''' Holt das Kommando Compute_Hits - This command to the crucial compuatation
        ''' </summary>
        Public ReadOnly Property Command_ComputeHits As RelayCommand
            Get
                If _Command_ComputeHits Is Nothing Then
                    _Command_ComputeHits = New RelayCommand(Sub(obj)
                                                                ' The caption for the warning box, made from the
                                                                ' class name and the command name.
                                                                Dim myHosstName As String = String.Format("{0} - {1}", Me.ConstClassName, "Command_ComputeHits")
                                                                ' The wait cursor stays on for the whole
                                                                ' computation. The Finally block below restores the
                                                                ' arrow on every exit path.
                                                                Me.CursorView = Cursors.Wait

                                                                Try

                                                                    ' The parameter is cast to CadSliceView and is only
                                                                    ' passed on to each contour point's ComputeHit. R1
                                                                    ' and R2 are always read from Me.CADSliceView, so a
                                                                    ' parameter that is Nothing or of another type does
                                                                    ' not stop them from being read.
                                                                    Dim oCADSliceView As CadSliceView = TryCast(obj, CadSliceView)
                                                                    ' The previous result list is cleared first. If an
                                                                    ' exception occurs before the list is rebuilt, the
                                                                    ' view is left at Nothing.
                                                                    Me.CadPointsListCollectionView = Nothing
                                                                    Dim HasErrors As Boolean = False

                                                                    Dim oCADPointViewList As New List(Of CADPointView)
                                                                    ' -999.0 is a starting value that any real distance
                                                                    ' replaces. If R1, R2 and every counted contour
                                                                    ' point are all missing, then -999 becomes the
                                                                    ' maximum, is rounded to -999.000 and is lower than
                                                                    ' any threshold.
                                                                    Dim MaxDistance As Double = -999.0

                                                                    If Not Me.CADSliceView Is Nothing Then
                                                                        ' R1 contributes only when its delta view exists.
                                                                        ' Its RunoutPointFromCADView must then be set as
                                                                        ' well, otherwise building the point below throws
                                                                        ' and the Catch reports the error.
                                                                        If Not Me.CADSliceView.R1 Is Nothing AndAlso Not Me.CADSliceView.R1.RunoutPointDeltaView Is Nothing Then
                                                                            ' The length of R1's delta is its distance from CAD
                                                                            ' to feature. For example, a delta of (0.03, 0.04,
                                                                            ' 0) gives 0.05, and that value becomes the maximum
                                                                            ' if it exceeds the one found so far.
                                                                            Dim MaxDistanceTmp As Double = Me.CADSliceView.R1.RunoutPointDeltaView.Point.Lenght
                                                                            If MaxDistanceTmp > MaxDistance Then
                                                                                MaxDistance = MaxDistanceTmp
                                                                            End If

                                                                            Dim oCADPointView1 As New CADPointView(Me.CADSliceView.R1.RunoutPointFromCADView.Name,
                                                                        Me.CADSliceView.R1.RunoutPointFromCADView.Point,
                                                                        Me.CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.Vector,
                                                                        Me.cmdESF)
                                                                            ' DesiredPoint tags the entry as R1, and dX, dY, dZ
                                                                            ' and DistanceToFeature copy the components and the
                                                                            ' length of its delta.
                                                                            oCADPointView1.DesiredPoint = "R1"
                                                                            oCADPointView1.dX = Me.CADSliceView.R1.RunoutPointDeltaView.Point.X
                                                                            oCADPointView1.dY = Me.CADSliceView.R1.RunoutPointDeltaView.Point.Y
                                                                            oCADPointView1.dZ = Me.CADSliceView.R1.RunoutPointDeltaView.Point.Z
                                                                            oCADPointView1.DistanceToFeature = Me.CADSliceView.R1.RunoutPointDeltaView.Point.Lenght
                                                                            oCADPointViewList.Add(oCADPointView1)
                                                                        End If

                                                                        ' R2 is handled in the same way as R1. For types
                                                                        ' that use R1 only, R2 or its delta may be unset,
                                                                        ' and then no R2 entry is added.
                                                                        If Not Me.CADSliceView.R2 Is Nothing AndAlso Not Me.CADSliceView.R2.RunoutPointDeltaView Is Nothing Then
                                                                            Dim MaxDistanceTmp As Double = Me.CADSliceView.R2.RunoutPointDeltaView.Point.Lenght
                                                                            If MaxDistanceTmp > MaxDistance Then
                                                                                MaxDistance = MaxDistanceTmp
                                                                            End If

                                                                            Dim oCADPointView2 As New CADPointView(Me.CADSliceView.R2.RunoutPointFromCADView.Name,
                                                                        Me.CADSliceView.R2.RunoutPointFromCADView.Point,
                                                                        Me.CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.Vector,
                                                                        Me.cmdESF)
                                                                            oCADPointView2.DesiredPoint = "R2"
                                                                            oCADPointView2.dX = Me.CADSliceView.R2.RunoutPointDeltaView.Point.X
                                                                            oCADPointView2.dY = Me.CADSliceView.R2.RunoutPointDeltaView.Point.Y
                                                                            oCADPointView2.dZ = Me.CADSliceView.R2.RunoutPointDeltaView.Point.Z
                                                                            oCADPointView2.DistanceToFeature = Me.CADSliceView.R2.RunoutPointDeltaView.Point.Lenght
                                                                            oCADPointViewList.Add(oCADPointView2)
                                                                        End If
                                                                    End If

                                                                    ' The contour points are copied into a List from the
                                                                    ' default view of ContourPointsCollectionView. Cast
                                                                    ' throws if an item in that view is not a
                                                                    ' CADPointView.
                                                                    Dim oContourPointsList As List(Of CADPointView) = CollectionViewSource.GetDefaultView(Me.ContourPointsCollectionView).Cast(Of CADPointView).ToList

                                                                    For Each oContourPoint As CADPointView In oContourPointsList
                                                                        ' Every contour point receives the same list
                                                                        ' instance, and this list grows during the loop, so
                                                                        ' each point's ComputeHit sees R1, R2 and the hits
                                                                        ' of all contour points before it.
                                                                        oContourPoint.ComputedCADPoinViewList = oCADPointViewList
                                                                        oContourPoint.Command_ComputeHit.Execute(oCADSliceView)

                                                                        ' A point left UNKNOWN or MISSING_R1RUNOUTPOINT
                                                                        ' marks the whole run as failed. Other statuses do
                                                                        ' not block the update.
                                                                        Select Case oContourPoint.Status
                                                                            Case ENUM_POINTSTATUS.UNKNOWN, ENUM_POINTSTATUS.MISSING_R1RUNOUTPOINT
                                                                                HasErrors = True
                                                                        End Select

                                                                        If Not oContourPoint.ComputedPointOnCAD Is Nothing Then
                                                                            oCADPointViewList.Add(oContourPoint.ComputedPointOnCAD)
                                                                            ' Points whose names contain _01 or _02 are still
                                                                            ' added to the list. Their distances are left out of
                                                                            ' the maximum, however, so that maximum covers R1,
                                                                            ' R2 and the remaining contour hits.
                                                                            If Not oContourPoint.Name.Contains("_01") AndAlso Not oContourPoint.Name.Contains("_02") Then 'Do not include PD1, PD2 and R1,R2. They contain no real intersection points with CAD
                                                                                If oContourPoint.ComputedPointOnCAD.DistanceToFeature > MaxDistance Then
                                                                                    MaxDistance = oContourPoint.ComputedPointOnCAD.DistanceToFeature
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Next

                                                                    ' The ObservableCollection is filled from the
                                                                    ' finished list, and the grouping view of the
                                                                    ' presenter is taken from its default WPF view,
                                                                    ' which is a ListCollectionView.
                                                                    Dim oObserverCADPointS As New ObservableCollection(Of CADPointView)(oCADPointViewList)
                                                                    Me.CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(oObserverCADPointS), ListCollectionView)

                                                                    If HasErrors = False Then
                                                                        Me.UpdateButtonVisibility = Visibility.Visible
                                                                        ' The maximum is rounded to three decimals through
                                                                        ' text, and the same current culture is used for
                                                                        ' formatting and for parsing. For example, 0.04567
                                                                        ' becomes "0.046" and then 0.046.
                                                                        MaxDistanceESFToCAD = CDbl(String.Format("{0:F3}", MaxDistance))
                                                                        ' Only a distance strictly greater than the
                                                                        ' configured limit is SHOULD_UPDATE. With a limit of
                                                                        ' 0.05, a distance of 0.05 gives CAN_UPDATE and
                                                                        ' 0.051 gives SHOULD_UPDATE.
                                                                        If MaxDistanceESFToCAD > CADSettingsView.MaxDistanceESFToCAD Then
                                                                            Me.UpdateStatus = ENUM_UPDATE_STATUS.SHOULD_UPDATE
                                                                        Else
                                                                            Me.UpdateStatus = ENUM_UPDATE_STATUS.CAN_UPDATE
                                                                        End If
                                                                    Else
                                                                        ' After errors, a status that is already specific,
                                                                        ' such as MISSING_RUNOUTPOINT_R1, is kept.
                                                                        ' CANNOT_UPDATE replaces only UNKNOWN, and the
                                                                        ' update button is hidden in both cases.
                                                                        If Me.UpdateStatus = ENUM_UPDATE_STATUS.UNKNOWN Then
                                                                            Me.UpdateStatus = ENUM_UPDATE_STATUS.CANNOT_UPDATE
                                                                        End If
                                                                        Me.UpdateButtonVisibility = Visibility.Collapsed
                                                                    End If
                                                                Catch ex As Exception
                                                                    ' The arrow cursor is restored before the warning
                                                                    ' box opens, so the dialog is not shown with the
                                                                    ' wait cursor. Finally sets the arrow once more.
                                                                    Me.CursorView = Cursors.Arrow
                                                                    System.Windows.MessageBox.Show(ex.Message, myHosstName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                Finally
                                                                    Me.CursorView = Cursors.Arrow
                                                                End Try
                                                            End Sub,
                                                            Function() True)
                End If

                Return _Command_ComputeHits
            End Get
        End Property
        ''' <summary>
        ''' Command to take the results and write it back to the archiv
        ''' </summary>
        Public ReadOnly Property Command_UpdateFeature As RelayCommand
            Get
                If _Command_UpdateFeature Is Nothing Then
                    ' Writing the results back is delegated entirely to ExecuteUpdateFeature. No
                    ' update status is checked here, so the button visibility set by
                    ' Command_ComputeHits is the only gate.
                    _Command_UpdateFeature = New RelayCommand(Sub(obj) Me.ExecuteUpdateFeature(),
                                                       Function(y) True)
                End If

                Return _Command_UpdateFeature
            End Get
        End Property
        ''' <summary>
        ''' Command to select th
        ''' </summary>
        Public ReadOnly Property Command_PreviewMouseRightButtonDown As RelayCommand
            Get
                ' This command is created on first use. It expects the group that was
                ' right-clicked as its parameter.
                If _Command_PreviewMouseRightButtonDown Is Nothing Then
                    _Command_PreviewMouseRightButtonDown = New RelayCommand(Sub(obj)
                                                                                Dim myHosstName As String = String.Format("{0} - {1}", Me.ConstClassName, "Command_PreviewMouseRightButtonDown")

                                                                                Try
                                                                                    ' A parameter that is not a CollectionViewGroup,
                                                                                    ' including Nothing, is ignored without a message.
                                                                                    Dim oCollectionViewGroup As CollectionViewGroup = TryCast(obj, CollectionViewGroup)

                                                                                    If oCollectionViewGroup Is Nothing Then
                                                                                        Return
                                                                                    End If
                                                                                    ' The clicked group becomes the presenter's selected
                                                                                    ' group, so later actions on the CAD points list
                                                                                    ' work with that group.
                                                                                    Me.CADPointsPresenter.SelectedCollectionViewGroup = oCollectionViewGroup

                                                                                Catch ex As Exception
                                                                                    System.Windows.MessageBox.Show(ex.Message, myHosstName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                End Try
                                                                            End Sub,
                                                       Function(y) True)
                End If

                Return _Command_PreviewMouseRightButtonDown
            End Get
        End Property
        ''' <summary>
        ''' Commando for calculate distance from CAD to ESF and vice versa
        ''' </summary>
        Public ReadOnly Property Command_ComputeDistance As RelayCommand
            Get
                ' All of the distance work is done by ExecuteComputeDistance. The command
                ' parameter is not used.
                If _Command_ComputeDistance Is Nothing Then
                    _Command_ComputeDistance = New RelayCommand(Sub(x)
                                                                    Me.ExecuteComputeDistance()
                                                                End Sub,
                                                       Function(y) True)
                End If

                Return _Command_ComputeDistance
            End Get
        End Property
        ''' <summary>
        ''' This command takes the distance from a contourpoint to the line besets by R1 and R2
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Command_ComputeDistanceToPointOnLine As RelayCommand
            Get
                ' ComputeDistanceToPointOnLine does the work, and the command parameter is
                ' ignored.
                If _Command_ComputeDistanceToPointOnLine Is Nothing Then
                    _Command_ComputeDistanceToPointOnLine = New RelayCommand(Sub(x)
                                                                                 Me.ComputeDistanceToPointOnLine()
                                                                             End Sub,
                                                       Function(y) True)
                End If

                Return _Command_ComputeDistanceToPointOnLine
            End Get
        End Property
        ''' <summary>
        ''' Holt oder setzt das Kommando Compute_FinalLastMove 
        ''' </summary>
        Public ReadOnly Property Command_ComputeFinalMoves As RelayCommand
            Get
                ' Unlike the other commands in this file, CanExecute is delegated to
                ' CanComputeFinalMoves, so a bound control is enabled only when that method
                ' returns True.
                If _Command_ComputeFinalMoves Is Nothing Then
                    _Command_ComputeFinalMoves = New RelayCommand(Sub(x) Me.ComputeFinalMoves(),
                                                       Function(y) Me.CanComputeFinalMoves())
                End If
                Return _Command_ComputeFinalMoves
            End Get
        End Property
        ''' <summary>
        ''' Schreibt Contourpoint informations
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Command_WriteCountourPointHits As RelayCommand
            Get
                If _Command_WriteCountourPointHits Is Nothing Then
                    ' The property is spelled Countour, while the method it calls is spelled
                    ' Contour. Bindings have to use the property name as it is spelled.
                    _Command_WriteCountourPointHits = New RelayCommand(Sub(x) Me.Command_WriteContourPointHits(),
                                                                       Function() True)
                End If

                Return _Command_WriteCountourPointHits
            End Get
        End Property
        ''' <summary>
        ''' Delete all commands for the current slice
        ''' </summary>
        Public ReadOnly Property Command_DeleteCommands As RelayCommand
            Get
                ' DeleteCommands is run with the parameter ignored, and CanExecute always returns
                ' True.
                If _Command_DeleteCommands Is Nothing Then
                    _Command_DeleteCommands = New RelayCommand(Sub(x)
                                                                   Me.DeleteCommands()
                                                               End Sub,
                                                               Function() True)
                End If

                Return _Command_DeleteCommands
            End Get
        End Property

        ''' <summary>
        ''' ProcessSelectedCADOperation is run with the parameter ignored, and this command can
        ''' always be executed.
        ''' </summary>
        Public ReadOnly Property Command_ProcessSelectedCADOperation As RelayCommand
            Get
                If _Command_ProcessSelectedCADOperation Is Nothing Then
                    _Command_ProcessSelectedCADOperation = New RelayCommand(Sub(obj)
                                                                                Me.ProcessSelectedCADOperation()
                                                                            End Sub,
                                                              Function() True)
                End If

                Return _Command_ProcessSelectedCADOperation
            End Get
        End Property

        ''' <summary>
        ''' CADProjectPoint is run with the parameter ignored, and this command can always be
        ''' executed.
        ''' </summary>
        Public ReadOnly Property Command_CADProjectPoint As RelayCommand
            Get
                If _Command_CADProjectPoint Is Nothing Then
                    _Command_CADProjectPoint = New RelayCommand(Sub(obj)
                                                                    Me.CADProjectPoint()
                                                                End Sub,
                                                                Function() True)
                End If

                Return _Command_CADProjectPoint
            End Get
        End Property

        ''' <summary>
        ''' Unlike Command_CADIntersectLine, this command passes its parameter on as the line to
        ''' intersect with the CAD.
        ''' </summary>
        Public ReadOnly Property Command_IntersectCADWithLine As RelayCommand
            Get
                If _Command_IntersectCADWithLine Is Nothing Then
                    _Command_IntersectCADWithLine = New RelayCommand(Sub(obj)
                                                                         ' TryCast passes Nothing when the parameter is not a
                                                                         ' Line, so CADIntersectLine receives Nothing
                                                                         ' rather than an exception being raised here.
                                                                         Me.CADIntersectLine(TryCast(obj, Line))
                                                                     End Sub,
                                                                     Function() True)
                End If

                Return _Command_IntersectCADWithLine
            End Get
        End Property

        ''' <summary>
        ''' The parameter is ignored here and Command_CADIntersectLine_Execute is called without a
        ''' line, which is the difference from Command_IntersectCADWithLine.
        ''' </summary>
        Public ReadOnly Property Command_CADIntersectLine As RelayCommand
            Get
                If _Command_CADIntersectLine Is Nothing Then
                    _Command_CADIntersectLine = New RelayCommand(Sub(obj) Me.Command_CADIntersectLine_Execute(),
                                                                           Function() True)
                End If
                Return _Command_CADIntersectLine
            End Get
        End Property

#End Region
    End Class
End Namespace
