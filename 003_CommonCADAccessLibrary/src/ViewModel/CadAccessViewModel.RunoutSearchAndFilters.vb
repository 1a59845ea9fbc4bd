' Finds the CAD runout point that belongs to a runout point taken from a feature, and offers
' filtering and grouping of a CAD point collection view. The search sends a linear hit pattern
' from the feature point along the edge vector in both directions. It turns the hits into boundary
' (tangent) points and then into runout point candidates, and picks one by how many candidates
' there are. Each stage's points are added as analysis section views to the caller's CAD point
' view and to bound collection views. All of it depends on shared view-model state (cmdESF,
' CADSliceView, MaxCadSearch, CADHits, SharedSettingsView and LCV_AllCADPoints).
' ApplyCombinedFilter installs a predicate and then regroups through ApplySelectedGroup, and both
' do nothing while LCV_AllCADPoints is Nothing.
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Models
Imports Common.CADAccessLibrary.Models.Points
Imports Common.CADAccessLibrary.ViewModel.CadSlice
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data

Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged

#Region "Constants and Fields"


#End Region


#Region "FindRunoutPointOnCADModified"

        ''' <summary>
        ''' Returns the chosen candidate's RunoutPoint, or Nothing when no candidate survives or an
        ''' exception is caught. Side effects happen on every successful run, even with no result:
        ''' section views are appended to the caller's AnalyzeCADSectionViewList, and
        ''' RunoutPointsCollectionView, CadPointObservableCollection and CadPointsListCollectionView
        ''' are replaced. UpdateStatus may be set to MORETHANONE_RUNOUTPOINT_1.
        ''' </summary>
        Private Function FindRunoutPointOnCADModifiedRefactored(_RunoutPointFromFeatureToAnalyze As oRunoutPoint, _RunoutFromFeatureCADPointView As CADPointView) As oRunoutPoint
            Dim _RunoutPoint As oRunoutPoint = Nothing
            Try

                ' The freshly created vectors are overwritten at once by the feature's edge and
                ' plane vectors. The edge vector sets the direction of the hit pattern below.
                Dim _Edge As New WAI.Vektor3
                _Edge = _RunoutPointFromFeatureToAnalyze.EdgeVector
                Dim _Plane As New WAI.Vektor3
                _Plane = _RunoutPointFromFeatureToAnalyze.PlaneVector

                Dim _CadModel As PCDLRN.CadModel
                ' Requires cmdESF and its active part program; a Nothing here surfaces as the
                ' caught exception and a warning box.
                _CadModel = cmdESF.Application.ActivePartProgram.CadModel

                ' A section cut plane exists only when R1 already has a CAD-derived runout point.
                ' While it stays Nothing, the in-plane test for candidates and the DistancePlane
                ' update at the end are skipped.
                Dim _SectionCutPlane As WAI.Plane = Nothing
                If CADSliceView.R1.RunoutPointFromCADView IsNot Nothing AndAlso CADSliceView.R1.RunoutPointFromCADView.RunoutPoint IsNot Nothing Then
                    _SectionCutPlane = CADSliceView.R1.RunoutPointFromCADView.RunoutPoint.SectionCutPlane
                End If

                ' Both lists are filled by the hit pattern calls. CadPoints receives the intersect
                ' points from both directions, and PopPointsCadView receives the other points the
                ' pattern produces.
                Dim CadPoints As New List(Of CADPointView)
                Dim PopPointsCadView = New List(Of CADPointView)
                ' The seed point sits at the feature location and uses the feature's surface
                ' vector as its direction; its Cmd later labels every section view.
                Dim _PredistPoint As New CADPointView("Point_",
                                                              _RunoutPointFromFeatureToAnalyze.Point.X,
                                                              _RunoutPointFromFeatureToAnalyze.Point.Y,
                                                              _RunoutPointFromFeatureToAnalyze.Point.Z,
                                                              _RunoutPointFromFeatureToAnalyze.SurfaceVector.I,
                                                              _RunoutPointFromFeatureToAnalyze.SurfaceVector.J,
                                                              _RunoutPointFromFeatureToAnalyze.SurfaceVector.K, cmdESF)
                ' Spacing shown in the section views, e.g. MaxCadSearch 5 and CADHits 20 give 2 *
                ' 5 / 20 = 0.5 across a total span of 10.
                Dim _Step As Double = 2 * MaxCadSearch / CADHits

                ' The measuring principle for the hit pattern comes from VWContourPoint.MP, while
                ' later branching uses MessprinzipReadFromCommand. Any value not listed throws, is
                ' caught below and makes the method return Nothing.
                Select Case VWContourPoint.MP
                    Case "VWBA", "VWBD", "VWBF", "VWBH", "VWBK", "VWBM", "VWBN", "VWBP"
                        ' Half of CADHits goes along +edge with names ending in "P", and the other
                        ' half along -edge with names ending in "M". Both calls append to the same
                        ' lists, so CadPoints covers the whole span around the feature point.
                        _PredistPoint.IntersectPointsOnCadLinearHitPattern(_PredistPoint.Name & "P", CADHits / 2, MaxCadSearch, _RunoutPointFromFeatureToAnalyze.Point, _PredistPoint.Vector, _Plane, _Edge, _CadModel, CadPoints, PopPointsCadView)
                        _PredistPoint.IntersectPointsOnCadLinearHitPattern(_PredistPoint.Name & "M", CADHits / 2, MaxCadSearch, _RunoutPointFromFeatureToAnalyze.Point, _PredistPoint.Vector, _Plane, -_Edge, _CadModel, CadPoints, PopPointsCadView)

                    Case Else
                        Throw New Exception("Not yet supported: " & VWContourPoint.MP)
                End Select


                Dim _RunoutPointViewList As New List(Of RunoutPointView)
                Dim _CADPointView As CADPointView = Nothing


                Dim _tangentCadPointOnFLN As New List(Of CADPointView)
                Dim _tangentCadPoint As CADPointView
                For Each cadPoint In CadPoints
                    ' Each intersect point is moved to its closest boundary, using the section cut
                    ' plane when one exists. Nothing results and duplicates already in the list
                    ' are dropped, so two hits that reach the same boundary point count once.
                    _tangentCadPoint = cadPoint.FindPointOnClosestBoundary(cmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, _SectionCutPlane)
                    If _tangentCadPoint IsNot Nothing AndAlso
                    Not _tangentCadPoint.IsPointAlreadyPresentInList(_tangentCadPointOnFLN) Then
                        _tangentCadPointOnFLN.Add(_tangentCadPoint)
                    End If
                Next

                ' May be Nothing. In that case every comparison with "VWBK" is False and the
                ' non-BK branches run.
                Dim _MessprinzipVW As String = MessprinzipReadFromCommand()

                ' - Tangent Point from Feature View
                Dim _CADPointIntersectViewList As New List(Of CADPointView)
                ' The tangent path is used when any boundary point was found. Without one, only
                ' VWBK gets candidates here, from the intersect points; other principles end with
                ' an empty list unless a later step fills it.
                If _tangentCadPointOnFLN.Count > 0 Then
                    For Each _tangentCadPoint In _tangentCadPointOnFLN
                        _tangentCadPoint.CadSliceViewFromESF = CADSliceView
                        Dim _RunoutPointView As RunoutPointView = Nothing
                        ' The BK variant is called with False and the general variant with True as
                        ' the fourth argument; both get the caller's section collection.
                        If _MessprinzipVW = "VWBK" Then
                            _RunoutPointView = _tangentCadPoint.GetRunoutPointForBKFromTangentPoint(cmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, False, _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection)
                        Else
                            _RunoutPointView = _tangentCadPoint.GetRunoutPointFromTangentPoint(cmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, True, _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection)
                        End If
                        ' check if the Runoutpoint is already in this list (Aufpassen: Es gibt Punkte, die zweimal vorkommen, dieser Code ist daher zu sperren.
                        If _RunoutPointView IsNot Nothing AndAlso
                       Not _RunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViewList) Then

                            'also check if the runoutPoint is in the same plane
                            If _SectionCutPlane IsNot Nothing Then
                                ' With a section cut plane present, a candidate is kept only if
                                ' its distance to the plane is below 1.0, e.g. 0.4 is kept and 1.2
                                ' is dropped.
                                If Common.Math.WAI.Structures.Point3.DistancePointPlane(_RunoutPointView.Point, _SectionCutPlane) < 1.0 Then
                                    _RunoutPointViewList.Add(_RunoutPointView)
                                End If
                            Else
                                _RunoutPointViewList.Add(_RunoutPointView)
                            End If
                        End If
                    Next
                Else
                    ' For VWBK each intersect point is turned into a candidate, and the intersect
                    ' points used are gathered in _CADPointIntersectViewList for the view below.
                    For Each _IntersectCadPoint In CadPoints
                        Dim _RunoutPointView As RunoutPointView = Nothing
                        If _MessprinzipVW = "VWBK" Then
                            _RunoutPointView = _IntersectCadPoint.GetRunoutPointForBKFromIntersectPoints(cmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, False, _CADPointIntersectViewList)
                        End If
                        If _RunoutPointView IsNot Nothing AndAlso
                       Not _RunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViewList) Then
                            _RunoutPointViewList.Add(_RunoutPointView)
                        End If
                    Next

                    ' Vielleicht sollte nicht ein view erzeugt werden, wenn der Punkt schon besteht aber auf einer anderen Ebene liegt
                    Dim _AnalyzeCADSectionViewIntersect = New AnalyzeCADSectionView("RunoutPointIntersectPoints",
                                                                               _CADPointIntersectViewList,
                                                                               _PredistPoint.Cmd, Double.NaN, Double.NaN)
                    ' After each Add the observable collection is rebuilt from the list and its
                    ' default view re-fetched, so bound controls show the new entry; the same
                    ' three-step pattern follows every Add below.
                    _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_AnalyzeCADSectionViewIntersect)
                    _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
                    _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)
                End If

                ' in case nothing could be found with the tangents, try to get it from the intersect points
                If _RunoutPointViewList.Count = 0 AndAlso _MessprinzipVW = "VWBK" Then
                    For Each cadPoint In CadPoints
                        Dim _RunoutPointView As RunoutPointView = Nothing
                        _RunoutPointView = cadPoint.GetRunoutPointForBKFromIntersectPoints(cmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, False, _CADPointIntersectViewList)
                        If _RunoutPointView IsNot Nothing AndAlso
                       Not _RunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViewList) Then
                            _RunoutPointViewList.Add(_RunoutPointView)
                        End If
                    Next

                End If

                ' Candidate count decides the selection. Zero leaves the result Nothing and one is
                ' taken as is. Two use the plane rule, and more use the edge-distance rule for
                ' VWBK and the plane rule otherwise. When the plane rule finds no match, the
                ' status is set instead.
                Select Case _RunoutPointViewList.Count
                    Case 0

                    Case 1
                        _RunoutPoint = _RunoutPointViewList(0).RunoutPoint
                        _CADPointView = _RunoutPointViewList(0).CADPointView

                    Case 2
                        Dim _RunoutPointView = FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze, _RunoutPointViewList)
                        If _RunoutPointView IsNot Nothing Then
                            _RunoutPoint = _RunoutPointView.RunoutPoint
                            _CADPointView = _RunoutPointView.CADPointView
                        Else
                            UpdateStatus = ENUM_UPDATE_STATUS.MORETHANONE_RUNOUTPOINT_1
                        End If
                    Case Else
                        If _MessprinzipVW = "VWBK" Then
                            ' You may use this, if closest to plane does not work very well
                            Dim _RunoutPointView = FindRunoutPointWithClosestDistanceToEdge(_RunoutPointViewList)
                            If _RunoutPointView IsNot Nothing Then
                                _RunoutPoint = _RunoutPointView.RunoutPoint
                                _CADPointView = _RunoutPointView.CADPointView
                            End If

                        Else
                            Dim _RunoutPointView = FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze, _RunoutPointViewList)
                            If _RunoutPointView IsNot Nothing Then
                                _RunoutPoint = _RunoutPointView.RunoutPoint
                                _CADPointView = _RunoutPointView.CADPointView
                            Else
                                UpdateStatus = ENUM_UPDATE_STATUS.MORETHANONE_RUNOUTPOINT_1
                            End If
                        End If
                End Select

                ' The chosen CAD point, its runout view and any linked intersect and pre-distance
                ' views are renamed and marked as used. RunoutPointView is read without a check,
                ' so the chosen CAD point must carry one.
                If _CADPointView IsNot Nothing Then
                    _CADPointView.Name &= " (Nearest)"
                    _CADPointView.RunoutPointView.Name &= " (Nearest)"
                    _CADPointView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT

                    If _CADPointView.IntersectPointOnCADView IsNot Nothing Then
                        _CADPointView.IntersectPointOnCADView.Name &= " (Nearest)"
                        _CADPointView.IntersectPointOnCADView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT
                    End If
                    If _CADPointView.PreDistCADPointView IsNot Nothing Then
                        _CADPointView.PreDistCADPointView.Name &= " (Nearest)"
                        _CADPointView.PreDistCADPointView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT
                    End If
                End If
                ' Stores each intersect point's distance to the section cut plane so the views can
                ' show how far the hits lie off the section.
                If _SectionCutPlane IsNot Nothing Then

                    For Each CadPoint In CadPoints
                        CadPoint.DistancePlane = WAI.Structures.Point3.DistancePointPlane(CadPoint.Point, _SectionCutPlane)
                    Next
                End If

                ' Erzeugt wieder den View im Positiven 005 (Kein Blindflecken)

                Dim _AnalyzeCADSectionViewPreDist As AnalyzeCADSectionView = New AnalyzeCADSectionView("PreDistPointOnCAD",
                                                                           PopPointsCadView,
                                                                           _PredistPoint.Cmd, _Step, 2 * MaxCadSearch)

                Dim _AnalyzeCADSectionView As AnalyzeCADSectionView = New AnalyzeCADSectionView("IntersectPointsOnCad",
                                                                            CadPoints,
                                                                            _PredistPoint.Cmd, _Step, 2 * MaxCadSearch)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_AnalyzeCADSectionViewPreDist)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_AnalyzeCADSectionView)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

                Dim _AnalyzeCADSectionViewTangentCurve As AnalyzeCADSectionView = New AnalyzeCADSectionView("PiercedCADPointsTangentToCurve",
                                                                           _tangentCadPointOnFLN,
                                                                           _PredistPoint.Cmd, _Step, 2 * MaxCadSearch)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_AnalyzeCADSectionViewTangentCurve)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

                ' Vielleicht sollte nicht ein view erzeugt werden, wenn der Punkt schon besteht aber auf einer anderen Ebene liegt
                Dim _AnalyzeCADSectionViewRunoutPoint As AnalyzeCADSectionView = New AnalyzeCADSectionView("RunoutPointIntersectPoints",
                                                                           _RunoutPointViewList,
                                                                           _PredistPoint.Cmd, Double.NaN, Double.NaN)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_AnalyzeCADSectionViewRunoutPoint)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)


                ' New collections replace the previous bindings rather than being merged into
                ' them, so each call shows only this search's candidates and CAD points.
                Dim _RunoutPointBookmarkCollection = New ObservableCollection(Of RunoutPointView)(_RunoutPointViewList)
                RunoutPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutPointBookmarkCollection), ListCollectionView)

                CadPointObservableCollection = New ObservableCollection(Of CADPointView)(CadPoints)
                CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointObservableCollection), ListCollectionView)

                ' Removing before adding keeps exactly one subscription however often this method
                ' runs.
                RemoveHandler ContourPointsCollectionView.CurrentChanged, AddressOf ContourPointsCollectionView_CurrentChanged
                AddHandler ContourPointsCollectionView.CurrentChanged, AddressOf ContourPointsCollectionView_CurrentChanged
                Return _RunoutPoint

            Catch ex As Exception
                ' On failure the user sees a warning and the method falls through to return
                ' whatever candidate had been chosen before the exception, usually Nothing.
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointOnCADModifiedRefactored()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _RunoutPoint

        End Function

        ''' <summary>
        ''' Empty handler; it gives the CurrentChanged subscription above a target.
        ''' </summary>
        Private Sub ContourPointsCollectionView_CurrentChanged(s As Object, e As EventArgs)
        End Sub

        ''' <summary>
        ''' Reprojects the feature location onto the CAD model and returns the input runout point
        ''' unchanged when the projection succeeds close enough; otherwise Nothing, including after
        ''' a caught exception. With WriteVP, vector points for the start and the projected result
        ''' are added to the part program.
        ''' </summary>
        Private Function FindRunoutpointAtFeatureLocation(_RunoutPointFromFeatureToAnalyze As oRunoutPoint, _CadSliceView As CadSliceView, WriteVP As Boolean) As oRunoutPoint

            Dim _RunoutPoint As oRunoutPoint = Nothing

            Try

                Dim _FeatureLocation = _RunoutPointFromFeatureToAnalyze.Point
                Dim _cmd = _CadSliceView.Cmd

                If WriteVP Then
                    ' The start point is written with the reversed surface vector.
                    Write.AddAVectorPointtoThePP("Repierce_ESF_From", _FeatureLocation, -_RunoutPointFromFeatureToAnalyze.SurfaceVector, _cmd)
                End If

                ' The CAD model is reached through the slice's command two parents up, not through
                ' cmdESF.
                Dim _cadModel = _CadSliceView.Cmd.Parent.Parent.CadModel
                Dim _CadPointNormal As New WAI.VectorPoint

                Dim CadHandle As PCDLRN.CadHandle
                ' An empty handle is passed so the projection can fill in the CAD element it hit.
                CadHandle = _cadModel.GetEmptyCadHandle

                ' The projected point and normal are expected back in _CadPointNormal.
                Dim _CadResult = _cadModel.CADProjectPoint(_FeatureLocation.X, _FeatureLocation.Y, _FeatureLocation.Z,
                                                               7, 0, 1, _CadPointNormal.Point.X, _CadPointNormal.Point.Y,
                                                               _CadPointNormal.Point.Z,
                                                               _CadPointNormal.Vector.I, _CadPointNormal.Vector.J, _CadPointNormal.Vector.K,
                                                               CadHandle)

                ' Only result 2 is accepted; any other return value leaves the result Nothing.
                If _CadResult = 2 Then
                    If WriteVP Then
                        Write.AddAVectorPointtoThePP("Repierce_ESF_Result", _CadPointNormal.Point, _CadPointNormal.Vector, _CadSliceView.Cmd)
                    End If
                    ' Accepts when the projection moved the point no more than the shared
                    ' threshold, e.g. threshold 0.1 and a projection 0.05 away returns the input
                    ' point.
                    If (_CadPointNormal.Point - _FeatureLocation).Lenght <= SharedSettingsView.TresholdDistance Then
                        _RunoutPoint = _RunoutPointFromFeatureToAnalyze
                        Return _RunoutPoint
                    End If
                End If
                Return _RunoutPoint

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutpointAtFeatureLocation()", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try


        End Function

        ''' <summary>
        ''' Builds a reference plane offset by MaxCadSearch along the feature's surface vector.
        ''' Among candidates whose surface vector lies within MaxSurfaceAngleDeviation of it, the
        ''' one with the greatest distance to that plane wins, and ties go to the later one. It
        ''' returns Nothing when no candidate passes the angle test.
        ''' </summary>
        Private Function FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze As oRunoutPoint,
                                                   _RunoutPointViewList As List(Of RunoutPointView)) As RunoutPointView
            Dim _Runout As RunoutPointView = Nothing
            Try

                ' Despite its name, this holds the feature's surface vector, which serves as both
                ' the offset direction and the plane normal.
                Dim _RunoutFromFeatureEdge = _RunoutPointFromFeatureToAnalyze.SurfaceVector
                Dim Point = _RunoutPointFromFeatureToAnalyze.Point
                ' add additional point to Plane to avoid Problems, when runouts points are exaclty on plane.
                Dim _Plane = New WAI.Plane(Point + MaxCadSearch * _RunoutFromFeatureEdge, _RunoutFromFeatureEdge, "")
                ' Starting at -999 lets the first candidate that passes the angle test win unless
                ' its distance is below -999.
                Dim DistLastPoint As Double = -999.0
                ' check, if plane lies the right way, by comparing the current plane with the direction from the End of Edge to the CAD point.
                ' Important if bore feature is viewed in radial direction
                If CADSliceView.R1 IsNot Nothing AndAlso CADSliceView.R1.RunoutPointFromFeatureView IsNot Nothing AndAlso
                   CADSliceView.R2 IsNot Nothing AndAlso CADSliceView.R2.RunoutPointFromFeatureView IsNot Nothing Then
                    Dim _Edge1 As WAI.Vektor3 = CADSliceView.R1.RunoutPointFromFeatureView.RunoutPoint.SurfaceVector
                    Dim _Edge2 As WAI.Vektor3 = CADSliceView.R2.RunoutPointFromFeatureView.RunoutPoint.EdgeVector
                    ' When R1's surface vector and R2's edge vector are more than 90 degrees
                    ' apart, the plane is moved to the opposite side with a reversed normal.
                    If Common.Math.WAI.Structures.Vektor3.WinkelZwischen(_Edge1, _Edge2) > 90 Then
                        _Plane = New WAI.Plane(Point + MaxCadSearch * -_RunoutFromFeatureEdge, -_RunoutFromFeatureEdge, "")
                    End If
                End If
                Dim DistNewPoint As Double

                For Each _RunoutPointView In _RunoutPointViewList
                    DistNewPoint = WAI.Structures.Point3.DistancePointPlane(_RunoutPointView.RunoutPoint.Point, _Plane)
                    ' Every candidate's CADPointView gets its distance, even candidates later
                    ' rejected, so CADPointView must be set on each one.
                    _RunoutPointView.CADPointView.DistancePlane = DistNewPoint
                    If WAI.Structures.Vektor3.WinkelZwischen(_RunoutPointView.RunoutPoint.SurfaceVector, _RunoutFromFeatureEdge) <= SharedSettingsView.MaxSurfaceAngleDeviation AndAlso
                        DistNewPoint >= DistLastPoint Then
                        _Runout = _RunoutPointView
                        DistLastPoint = DistNewPoint
                    End If

                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointClosestToPlane()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _Runout

        End Function

        ''' <summary>
        ''' Picks the candidate whose runout point lies closest to its own CAD point; candidates
        ''' without a CADPointView are skipped. Ties keep the first, and distances of 999 or more
        ''' are never chosen, so the result can be Nothing.
        ''' </summary>
        Private Function FindRunoutPointWithClosestDistanceToEdge(_RunoutPointViewList As List(Of RunoutPointView)) As RunoutPointView
            Dim _Runout As RunoutPointView = Nothing
            Try
                Dim closestDistanceToEdge As Double = 999.0
                For Each _RunoutPointView In _RunoutPointViewList
                    If _RunoutPointView.CADPointView IsNot Nothing Then
                        Dim Distance = (_RunoutPointView.CADPointView.Point - _RunoutPointView.Point).Lenght
                        If Distance < closestDistanceToEdge Then
                            closestDistanceToEdge = Distance
                            _Runout = _RunoutPointView
                        End If
                    End If
                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointWithClosestDistanceToEdge()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return _Runout

        End Function

#End Region

#Region "Find Method (Cad Search Settings)"


        ''' <summary>
        ''' Returns the "VWMP" toolkit value of cmdESF only when it starts with "VW", and Nothing
        ''' otherwise, including when cmdESF is Nothing or reading fails.
        ''' </summary>
        Public Function MessprinzipReadFromCommand() As String
            Dim MP As String = Nothing
            Try

                If cmdESF Is Nothing Then
                    Return Nothing
                End If
                Dim _strVW = CStr(cmdESF.GetToolkitData("VWMP"))
                If _strVW.StartsWith("VW") Then
                    MP = _strVW
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADPointView - MessprinzipReadFromCommand()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return MP
        End Function
#End Region


#Region "GetPoints (Collection)"

        ''' <summary>
        ''' With the view set to Nothing, ApplyCombinedFilter and ApplySelectedGroup return without
        ''' effect until a new view is assigned.
        ''' </summary>
        Private Sub ClearAllLists()
            ' clear Transform Collection  points

            LCV_AllCADPoints = Nothing
        End Sub

#End Region
#Region "Filter and Group Collection CAD-Points"

        ''' <summary>
        ''' The predicate reads SelectedCADPointsFilter and both distance presenters each time the
        ''' view evaluates an item, so later changes to them apply at the next refresh without
        ''' reinstalling the filter. Items that are not ClsWrapperCadPointOnSurface are always
        ''' hidden.
        ''' </summary>
        Public Sub ApplyCombinedFilter()
            Dim methodInfo = String.Format("{0} - {1}", ConstClassName, "ApplyCombinedFilter")

            Try
                ' Check if the collection view is valid
                If LCV_AllCADPoints Is Nothing Then
                    Return
                End If

                ' Combined filter for Galileo properties
                LCV_AllCADPoints.Filter = Function(item)
                                              Dim Zeile = TryCast(item, Common.PCDWrapper.ClsWrapperCadPointOnSurface)

                                              If Zeile Is Nothing Then Return False

                                              ' Apply the selected CADPointsFilter
                                              Dim CADPointsFilter As Boolean = False
                                              ' An enum value not listed leaves the filter False,
                                              ' which hides every item.
                                              Select Case SelectedCADPointsFilter
                                                  Case ENUM_CADPOINTS_FILTER.ALL
                                                      CADPointsFilter = True
                                                  Case ENUM_CADPOINTS_FILTER.AUTOMOVE
                                                      CADPointsFilter = GetCADPointsOnAutoMoveLine(Zeile)
                                                  Case ENUM_CADPOINTS_FILTER.NEEDED
                                                      CADPointsFilter = GetCADPointsOnAutoMoveLineOfInterest(Zeile)
                                              End Select

                                              If Not CADPointsFilter Then Return False

                                              ' Apply Galileo-related filters
                                              Dim isDistanceD1InRange As Boolean = True
                                              ' A missing presenter means no restriction on D1;
                                              ' the same holds for D2 below.
                                              If FilterByDistancePresenterD1 IsNot Nothing Then
                                                  isDistanceD1InRange = ApplyDistanceFilter(FilterByDistancePresenterD1.FilterByDistance, Zeile.D1)
                                              End If

                                              Dim isDistanceD2InRange As Boolean = True
                                              If FilterByDistancePresenterD2 IsNot Nothing Then
                                                  isDistanceD2InRange = ApplyDistanceFilter(FilterByDistancePresenterD2.FilterByDistance, Zeile.D2)
                                              End If

                                              ' Ensure all conditions are met
                                              Return CADPointsFilter AndAlso isDistanceD1InRange AndAlso isDistanceD2InRange
                                          End Function

                ' Apply the selected group
                ApplySelectedGroup()

                ' Log the combined filters for debugging
                System.Diagnostics.Trace.WriteLine($"{methodInfo}: Kombinierter Filter angewendet - CADPointsFilter={"ApplyCombinedFilter"}")
            Catch ex As Exception
                MessageBox.Show(ex.Message, methodInfo, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Returns True whenever the view exists and grouping was applied without an exception, and
        ''' False otherwise. OFF and unlisted values leave the view ungrouped.
        ''' </summary>
        Public Function ApplySelectedGroup() As Boolean

            Dim methodInfo = String.Format("{0} - {1}", ConstClassName, "ApplySelectedGroup")

            Dim bResult = False
            Try

                If LCV_AllCADPoints IsNot Nothing Then
                    'Entferne bestehende Gruppen (andernfalls hier ein Problem)
                    LCV_AllCADPoints.GroupDescriptions.Clear()

                    Dim groupName = Nothing
                    Select Case SelectedCADPointsGroup


                        Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE
                            groupName = String.Format("{0}", NameOf(ClsWrapperCadPointOnSurface.IsPointOnLine))
                        Case ENUM_GROUP_CADPOINTS.ISPOINT_ON_AUTOMOVELINE_OFINTEREST
                            groupName = String.Format("{0}", NameOf(ClsWrapperCadPointOnSurface.IsPointOnLineOfInterest))
                        Case ENUM_GROUP_CADPOINTS.CAD_POLYLINE_INDEX
                            groupName = String.Format("{0}", NameOf(ClsWrapperCadPointOnSurface.CadPolyLineIndex))
                        Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_SEQUENCE
                            ' The dotted paths group by a nested property of CADHandle.
                            groupName = String.Format("{0}.{1}", NameOf(ClsWrapperCadPointOnSurface.CADHandle), NameOf(ClsWrapperCadPointOnSurface.CadSequence))
                        Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_PARTINSTANCE
                            groupName = String.Format("{0}.{1}", NameOf(ClsWrapperCadPointOnSurface.CADHandle), NameOf(ClsWrapperCadPointOnSurface.PartInstanceId))
                        Case ENUM_GROUP_CADPOINTS.OFF

                    End Select

                    If groupName IsNot Nothing Then
                        LCV_AllCADPoints.GroupDescriptions.Add(New PropertyGroupDescription(groupName))

                        Select Case SelectedCADPointsGroup
                            ' Only handle/sequence grouping checks each resulting group with
                            ' ExamineIfPointsLayonCircle, using the groups as currently filtered.
                            Case ENUM_GROUP_CADPOINTS.CAD_HANDLE_SEQUENCE
                                For Each group In LCV_AllCADPoints.Groups
                                    ExamineIfPointsLayonCircle(group)
                                Next
                        End Select

                    End If

                    bResult = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, methodInfo, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bResult
        End Function


        ''' <summary>
        ''' Bounds are exclusive and zero never passes a signed window. Example with Pos 2 and Neg
        ''' -3: 1.5 passes PLUS, 2 fails, -2.5 passes MINUS and 0 fails both. Neg must be negative
        ''' for MINUS to let anything through; a missing filter or an unlisted mode accepts every
        ''' value.
        ''' </summary>
        Private Function ApplyDistanceFilter(filterByDistance As Common.PCDWrapper.ClsFilterByDistance, DistanceValue As Double) As Boolean
            If filterByDistance Is Nothing Then
                Return True
            End If

            Dim positiveFilter = filterByDistance.Pos
            Dim negativeFilter = filterByDistance.Neg
            Select Case filterByDistance.SelectedDistanceFilter
                Case Common.PCDWrapper.ENUM_DISTANCE_FILTER.NONE
                    Return True
                Case Common.PCDWrapper.ENUM_DISTANCE_FILTER.PLUS
                    Return DistanceValue > 0 AndAlso DistanceValue < positiveFilter
                Case Common.PCDWrapper.ENUM_DISTANCE_FILTER.MINUS
                    Return DistanceValue < 0 AndAlso DistanceValue > negativeFilter
                Case Common.PCDWrapper.ENUM_DISTANCE_FILTER.PLUS_AND_MINUS
                    Return (DistanceValue > 0 AndAlso DistanceValue < positiveFilter) OrElse
               (DistanceValue < 0 AndAlso DistanceValue > negativeFilter)
                Case Else
                    Return True
            End Select
        End Function


#End Region

    End Class
End Namespace
