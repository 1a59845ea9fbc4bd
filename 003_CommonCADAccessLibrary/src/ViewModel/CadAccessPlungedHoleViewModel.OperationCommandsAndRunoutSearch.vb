' Supplies this view-model's WPF commands, a one-shot dispatcher timer, and the search that turns
' a runout point taken from a feature into a runout point found on the CAD model.
' FindRunoutPointOnCADModifiedRefactored casts linear hit patterns along the runout edge vector in
' both directions, looks for tangent points on the closest boundary, derives runout candidates
' from them, and picks one according to how many candidates survive. While it runs, it appends
' analysis sections to the CADPointView it is given and republishes that view's collections and
' this view-model's point collection views for binding. FindRunoutpointAtFeatureLocation
' separately checks whether a feature point projects onto the CAD model within the shared
' threshold distance.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations

Namespace ViewModel
Partial Public Class CadAccessPlungedHoleViewModel
    Implements INotifyPropertyChanged

#Region "Variables"

#End Region

#Region "Commands"

#Region "Properties CADProjectPoint"

    ''' <summary>
    ''' Each command property here follows the same pattern: the command is built on first read and
    ''' cached in its backing field, so every binding gets the same instance. Its can-execute
    ''' function always returns True, so the command is never disabled.
    ''' </summary>
    Public ReadOnly Property Command_CADProjectPoint As RelayCommand.RelayCommand
        Get
            If _Command_CADProjectPoint Is Nothing Then
                _Command_CADProjectPoint = New RelayCommand.RelayCommand(Sub() Command_CADProjectPointExecute(), Function() True)
            End If
            Return _Command_CADProjectPoint
        End Get
    End Property

#End Region

#Region "Properties_CADIntersectLine"

    ''' <summary>
    ''' This property is backed by _Command_CADIntersectPoint and runs
    ''' CommandCADIntersectLineExecute.
    ''' </summary>
    Public ReadOnly Property Command_CADIntersectLine As RelayCommand.RelayCommand
        Get
            If _Command_CADIntersectPoint Is Nothing Then
                _Command_CADIntersectPoint = New RelayCommand.RelayCommand(Sub() CommandCADIntersectLineExecute(), Function() True)
            End If
            Return _Command_CADIntersectPoint
        End Get
    End Property

#End Region

#Region "Properties CADSlice"

    Public ReadOnly Property Command_CADSlice As RelayCommand.RelayCommand
        Get
            If _Command_CADSlice Is Nothing Then
                _Command_CADSlice = New RelayCommand.RelayCommand(Sub() Command_CADSliceExecute(), Function() True)
            End If
            Return _Command_CADSlice
        End Get
    End Property

#End Region

#Region "Properties CADSliceEx"

    Public ReadOnly Property Command_CADSliceEx As RelayCommand.RelayCommand
        Get
            If _Command_CADSliceEx Is Nothing Then
                _Command_CADSliceEx = New RelayCommand.RelayCommand(Sub() Command_CADSliceExExecute(), Function() True)
            End If
            Return _Command_CADSliceEx
        End Get
    End Property

#End Region

#Region "Properties CADCollectionSlice"

    Public ReadOnly Property Command_CADCollectionSlice As RelayCommand.RelayCommand
        Get
            If _Command_CADCollectionSlice Is Nothing Then
                _Command_CADCollectionSlice = New RelayCommand.RelayCommand(Sub() Command_CADCollectionSliceExecute(), Function() True)
            End If
            Return _Command_CADCollectionSlice
        End Get
    End Property

#End Region

#Region "Properties CADCollectionSliceEx"

    Public ReadOnly Property Command_CADCollectionSliceEx As RelayCommand.RelayCommand
        Get
            If _Command_CADCollectionSliceEx Is Nothing Then
                _Command_CADCollectionSliceEx = New RelayCommand.RelayCommand(Sub() Command_ExecuteCADCollectionSliceEx(), Function() True)
            End If
            Return _Command_CADCollectionSliceEx
        End Get
    End Property

#End Region

#Region "Properties CADModelFilename"

    Public ReadOnly Property Command_CADModelFilename As RelayCommand.RelayCommand
        Get
            If _Command_CADModelFilename Is Nothing Then
                _Command_CADModelFilename = New RelayCommand.RelayCommand(Sub() Command_ExecuteCADModelFilename(), Function() True)
            End If
            Return _Command_CADModelFilename
        End Get
    End Property

#End Region

#Region "Properties CircleHitPattern"

    Public ReadOnly Property Command_CircleHitPattern As RelayCommand.RelayCommand
        Get
            If _Command_CircleHitPattern Is Nothing Then
                _Command_CircleHitPattern = New RelayCommand.RelayCommand(Sub() Command_ExecuteCircleHitPattern(), Function() True)
            End If
            Return _Command_CircleHitPattern
        End Get
    End Property

#End Region

#End Region

#Region "DispatcherTimer"

    ''' <summary>
    ''' Each call builds a new timer that starts disabled, so nothing ticks until a caller enables
    ''' or starts it. The Tick handler switches it off again, so the timer fires at most once for
    ''' each time it is enabled.
    ''' </summary>
    Public Sub Start_DispatcherTimer_ESFDialog(_TimeSpan As TimeSpan)

        DispatcherTimer_ESFDialog = New System.Windows.Threading.DispatcherTimer With {
            .Interval = _TimeSpan,
            .IsEnabled = False
        }
        AddHandler DispatcherTimer_ESFDialog.Tick, AddressOf Me.DispatcherTimer_ESFDialog_Tick

    End Sub

#End Region

#Region "Methods"

    Private Sub DispatcherTimer_ESFDialog_Tick(sender As Object, e As EventArgs)
        Try

            ' Turning IsEnabled off on the first tick is what makes the timer one-shot.
            DispatcherTimer_ESFDialog.IsEnabled = False

        Catch ex As Exception

        End Try
    End Sub

    Private Shared Function InitializeViewModel() As Boolean

        Dim ReturnValue As Boolean = False

        Return ReturnValue

    End Function

#Region "FindRunoutPointOnCADModifiedRefactored"

    ''' <summary>
    ''' NEU 04.06.2023 Aber nich mehr in der alten Reihmgenfolge der Funktion überarbeitet
    ''' NEU 04.06.2023 The reihmgenfolge of finding points must be different
    ''' 1. First search for runoutpoints which are planet aligned starting from a BA point
    ''' 2. if BA does not have aligned runoutpoints then search for BC Point which should be neerest to the original BA point
    ''' </summary>
    ''' <param name="_RunoutPointFromFeatureToAnalyze"></param>
    ''' <param name="_RunoutFromFeatureCADPointView">Wird an die Funktion AddCadPointExtractor... GIB man mein WCPVP CAD Referenced CPV, damit ich 
    ''' in dieser Funktion reinkippen kann was ich will und ich eine Methode noch aufrufen kann</param>
    ''' <returns></returns>
    Private Function FindRunoutPointOnCADModifiedRefactored(_RunoutPointFromFeatureToAnalyze As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint, _RunoutFromFeatureCADPointView As CADPointView) As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint
        ' Stays Nothing unless exactly one candidate is chosen in the count switch further down.
        ' If an exception is thrown after that choice, the catch block still returns the value
        ' already assigned.
        Dim ReturnValue As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint = Nothing

        Try
            '-------- START Declarations -----------------------------------
            Dim _oRunoutPointEdgeVector As Common.Math.WAI.Vektor3 = _RunoutPointFromFeatureToAnalyze.EdgeVector
            Dim _oRunoutPointSurfacePlaneVector As Common.Math.WAI.Vektor3 = _RunoutPointFromFeatureToAnalyze.PlaneVector

            ' Uses the CAD model of the active part program reached through CmdESF. Both the
            ' tangent searches and the runout searches below use it.
            Dim _CadModel As PCDLRN.CadModel = CmdESF.Application.ActivePartProgram.CadModel
            Dim _CADPlane As Math.WAI.Plane = Nothing

            ' _CADPlane is set only when both nested objects are present. It decides whether
            ' tangent candidates are filtered by plane distance and whether each intersect point
            ' gets a DistancePlane value.
            If CADSliceView.R1.RunoutPointFromCADView IsNot Nothing Then
                If CADSliceView.R1.RunoutPointFromCADView.RunoutPoint IsNot Nothing Then
                    _CADPlane = CADSliceView.R1.RunoutPointFromCADView.RunoutPoint.SectionCutPlane
                End If
            End If

            ' Both lists are passed by reference into IntersectPointsOnCadLinearHitPattern. The
            ' first feeds the tangent and runout searches and the bound point grid. The second
            ' goes only into the "PreDistPointOnCAD" analysis section.
            Dim _cadPointViews As New List(Of CADPointView)      'With Name entry
            Dim _cadPointViews_ForOutputToTextFile As New List(Of CADPointView)      'No Name entry

            Dim MessprinzipToCompare As String
            Dim _distanceBetweenCADPointViews As Double

            '---------------------- start --------------------------------------------
            ' Erster Punkt ist der erste CAD Punkt auf dem Kantenvektor
            Dim _StartCADPointView As New CADPointView($"Point_", _RunoutPointFromFeatureToAnalyze.Point.X,
                                                        _RunoutPointFromFeatureToAnalyze.Point.Y,
                                                        _RunoutPointFromFeatureToAnalyze.Point.Z,
                                                        _RunoutPointFromFeatureToAnalyze.SurfaceVector.I,
                                                        _RunoutPointFromFeatureToAnalyze.SurfaceVector.J,
                                                        _RunoutPointFromFeatureToAnalyze.SurfaceVector.K, CmdESF)
            'Startpoint ist sozusagen der erste CAD Punkt vom dem aus wir den Vektor entlang gehen und schauen ob wir einen Schnittpunkt zum
            'Lötrop bekommen. 

            _distanceBetweenCADPointViews = 2 * MaxCadSearch / CADHits
            MessprinzipToCompare = Me.VWContourPoint.MP

            'Beim BA und BD Messprinzip suchen wir immer nach RP auf der Tangential Ebene
            'Bei BC BF und BH suchen wir immer den gemessenen RP und BK zusätzlich erst einmal nach der Tangential Ebene
            Select Case True
                ' Select Case True runs the first case whose test is true. Any value not listed,
                ' such as VWBC, reaches Case Else and throws. The catch block shows the message
                ' and the method returns Nothing.
                Case (MessprinzipToCompare = "VWBA") Or (MessprinzipToCompare = "VWBD") Or
                     (MessprinzipToCompare = "VWBF") Or
                     (MessprinzipToCompare = "VWBH") Or (MessprinzipToCompare = "VWBK") Or
                     (MessprinzipToCompare = "VWBM") Or (MessprinzipToCompare = "VWBN") Or
                     (MessprinzipToCompare = "VWBP")

                    ' Two half patterns are cast from the feature point, one along the edge vector
                    ' (name suffix P) and one along its negation (suffix M). Both get CInt(CADHits
                    ' / 2) hits and MaxCadSearch. For example, with MaxCadSearch 10 and CADHits
                    ' 40, each side gets 20 hits and the spacing is 2*10/40 = 0.5. With CADHits
                    ' 21, CInt rounds 10.5 to even, giving 10 per side.
                    _StartCADPointView.IntersectPointsOnCadLinearHitPattern($"{_StartCADPointView.Name}P", CInt(CADHits / 2),
                                                                         MaxCadSearch, _RunoutPointFromFeatureToAnalyze.Point,
                                                                         _StartCADPointView.Vector, _oRunoutPointSurfacePlaneVector,
                                                                         _oRunoutPointEdgeVector, _CadModel,
                                                                         _cadPointViews, _cadPointViews_ForOutputToTextFile)

                    _StartCADPointView.IntersectPointsOnCadLinearHitPattern($"{_StartCADPointView.Name}M", CInt(CADHits / 2),
                                                                         MaxCadSearch, _RunoutPointFromFeatureToAnalyze.Point,
                                                                         _StartCADPointView.Vector, _oRunoutPointSurfacePlaneVector,
                                                                         -_oRunoutPointEdgeVector, _CadModel,
                                                                         _cadPointViews, _cadPointViews_ForOutputToTextFile)

                Case Else

                    Throw New System.Exception("Not yet supported: " & Me.VWContourPoint.MP)

            End Select

            Dim _RunoutPointViews As New List(Of RunoutPointView)
            Dim _RunoutCADPointView As CADPointView = Nothing
            Dim _TangentCADPoints As New List(Of CADPointView)

            'At the moment search only for the tangent point to the polygon nearest to the measured point
            Dim _tangentCadPoint As CADPointView
            ' Every intersect point is asked for a point on its closest boundary, using the
            ' section cut plane, which may be Nothing. Nothing results are dropped, and a point
            ' already in the list per IsPointAlreadyPresentInList is not added a second time.
            For Each _CADPointView As CADPointView In _cadPointViews
                _tangentCadPoint = _CADPointView.FindPointOnClosestBoundary(CmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, _CADPlane)
                If _tangentCadPoint IsNot Nothing Then
                    If Not _tangentCadPoint.IsPointAlreadyPresentInList(_TangentCADPoints) Then
                        _TangentCADPoints.Add(_tangentCadPoint)
                    End If
                End If
            Next

            MessprinzipToCompare = MessprinzipReadFromCommand()
            Dim ESFCADPointFoundByDirectRefDiaList As New List(Of CADPointView)

            ' When tangent points exist, candidates come from them. Otherwise the search falls
            ' back to the raw intersect points, and in that case only the VWBK method produces
            ' candidates.
            If _TangentCADPoints.Count > 0 Then
                For Each _CADPointFromTan As CADPointView In _TangentCADPoints
                    ' Each tangent point is given this view-model's CADSliceView before its runout
                    ' search is called on it.
                    _CADPointFromTan.CadSliceViewFromESF = Me.CADSliceView
                    Dim _FoundRunoutPointView As RunoutPointView = Nothing
                    ' For VWBK the BK tangent search is called with False. For every other value
                    ' the general tangent search is called with True. Both write into the passed
                    ' view's AnalyzeCADSectionObservableCollection.
                    If MessprinzipToCompare = "VWBK" Then
                        _FoundRunoutPointView = _CADPointFromTan.GetRunoutPointForBKFromTangentPoint(CmdESF, _CadModel,
                                                                                            _RunoutPointFromFeatureToAnalyze,
                                                                                            False,
                                                                                            _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection)
                    Else
                        _FoundRunoutPointView = _CADPointFromTan.GetRunoutPointFromTangentPoint(CmdESF, _CadModel,
                                                                                            _RunoutPointFromFeatureToAnalyze,
                                                                                            True,
                                                                                            _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection)
                    End If

                    If _FoundRunoutPointView IsNot Nothing Then
                        If Not _FoundRunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViews) Then
                            If _CADPlane IsNot Nothing Then
                                ' A candidate is kept only if it lies closer than 1 to the section
                                ' cut plane of the stored R1 runout point. Without a section cut
                                ' plane, every new candidate is kept.
                                If Math.WAI.Structures.Point3.DistancePointPlane(_FoundRunoutPointView.Point, _CADPlane) < 1 Then
                                    _RunoutPointViews.Add(_FoundRunoutPointView)
                                End If
                            Else
                                _RunoutPointViews.Add(_FoundRunoutPointView)
                            End If
                        End If
                    End If
                Next
            Else
                ' For any value other than VWBK, _FoundRunoutPointView stays Nothing, so this loop
                ' adds no candidates.
                For Each _CADPointFromTan As CADPointView In _cadPointViews
                    Dim _FoundRunoutPointView As RunoutPointView = Nothing
                    If MessprinzipToCompare = "VWBK" Then
                        _FoundRunoutPointView = _CADPointFromTan.GetRunoutPointForBKFromIntersectPoints(CmdESF, _CadModel, _RunoutPointFromFeatureToAnalyze, False, ESFCADPointFoundByDirectRefDiaList)
                    End If

                    If _FoundRunoutPointView IsNot Nothing Then
                        If Not _FoundRunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViews) Then
                            _RunoutPointViews.Add(_FoundRunoutPointView)
                        End If
                    End If
                Next

                ' The points collected through ESFCADPointFoundByDirectRefDiaList are added as a
                ' section with NaN spacing and length. The observable collection and the
                ' ListCollectionView are then rebuilt from the list so that bindings see the new
                ' entry.
                Dim _analyzeCADSectionView As New AnalyzeCADSectionView("RunoutPointIntersectPoints", ESFCADPointFoundByDirectRefDiaList, _StartCADPointView.Cmd, Double.NaN, Double.NaN)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_analyzeCADSectionView)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
                _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

            End If

            'Bevor ich irgendwas auf den Circle simuliere was BC BF BH und BK mache suche ich aus den aktuellen Points eine
            'Runoutpoint aus, wenn BC BF BH und BK keinen gemessenen RP findet so ist eine
            If _RunoutPointViews.Count = 0 Then
                ' Runs when candidates were derived from tangent points but none survived. For
                ' VWBK it searches again across all intersect points with the BK intersect method,
                ' using the same reference list.
                If MessprinzipToCompare = "VWBK" Then
                    For Each item As CADPointView In _cadPointViews
                        Dim _FoundRunoutPointView As RunoutPointView = Nothing
                        _FoundRunoutPointView = item.GetRunoutPointForBKFromIntersectPoints(CmdESF, _CadModel,
                                                                                            _RunoutPointFromFeatureToAnalyze,
                                                                                            False,
                                                                                            ESFCADPointFoundByDirectRefDiaList)

                        If _FoundRunoutPointView IsNot Nothing Then
                            If Not _FoundRunoutPointView.IsPointAlreadyPresentInList(_RunoutPointViews) Then
                                _RunoutPointViews.Add(_FoundRunoutPointView)
                            End If
                        End If
                    Next
                End If
            End If

            ' Picks the result by candidate count. With 0 it returns Nothing. With 1 it takes that
            ' candidate. With 2 it takes the one closest to the plane, or sets
            ' MORETHANONE_RUNOUTPOINT_1 if none is returned. With more than 2, VWBK takes the one
            ' closest to the edge, and any other value uses the plane choice and status as for 2.
            Select Case _RunoutPointViews.Count
                Case 0                        'No RP Found nothing has to be done return Nothing
                Case 1                        'Eine RP (OK Fall)
                    ReturnValue = _RunoutPointViews(0).RunoutPoint
                    _RunoutCADPointView = _RunoutPointViews(0).CADPointView
                Case 2                        'Zwei RP gefunden (Sonderfall zum selberen auswerten)
                    Dim _RP_0 As RunoutPointView = FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze, _RunoutPointViews)

                    If _RP_0 IsNot Nothing Then
                        ReturnValue = _RP_0.RunoutPoint
                        _RunoutCADPointView = _RP_0.CADPointView
                    Else
                        Me.UpdateStatus = ENUM_UPDATE_STATUS.MORETHANONE_RUNOUTPOINT_1
                    End If
                Case Else                     'More then two RPFound try to find in close vicinity of edge if measured point BK otherwise more then 2
                    If MessprinzipToCompare = "VWBK" Then
                        ' In this branch a Nothing result leaves the return value Nothing and does
                        ' not set UpdateStatus.
                        Dim _RP_0 As RunoutPointView = FindRunoutPointWithClosestDistanceToEdge(_RunoutPointViews)
                        If _RP_0 IsNot Nothing Then
                            ReturnValue = _RP_0.RunoutPoint
                            _RunoutCADPointView = _RP_0.CADPointView
                        End If
                    Else
                        Dim _RP_0 As RunoutPointView = FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze, _RunoutPointViews)

                        If _RP_0 IsNot Nothing Then
                            ReturnValue = _RP_0.RunoutPoint
                            _RunoutCADPointView = _RP_0.CADPointView
                        Else
                            Me.UpdateStatus = ENUM_UPDATE_STATUS.MORETHANONE_RUNOUTPOINT_1
                        End If
                    End If
            End Select

            'Hier stimmt nun die Reihenfolge der abarbeitung endlich wieder. Ich analysiere nun die Vielzahl an Punkten die für alle RP gelten.
            'Diejenigen CADPointViews die einen validen Runoutpoint haben werden nur gelb markiert. Sieht schick aus,
            'Das Farbverhalten der CADPunkte wird wie ich denke grundlegend überarbeitet werden in der Zukunft....
            If _RunoutCADPointView IsNot Nothing Then
                ' The chosen CAD point, its runout point view, and, when present, its intersect
                ' and pre-distance points are renamed and given the USED_TO_FIND_R1RUNOUTPOINT
                ' status so that they stand out in the bound lists.
                _RunoutCADPointView.Name &= " (Nearest)"
                _RunoutCADPointView.RunoutPointView.Name &= " (Nearest)"
                _RunoutCADPointView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT

                If _RunoutCADPointView.IntersectPointOnCADView IsNot Nothing Then
                    _RunoutCADPointView.IntersectPointOnCADView.Name &= " (Nearest)"
                    _RunoutCADPointView.IntersectPointOnCADView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT
                End If

                If _RunoutCADPointView.PreDistCADPointView IsNot Nothing Then
                    _RunoutCADPointView.PreDistCADPointView.Name &= " (Nearest)"
                    _RunoutCADPointView.PreDistCADPointView.Status = ENUM_POINTSTATUS.USED_TO_FIND_R1RUNOUTPOINT
                End If
            End If

            If _CADPlane IsNot Nothing Then

                ' DistancePlane is set only when a section cut plane exists. Otherwise each
                ' intersect point keeps whatever DistancePlane value it already had.
                For Each item As CADPointView In _cadPointViews
                    item.DistancePlane = Math.WAI.Structures.Point3.DistancePointPlane(item.Point, _CADPlane)
                Next
            End If

            ' Both sections record the hit spacing 2*MaxCadSearch/CADHits and the total span
            ' 2*MaxCadSearch. For example, MaxCadSearch 5 and CADHits 20 give a spacing of 0.5 and
            ' a span of 10.
            Dim _analyzeCADSectionView_1 As New AnalyzeCADSectionView("PreDistPointOnCAD", _cadPointViews_ForOutputToTextFile, _StartCADPointView.Cmd, _distanceBetweenCADPointViews, 2 * MaxCadSearch)
            Dim _analyzeCADSectionView_2 As New AnalyzeCADSectionView("IntersectPointsOnCad", _cadPointViews, _StartCADPointView.Cmd, _distanceBetweenCADPointViews, 2 * MaxCadSearch)

            _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_analyzeCADSectionView_1)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_analyzeCADSectionView_2)
            ' The ObservableCollection constructor copies the list, so the collection is rebuilt
            ' after every Add to keep the bound view in step. In WPF, the default view of an IList
            ' source is a ListCollectionView, which is why TryCast gets a value here.
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

            ' Records the deduplicated tangent points as their own section, even when the list is
            ' empty.
            Dim _analyzeCADSectionView_5 As New AnalyzeCADSectionView("PiercedCADPointsTangentToCurve", _TangentCADPoints, _StartCADPointView.Cmd, _distanceBetweenCADPointViews, 2 * MaxCadSearch)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_analyzeCADSectionView_5)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

            ' Records the surviving runout candidates with NaN spacing and length, because they do
            ' not come from an evenly spaced hit pattern.
            Dim _analyzeCADSectionView_6 As New AnalyzeCADSectionView("RunoutPointIntersectPoints", _RunoutPointViews, _StartCADPointView.Cmd, Double.NaN, Double.NaN)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList.Add(_analyzeCADSectionView_6)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(_RunoutFromFeatureCADPointView.AnalyzeCADSectionViewList)
            _RunoutFromFeatureCADPointView.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_RunoutFromFeatureCADPointView.AnalyzeCADSectionObservableCollection), ListCollectionView)

            ' Publishes all candidates, not only the chosen one, through
            ' RunoutPointsCollectionView, and publishes the intersect points through
            ' CadPointsListCollectionView.
            Dim RunoutPointViews_ObservableCollection As New ObservableCollection(Of RunoutPointView)(_RunoutPointViews)
            RunoutPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(RunoutPointViews_ObservableCollection), ListCollectionView)

            CadPointObservableCollection = New ObservableCollection(Of CADPointView)(_cadPointViews)
            CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointObservableCollection), ListCollectionView)

            ' Removing the handler before adding it keeps exactly one subscription, however often
            ' this method runs on the same collection view.
            RemoveHandler Me.ContourPointsCollectionView.CurrentChanged, AddressOf Me.ContourPointsCollectionView_CurrentChanged
            AddHandler Me.ContourPointsCollectionView.CurrentChanged, AddressOf Me.ContourPointsCollectionView_CurrentChanged

            Return ReturnValue

        Catch ex As Exception
            ' Every exception thrown in the search, including an unsupported measuring-principle
            ' value, ends up here as a warning box instead of reaching the caller.
            MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointOnCADModifiedRefactored()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue

    End Function

    Private Sub ContourPointsCollectionView_CurrentChanged(s As Object, e As EventArgs)
    End Sub

#End Region

    ''' <summary>
    ''' Projects the feature point onto the CAD model. It returns the input runout point unchanged
    ''' if the projection succeeds within SharedSettingsView.TresholdDistance, and Nothing otherwise
    ''' or on an exception.
    ''' </summary>
    Private Shared Function FindRunoutpointAtFeatureLocation(_RunoutPointFromFeatureToAnalyze As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint, _CadSliceView As CadSliceView, WriteVP As Boolean) As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint
        Dim ReturnValue As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint = Nothing

        Try

            Dim tp As Math.WAI.Point = _RunoutPointFromFeatureToAnalyze.Point
            Dim cmd As PCDLRN.Command = _CadSliceView.Cmd

            ' When WriteVP is True, the start point is written to the part program with the
            ' reversed surface vector. After a successful projection, the result point is written
            ' as well.
            If WriteVP Then
                Write.AddAVectorPointtoThePP("Repierce_ESF_From", tp, -_RunoutPointFromFeatureToAnalyze.SurfaceVector, cmd)
            End If

            ' The CAD model is reached by going two Parent levels up from the slice view's
            ' command, not through CmdESF.
            Dim cm As PCDLRN.CadModel = _CadSliceView.Cmd.Parent.Parent.CadModel
            Dim _CADPV As New Math.WAI.VectorPoint

            ' An empty CAD handle is passed to CADProjectPoint. Afterwards, _CADPV is read as the
            ' projected point and its vector.
            Dim h As PCDLRN.CadHandle = cm.GetEmptyCadHandle

            Dim retval As PCDLRN.ENUM_CAD_RESULT = cm.CADProjectPoint(tp.X, tp.Y, tp.Z, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CADGEOMETRY_FILTER_ALL,
                                                      PCDLRN.ENUM_CAD_VECTOR_OPTION.VECTOROPTION_NORMVEC_OBERFLAECHENNORMALE,
                                                PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.SURFACE_BOUNDARY_PIECEWISEINFO,
                                                      _CADPV.Point.X, _CADPV.Point.Y, _CADPV.Point.Z,
                                                      _CADPV.Vector.I, _CADPV.Vector.J, _CADPV.Vector.K, h)

            If retval = PCDLRN.ENUM_CAD_RESULT.CADRESULT_OK Then
                If WriteVP Then
                    Write.AddAVectorPointtoThePP("Repierce_ESF_Result", _CADPV.Point, _CADPV.Vector, cmd)
                End If

                ' The feature point counts as lying on the CAD model when the projected point is
                ' no farther away than the threshold. For example, with a threshold of 0.1, a
                ' distance of 0.05 returns the input point and a distance of 0.2 returns Nothing.
                If (_CADPV.Point - tp).Lenght <= SharedSettingsView.TresholdDistance Then
                    ReturnValue = _RunoutPointFromFeatureToAnalyze
                End If
            Else
                ReturnValue = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutpointAtFeatureLocation()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return ReturnValue

    End Function

#End Region

End Class
End Namespace
