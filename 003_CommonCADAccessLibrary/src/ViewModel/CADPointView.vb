' Holds one measurement point of a PCDLRN part program together with the point that is searched
' for or computed for it on the CAD model. Command_ComputeHit reads the feature's MP and
' DesiredPoint and picks a strategy: a straight intersection along the point's vector, a
' projection check against a runout point, a walk along the surface by distance, a coarse-to-fine
' highest-point scan, or an intersection of planes taken from sibling points. It stores the
' outcome in ComputedPointOnCAD together with Status and distance values. Most strategies append
' AnalyzeCADSectionView entries to AnalyzeCADSectionObservableCollection, which ComputeHit clears
' first, and all thresholds and search widths come from SharedSettingsView. Further methods derive
' runout points and tangent points from CAD projections and intersections, and Command_WriteVP
' inserts the point into the part program.
Imports Common.BasisKlassen.RelayCommand

Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.WinWrapper

Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper
Imports PCDLRN

Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Data
Imports MessageBox = System.Windows.MessageBox
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage



Namespace ViewModel
''' <summary>
''' Each instance carries its own name, coordinates and vector plus the PCDLRN command it belongs
''' to. Search results are further CADPointView instances that hang off this one through
''' ComputedPointOnCAD, StartPointForSearchOnCADView, TangentToCurveCADPointView and
''' RunoutPointView. Most value properties raise OnPropertyChanged so bound WPF views refresh. The
''' link properties PreDistCADPointView, TangentToCurveCADPointView, IntersectPointOnCADView,
''' ComputedPointOnCAD and ComputedCADPoinViewList change without notification.
''' </summary>
Public Class CADPointView
    Inherits VectorPointBaseView

#Region "public Properties"

    ''' <summary>
    ''' Set from the command parameter of Command_ComputeHit. Its R1 and R2 entries supply the CAD
    ''' runout points that decide the search start, the section-cut plane and the fallback searches.
    ''' The DistanceSectionCutPlane getter reads it on every access.
    ''' </summary>
    Protected _CadSliceViewFromESF As CadSliceView
    Public Property CadSliceViewFromESF() As CadSliceView
        Get
            Return _CadSliceViewFromESF
        End Get
        Set(ByVal value As CadSliceView)
            _CadSliceViewFromESF = value
            OnPropertyChanged("CadSliceViewFromESF")
        End Set
    End Property


    ''' <summary>
    ''' Command_ComputeHit replaces this with the part program's current command, so afterwards it
    ''' need not be the command the point was created from. Command_WriteVP therefore looks the
    ''' command up again through UID.
    ''' </summary>
    Public Cmd As PCDLRN.Command = Nothing
    ''' <summary>
    ''' Filled only by the two constructors that take a command. Points built from a ClsVWFeature
    ''' keep Nothing here, and Command_WriteVP then returns without writing.
    ''' </summary>
    Public UID As ClsUID = Nothing
    ''' <summary>
    ''' When set, it overrides DesiredPoint and selects the search strategy in Command_ComputeHit,
    ''' which does nothing further without it. ComputeHit also copies it onto each computed point,
    ''' so the sibling lookups by DesiredPoint in ComputeDP3ForBD, ComputeDP4ForBN and
    ''' ComputeDP5ForBP can find that point.
    ''' </summary>
    Public VWFeature As ClsVWFeature = Nothing


    ''' <summary>
    ''' Marker for the probe start that produced this point. IntersectPointsOnCadLinearHitPattern
    ''' sets it, and FindPointOnClosestBoundary passes it on to the tangent point.
    ''' </summary>
    Private _PreDistCADPointView As CADPointView
    Public Property PreDistCADPointView() As CADPointView
        Get
            Return _PreDistCADPointView
        End Get
        Set(ByVal value As CADPointView)
            _PreDistCADPointView = value
        End Set
    End Property
    ''' <summary>
    ''' Result of FindPointOnClosestBoundary. It is overwritten on each successful call and left as
    ''' it was when the call returns Nothing.
    ''' </summary>
    Private _TangentToCurveCADPointView As CADPointView
    Public Property TangentToCurveCADPointView() As CADPointView
        Get
            Return _TangentToCurveCADPointView
        End Get
        Set(ByVal value As CADPointView)
            _TangentToCurveCADPointView = value
        End Set
    End Property

    ''' <summary>
    ''' IntersectPointsOnCadLinearHitPattern sets this to the hit itself, so the tangent point
    ''' created later by FindPointOnClosestBoundary still refers back to the original intersection.
    ''' </summary>
    Private _IntersectPointOnCADView As CADPointView
    Public Property IntersectPointOnCADView() As CADPointView
        Get
            Return _IntersectPointOnCADView
        End Get
        Set(ByVal value As CADPointView)
            _IntersectPointOnCADView = value
        End Set
    End Property

    ''' <summary>
    ''' Output of Command_ComputeHit. It is passed ByRef to IsPointOnCADComputable. Because it is a
    ''' property, the language copies the value in and writes the parameter's final value back after
    ''' the call, so a rejected candidate leaves the previous value in place.
    ''' </summary>
    Private _ComputedPointOnCAD As CADPointView = Nothing
    Public Property ComputedPointOnCAD() As CADPointView
        Get
            Return _ComputedPointOnCAD
        End Get
        Set(ByVal value As CADPointView)
            _ComputedPointOnCAD = value
        End Set
    End Property
    ''' <summary>
    ''' Sibling points of the same section, which the caller must assign before DP3, DP4 or DP5 is
    ''' computed. The three ComputeDP methods scan it for entries whose feature's DesiredPoint is
    ''' DP1, DP2 or DP3.
    ''' </summary>
    Private _ComputedCADPoinViewList As List(Of CADPointView)
    Public Property ComputedCADPoinViewList() As List(Of CADPointView)
        Get
            Return _ComputedCADPoinViewList
        End Get
        Set(ByVal value As List(Of CADPointView))
            _ComputedCADPoinViewList = value
        End Set
    End Property

    ''' <summary>
    ''' The coordinate constructor seeds this with a renamed copy of the point itself.
    ''' Command_ComputeHit replaces it with the real start of the search, taken before that start is
    ''' projected onto the section-cut plane.
    ''' </summary>
    Protected _StartPointForSearchOnCADView As CADPointView
    Public Property StartPointForSearchOnCADView() As CADPointView
        Get
            Return _StartPointForSearchOnCADView
        End Get
        Set(ByVal value As CADPointView)
            _StartPointForSearchOnCADView = value
            OnPropertyChanged("StartPointForSearchOnCADView")
        End Set
    End Property

    ''' <summary>
    ''' Reset to False at the start of every Command_ComputeHit run. It is set to True only when a
    ''' point was computed and Status is neither ON_BORDER nor ON_BERRIT, so an exception or an
    ''' unsupported case leaves it False.
    ''' </summary>
    Protected _IsReadyForUpdate As Boolean
    Public Property IsReadyForUpdate() As Boolean
        Get
            Return _IsReadyForUpdate
        End Get
        Set(ByVal value As Boolean)
            _IsReadyForUpdate = value
            OnPropertyChanged("IsReadyForUpdate")
        End Set
    End Property


    ''' <summary>
    ''' Starts as UNKNOWN. The search methods write their outcome on this instance: HIGHEST_POINT,
    ''' ON_FLAT_SURFACE, FOUND_BYDISTANCE, COMPUTED_POINT or one of the AA values. GetPointByVector
    ''' is the exception and marks the returned point instead.
    ''' </summary>
    Protected _Status As CADAccessLibrary.Enumerations.ENUM_POINTSTATUS = Enumerations.ENUM_POINTSTATUS.UNKNOWN
    Public Property Status() As CADAccessLibrary.Enumerations.ENUM_POINTSTATUS
        Get
            Return _Status
        End Get
        Set(ByVal value As CADAccessLibrary.Enumerations.ENUM_POINTSTATUS)
            _Status = value
            OnPropertyChanged("Status")
        End Set
    End Property


    ''' <summary>
    ''' The setter only stores the local value. While VWFeature is set, the getter returns the
    ''' feature's DesiredPoint and ignores what was stored.
    ''' </summary>
    Protected _DesiredPoint As String
    Public Property DesiredPoint() As String
        Get
            If VWFeature IsNot Nothing Then
                Return VWFeature.DesiredPoint
            End If
            Return _DesiredPoint
        End Get
        Set(ByVal value As String)
            _DesiredPoint = value
        End Set
    End Property

    Protected _CadPointsListCollectionView As ListCollectionView
    Public Property CadPointsListCollectionView() As ListCollectionView
        Get
            Return _CadPointsListCollectionView
        End Get
        Set(ByVal value As ListCollectionView)
            _CadPointsListCollectionView = value
            OnPropertyChanged("CadPointsListCollectionView")
        End Set
    End Property
    ''' <summary>
    ''' Assigned by the three GetRunoutPoint methods when they succeed, and those methods also
    ''' return the same instance.
    ''' </summary>
    Protected _RunoutPointView As RunoutPointView
    Public Property RunoutPointView() As RunoutPointView
        Get
            Return _RunoutPointView
        End Get
        Set(ByVal value As RunoutPointView)
            _RunoutPointView = value
            OnPropertyChanged("RunoutPointView")
        End Set
    End Property

    ''' <summary>
    ''' Signed X difference from the last reference passed to ComputeDistanceOnCoordinates: this X
    ''' minus the reference X. dY and dZ follow the same rule. Example: X = 12.3 against a reference
    ''' X of 12.0 gives about 0.3.
    ''' </summary>
    Protected _dX As Double
    Public Property dX() As Double
        Get
            Return _dX
        End Get
        Set(ByVal value As Double)
            _dX = value
            OnPropertyChanged("dX")
        End Set
    End Property
    Protected _dY As Double
    Public Property dY() As Double
        Get
            Return _dY
        End Get
        Set(ByVal value As Double)
            _dY = value
            OnPropertyChanged("dY")
        End Set
    End Property
    Protected _dZ As Double
    Public Property dZ() As Double
        Get
            Return _dZ
        End Get
        Set(ByVal value As Double)
            _dZ = value
            OnPropertyChanged("dZ")
        End Set
    End Property


    ''' <summary>
    ''' NaN until some method writes it. FindPointsOnCadByDistance uses this instance's value as a
    ''' running path length that starts at 0.1. GetPointByDistance writes cumulative lengths into
    ''' list items, and GetRunoutPointForBKFromTangentPoint stores the straight distance to the new
    ''' runout point.
    ''' </summary>
    Protected _DistanceFromEdge As Double = Double.NaN
    Public Property DistanceFromEdge() As Double
        Get
            Return _DistanceFromEdge
        End Get
        Set(ByVal value As Double)
            _DistanceFromEdge = value
            OnPropertyChanged("DistanceFromEdge")
        End Set
    End Property


    Protected _DistanceToRunoutPoint As Double = Double.NaN
    Public Property DistanceToRunoutPoint() As Double
        Get
            Return _DistanceToRunoutPoint
        End Get
        Set(ByVal value As Double)
            _DistanceToRunoutPoint = value
            OnPropertyChanged("DistanceToRunoutPoint")
        End Set
    End Property
    ''' <summary>
    ''' Straight-line distance to a reference point. It is set by ComputeDistanceOnCoordinates and
    ''' by Command_ComputeHit for the computed point, and it is the only distance the copy
    ''' constructor carries over.
    ''' </summary>
    Protected _DistanceToFeature As Double
    Public Property DistanceToFeature() As Double
        Get
            Return _DistanceToFeature
        End Get
        Set(ByVal value As Double)
            _DistanceToFeature = value
            OnPropertyChanged("DistanceToFeature")
        End Set
    End Property

    ''' <summary>
    ''' NaN until Command_ComputeHit stores, on the computed point, the WinkelZwischen value between
    ''' that point's vector and the vector of the point it was computed for.
    ''' </summary>
    Protected _AngleChange As Double = Double.NaN
    Public Property AngleChange() As Double
        Get
            Return _AngleChange
        End Get
        Set(ByVal value As Double)
            _AngleChange = value
            OnPropertyChanged("AngleChange")
        End Set
    End Property

    ''' <summary>
    ''' Signed distance written by GetPointByVector on each point that became the new best candidate
    ''' during its scan.
    ''' </summary>
    Protected _DistanceToFeatureAlongVector As Double
    Public Property DistanceToFeatureAlongVector() As Double
        Get
            Return _DistanceToFeatureAlongVector
        End Get
        Set(ByVal value As Double)
            _DistanceToFeatureAlongVector = value
            OnPropertyChanged("DistanceToFeatureAlongVector")
        End Set
    End Property


    ''' <summary>
    ''' The getter prefers a live value. When this instance has a slice with an R1 CAD runout point,
    ''' it returns the distance from this point to that runout's section-cut plane and ignores the
    ''' field. Points created by the search methods get no slice, so for them the value stored by
    ''' Command_ComputeHit is the one read back.
    ''' </summary>
    Protected _DistanceSectionCutPlane As Double = Double.NaN
    Public Property DistanceSectionCutPlane() As Double
        Get
            'Wenn ein Runout-Punkt aus dem CAD vorhanden ist, wird die Distanz zur Schnittebene berechnet
            If CadSliceViewFromESF IsNot Nothing AndAlso
               CadSliceViewFromESF.R1 IsNot Nothing AndAlso
               CadSliceViewFromESF.R1.RunoutPointFromCADView IsNot Nothing Then
                Dim CutPlanefromCadRunoutPoint = CadSliceViewFromESF.R1.RunoutPointFromCADView.RunoutPoint.GetSectionCutPlane()
                Return Point3.DistancePointPlane(Me.Point, CutPlanefromCadRunoutPoint)

            End If
            Return _DistanceSectionCutPlane
        End Get
        Set(ByVal value As Double)
            _DistanceSectionCutPlane = value
            OnPropertyChanged("DistanceSectionCutPlane")
        End Set
    End Property
    ''' <summary>
    ''' Taken from the feature's Distance by the feature constructor; it stays NaN for points built
    ''' in any other way.
    ''' </summary>
    Protected _ContourPointDistance As Double = Double.NaN
    Public Property ContourPointDistance() As Double
        Get
            Return _ContourPointDistance
        End Get
        Set(ByVal value As Double)
            _ContourPointDistance = value
            OnPropertyChanged("ContourPointDistance")
        End Set
    End Property

    Protected _DistancePlane As Double = Double.NaN
    Public Property DistancePlane() As Double
        Get
            Return _DistancePlane
        End Get
        Set(ByVal value As Double)
            _DistancePlane = value
            OnPropertyChanged("DistancePlane")
        End Set
    End Property

    ''' <summary>
    ''' First of three scans kept for display. AnalyzePointsOnCADInSingleDirection sets only this
    ''' one. AnalyzePointsOnCADInTwoDirections sets all three, and each later scan is centred on the
    ''' previous one's highest point.
    ''' </summary>
    Protected _GrobAnalyzeCADSectionView As AnalyzeCADSectionView
    Public Property GrobAnalyzeCADSectionView() As AnalyzeCADSectionView
        Get
            Return _GrobAnalyzeCADSectionView
        End Get
        Set(ByVal value As AnalyzeCADSectionView)
            _GrobAnalyzeCADSectionView = value
            OnPropertyChanged("GrobAnalyzeCADSectionView")
        End Set
    End Property
    Protected _MittelAnalyzeCADSectionView As AnalyzeCADSectionView
    Public Property MittelAnalyzeCADSectionView() As AnalyzeCADSectionView
        Get
            Return _MittelAnalyzeCADSectionView
        End Get
        Set(ByVal value As AnalyzeCADSectionView)
            _MittelAnalyzeCADSectionView = value
            OnPropertyChanged("MittelAnalyzeCADSectionView")
        End Set
    End Property
    Protected _FeinAnalyzeCADSectionView As AnalyzeCADSectionView
    Public Property FeinAnalyzeCADSectionView() As AnalyzeCADSectionView
        Get
            Return _FeinAnalyzeCADSectionView
        End Get
        Set(ByVal value As AnalyzeCADSectionView)
            _FeinAnalyzeCADSectionView = value
            OnPropertyChanged("FeinAnalyzeCADSectionView")
        End Set
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Leaves every field at its declared default: Status is UNKNOWN, the NaN distances stay NaN,
    ''' and there is no command, UID or feature.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the name, coordinates, vector, DistanceToFeature and the UID and Cmd references. It
    ''' does not copy VWFeature, Status, the slice or the linked points. It never creates a start
    ''' point of its own, which lets the coordinate constructor below call it without recursing. A
    ''' Nothing argument fails on its first access, shows a message box and leaves the new object at
    ''' its defaults.
    ''' </summary>
    Public Sub New(_CADPointView As CADPointView)
        Try
            _Name = _CADPointView.Name
            _X = _CADPointView.X
            _Y = _CADPointView.Y
            _Z = _CADPointView.Z
            _I = _CADPointView.I
            _J = _CADPointView.J
            _K = _CADPointView.K
            UID = _CADPointView.UID
            Cmd = _CADPointView.Cmd
            DistanceToFeature = _CADPointView.DistanceToFeature
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - Sub New(0)", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a UID from the command, so the command must be usable at construction time. If it is
    ''' not, the exception is shown and UID, Cmd and the start point stay unset. The start point is
    ''' a copy of this point with a suffix added to its name, so "P1" becomes
    ''' "P1_StartPointForSearch".
    ''' </summary>
    Public Sub New(ID As String, dX As Double, dY As Double, dZ As Double, dI As Double, dJ As Double, dK As Double, ByRef _Cmd As PCDLRN.Command)
        Try
            _Name = ID
            _X = dX
            _Y = dY
            _Z = dZ
            _I = dI
            _J = dJ
            _K = dK
            UID = New ClsUID(_Cmd)
            Cmd = _Cmd
            _StartPointForSearchOnCADView = New CADPointView(Me)
            _StartPointForSearchOnCADView.Name &= "_StartPointForSearch"
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - Sub New(1)", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the name, nominal position and vector from the feature's THEO values and the command
    ''' from PCDCmd. No UID is built, so Command_WriteVP does nothing for such a point.
    ''' </summary>
    Public Sub New(_VWFeature As ClsVWFeature)
        Try
            VWFeature = _VWFeature
            _Name = _VWFeature.ID
            _X = _VWFeature.THEO.X
            _Y = _VWFeature.THEO.Y
            _Z = _VWFeature.THEO.Z
            _I = _VWFeature.THEO.I
            _J = _VWFeature.THEO.J
            _K = _VWFeature.THEO.K
            Cmd = _VWFeature.PCDCmd
            _ContourPointDistance = _VWFeature.Distance
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - Sub New(3)", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the coordinate constructor but takes a Point and a Vektor3 and creates no start
    ''' point. The search methods use it for their intermediate and result points.
    ''' </summary>
    Public Sub New(ID As String, _Point As Point, _Vector As Vektor3, ByRef _Cmd As PCDLRN.Command)
        Try
            _Name = ID
            _X = _Point.X
            _Y = _Point.Y
            _Z = _Point.Z
            _I = _Vector.I
            _J = _Vector.J
            _K = _Vector.K
            UID = New ClsUID(_Cmd)
            Cmd = _Cmd
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - Sub New(1)", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Built once on first access and cached. The single parameter is cast twice: to CadSliceView,
    ''' which drives the search, and to List(Of CADPointView), which receives the results. Whichever
    ''' cast does not match yields Nothing.
    ''' </summary>
    Private _Command_ComputeHit As RelayCommand
    Public ReadOnly Property Command_ComputeHit() As RelayCommand
        Get
            If _Command_ComputeHit Is Nothing Then
                _Command_ComputeHit = New RelayCommand(
                        Sub(obj)
                            Try
                                Me.CadSliceViewFromESF = TryCast(obj, CadSliceView)
                                ' Cleared before anything can fail, so only a complete run can set
                                ' it to True again.
                                Me.IsReadyForUpdate = False

                                Dim _CadPointViewList As List(Of CADPointView) = TryCast(obj, List(Of CADPointView))

                                ' Exceptions thrown here and below end in the catch at the bottom.
                                ' It shows a message box and leaves the result properties as far
                                ' as they had been updated.
                                If Me.Cmd Is Nothing Then
                                    Throw New Exception("Me.Cmd Is Nothing")
                                End If

                                Dim Commands As PCDLRN.Commands = Me.Cmd.Parent

                                ' From here on, the point is tied to the command that is current
                                ' in the part program, and points created below inherit this
                                ' command.
                                Me.Cmd = Commands.CurrentCommand

                                ' Commands.Parent is the part program, whose CadModel serves every
                                ' projection and intersection of this run.
                                Dim CAD As PCDLRN.CadModel = Commands.Parent.CadModel

                                ' Without a feature the run stops here, after IsReadyForUpdate was
                                ' cleared and Cmd was replaced.
                                If Me.VWFeature Is Nothing Then
                                    Exit Sub
                                End If

                                Dim _PointOnFeature As Point = New Point(Me.X, Me.Y, Me.Z)
                                Dim _SurfVectorOnFeature As Vektor3 = New Vektor3(Me.I, Me.J, Me.K)

                                Dim SearchStartPoint As Point


                                ' The search start depends on the feature's MP. VWAA starts at the
                                ' point itself, VWBK at the R1 runout point found on CAD, and
                                ' every other MP at the point shifted back by R1's
                                ' RunoutPointDeltaView point. Example: a point at (100, 50, 20)
                                ' with a delta of (0.5, 0, -0.2) starts at (99.5, 50, 20.2).
                                Select Case Me.VWFeature.MP
                                    Case "VWAA"
                                        SearchStartPoint = _PointOnFeature
                                    Case "VWBK"
                                        SearchStartPoint = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView.Point
                                    Case Else
                                        SearchStartPoint = _PointOnFeature - Me.CadSliceViewFromESF.R1.RunoutPointDeltaView.Point
                                End Select

                                ' Recorded before the projection onto the section-cut plane
                                ' further down, so the start stored here is the unprojected one.
                                Me.StartPointForSearchOnCADView = New CADPointView(Me.Name & "_StartPointForSearch", SearchStartPoint, _SurfVectorOnFeature, Me.Cmd)
                                Dim _ComputedPointOnCAD As New List(Of CADPointView)
                                Dim _DistanceFromEdge = Me.VWFeature.Distance
                                Dim _CadHits = SharedSettingsView.CadHits
                                Dim _PointOnCadAll As New List(Of CADPointView)

                                '#### VWAA Computation ####
                                If Me.VWFeature.MP = "VWAA" Then
                                    ' VWAA first intersects the CAD along the point's own vector
                                    ' within MaxCadSearch. A hit is kept both as
                                    ' ComputedPointOnCAD and in the list handed back at the end.
                                    ' The DesiredPoint switch below may still replace
                                    ' ComputedPointOnCAD.
                                    Me.ComputedPointOnCAD = IntersectForPointAAOnCad(Name & "_INTERSECTED", SharedSettingsView.MaxCadSearch, SearchStartPoint, _SurfVectorOnFeature, CAD)
                                    If Me.ComputedPointOnCAD IsNot Nothing Then
                                        _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                    End If
                                End If


                                Dim RunoutPoint As oRunoutPoint = Nothing
                                Dim _PlaneVector As Vektor3 = Nothing
                                Dim _DirectionVector As Vektor3 = Nothing
                                Dim _SectionCutPlane As Plane = Nothing

                                ' With an R1 runout point on CAD, the section-cut plane passes
                                ' through that runout point with its plane vector as normal. The
                                ' search direction is the unit cross product of the plane vector
                                ' and the surface vector, so it is perpendicular to both and lies
                                ' in the cut plane. Example: plane vector (0, 1, 0) and surface
                                ' vector (0, 0, 1) give (1, 0, 0).
                                If CadSliceViewFromESF IsNot Nothing AndAlso CadSliceViewFromESF.R1.RunoutPointFromCADView IsNot Nothing Then
                                    RunoutPoint = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView.RunoutPoint
                                    _PlaneVector = RunoutPoint.PlaneVector
                                    _DirectionVector = Vektor3.Cross(_PlaneVector, _SurfVectorOnFeature).Normalize
                                    _SectionCutPlane = New Plane(RunoutPoint.Point, _PlaneVector)

                                    ' Moving the start into the cut plane keeps every following
                                    ' search inside the section. Without an R1 runout point the
                                    ' start stays as computed above, and the plane, direction and
                                    ' runout variables stay Nothing.
                                    SearchStartPoint = Point3.ProjectPointToPlane(SearchStartPoint, _SectionCutPlane)
                                End If

                                ' Each strategy below adds its own analysis sections, so the
                                ' collection is emptied first and afterwards shows this run only.
                                AnalyzeCADSectionObservableCollection.Clear()

                                Select Case Me.VWFeature.DesiredPoint
                                    Case "DP1", "PPP1"
                                        If Me.VWFeature.MP = "VWBF" Then
                                            ' For VWBF, the surface vector itself serves as the
                                            ' search vector for the three-stage highest-point
                                            ' scan.
                                            Dim _DirectionVectorHlp = _SurfVectorOnFeature
                                            Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                        Else
                                            ' Other MPs first try the nominal position derived
                                            ' from R1's runout point. If the projection or the
                                            ' limits reject it, the fallback walks along the CAD
                                            ' from the runout point, against its edge vector, in
                                            ' steps of TresholdCADUpdate until the path length
                                            ' reaches the feature's Distance.
                                            If Me.IsPointOnCADComputable(Me.ComputedPointOnCAD, Me.CadSliceViewFromESF, Me.CadSliceViewFromESF.R1.RunoutPointFromCADView, Me.VWFeature, CAD) = True Then
                                                _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                            Else
                                                _DirectionVector = RunoutPoint.EdgeVector
                                                SearchStartPoint = RunoutPoint.Point
                                                _DirectionVector = _DirectionVector * -1
                                                Me.ComputedPointOnCAD = Me.FindPointsOnCadByDistance("ByDistance_", Me.VWFeature.Distance, SharedSettingsView.TresholdCADUpdate, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, CAD, _PointOnCadAll, False)
                                            End If
                                        End If

                                    Case "DP2", "PPP2"
                                        Select Case Me.VWFeature.MP
                                            ' VWBH scans for the highest point and uses the runout
                                            ' edge vector as the search vector.
                                            Case "VWBH"
                                                Dim _DirectionVectorHlp = RunoutPoint.EdgeVector
                                                Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                            Case "VWBK"
                                                ' VWBK needs no CAD query. The point is offset from
                                                ' the R1 runout point, and the result also goes into
                                                ' the list handed back at the end.
                                                Me.ComputedPointOnCAD = ComputeDP2orPPP2forBK(CadSliceViewFromESF.R1.RunoutPointFromCADView, Me.VWFeature)
                                                _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                            Case "VWBA", "VWBD", "VWBM", "VWBN"
                                                ' These MPs check against the R2 runout point
                                                ' instead of R1. The fallback walk is the same as
                                                ' for DP1 but starts at R2's runout point and runs
                                                ' against R2's edge vector.
                                                Dim RunoutPointFromCADView = Me.CadSliceViewFromESF.R2.RunoutPointFromCADView
                                                If Me.IsPointOnCADComputable(Me.ComputedPointOnCAD, Me.CadSliceViewFromESF, RunoutPointFromCADView, Me.VWFeature, CAD) = True Then
                                                    _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                                Else
                                                    Dim _SurfaceVectorOnFeature = RunoutPointFromCADView.RunoutPoint.EdgeVector
                                                    _DirectionVector = RunoutPointFromCADView.RunoutPoint.EdgeVector
                                                    SearchStartPoint = RunoutPointFromCADView.RunoutPoint.Point
                                                    _DirectionVector = _DirectionVector * -1
                                                    Me.ComputedPointOnCAD = Me.FindPointsOnCadByDistance("ByDistance_", Me.VWFeature.Distance,
                             SharedSettingsView.TresholdCADUpdate,
                             SearchStartPoint,
                             _SurfVectorOnFeature, _PlaneVector, _DirectionVector, CAD, _PointOnCadAll, False)
                                                End If

                                            Case "VWBP"
                                                Dim RunoutPointFromCADView = Me.CadSliceViewFromESF.R2.RunoutPointFromCADView
                                                ' Exit Select leaves only this inner switch, so
                                                ' without an R2 runout point ComputedPointOnCAD
                                                ' keeps the value it had when the run began.
                                                If RunoutPointFromCADView Is Nothing = True Then Exit Select
                                                If Me.IsPointOnCADComputable(Me.ComputedPointOnCAD, Me.CadSliceViewFromESF, RunoutPointFromCADView, Me.VWFeature, CAD) = True Then
                                                    _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                                Else
                                                    Dim _DirectionVectorHlp = RunoutPointFromCADView.RunoutPoint.EdgeVector
                                                    Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                                End If

                                            Case "VWBF"
                                                Dim RunoutPointFromCADView = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView
                                                If Me.IsPointOnCADComputable(Me.ComputedPointOnCAD, Me.CadSliceViewFromESF, RunoutPointFromCADView, Me.VWFeature, CAD) = True Then
                                                    _ComputedPointOnCAD.Add(Me.ComputedPointOnCAD)
                                                Else
                                                    Dim _DirectionVectorHlp = RunoutPointFromCADView.RunoutPoint.EdgeVector
                                                    Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                                End If

                                            ' An unknown MP for DP2 is reported through the catch,
                                            ' which leaves IsReadyForUpdate False.
                                            Case Else
                                                Throw New Exception("Unsupported ESF" + vbCrLf + vbCrLf +
    Me.VWFeature.MP + " " + Me.VWFeature.DesiredPoint)
                                        End Select

                                    Case "DP3"
                                        Select Case Me.VWFeature.MP
                                            Case "VWBD"
                                                ' VWBD builds DP3 from the planes of the sibling DP1
                                                ' and DP2 points, cut with R1's section plane. The
                                                ' other listed MPs scan for the highest point along
                                                ' the surface vector.
                                                _SectionCutPlane = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView.RunoutPoint.GetSectionCutPlane()
                                                Me.ComputedPointOnCAD = ComputeDP3ForBD(_SectionCutPlane)
                                            Case "VWBH", "VWBM", "VWBN"
                                                Dim _DirectionVectorHlp = _SurfVectorOnFeature
                                                Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                            Case Else
                                                Throw New Exception("Now yet supported for DP3: " + Me.VWFeature.MP)
                                        End Select

                                    Case "DP4"
                                        Select Case Me.VWFeature.MP
                                            Case "VWBH"
                                                Dim _DirectionVectorHlp = _SurfVectorOnFeature
                                                Me.ComputedPointOnCAD = AnalyzePointsOnCADInTwoDirections(_CadHits, SearchStartPoint, _SurfVectorOnFeature, _PlaneVector, _DirectionVector, Me.Cmd, _DirectionVectorHlp)
                                            Case "VWBN"
                                                _SectionCutPlane = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView.RunoutPoint.GetSectionCutPlane()
                                                ' VWBN builds DP4 from the sibling DP2 and DP3
                                                ' planes. ComputeDP4ForBN returns Nothing when
                                                ' either sibling is missing.
                                                Me.ComputedPointOnCAD = ComputeDP4ForBN(_SectionCutPlane)
                                            Case Else
                                                Throw New Exception("Now yet supported for DP4: " + Me.VWFeature.MP)
                                        End Select

                                    Case "DP5"
                                        Select Case Me.VWFeature.MP

                                            Case "VWBP"
                                                _SectionCutPlane = Me.CadSliceViewFromESF.R1.RunoutPointFromCADView.RunoutPoint.GetSectionCutPlane()
                                                ' The sibling list is wrapped in a
                                                ' ListCollectionView because ComputeDP5ForBP reads
                                                ' its points from a collection view.
                                                Me.ComputedPointOnCAD = ComputeDP5ForBP(New ListCollectionView(Me.ComputedCADPoinViewList), _SectionCutPlane)
                                            Case Else
                                                Throw New Exception("Now yet supported for DP5: " + Me.VWFeature.MP)
                                        End Select

                                    ' An empty or missing DesiredPoint is accepted without an
                                    ' error, so a VWAA point without one keeps its intersection
                                    ' result. Any other value is reported as unsupported.
                                    Case Else
                                        If String.IsNullOrEmpty(Me.VWFeature.DesiredPoint) = False Then

                                            Throw New Exception("Unsupported point type" + vbCrLf + vbCrLf +
                                                    Me.VWFeature.MP + " " + Me.VWFeature.DesiredPoint)

                                        End If

                                End Select


                                ' IsReadyForUpdate follows the Status currently held by this
                                ' instance, so ON_BORDER and ON_BERRIT block the update while
                                ' every other status allows it.
                                If Me.ComputedPointOnCAD IsNot Nothing Then

                                    Select Case Me.Status
                                        Case Enumerations.ENUM_POINTSTATUS.ON_BORDER, Enumerations.ENUM_POINTSTATUS.ON_BERRIT
                                            Me.IsReadyForUpdate = False
                                        Case Else
                                            Me.IsReadyForUpdate = True
                                    End Select

                                    ' Copying the feature onto the result lets the DP3, DP4 and
                                    ' DP5 computations of other points recognise it by
                                    ' DesiredPoint later.
                                    Me.ComputedPointOnCAD.VWFeature = VWFeature

                                    ' _SectionCutPlane exists only when R1 had a CAD runout point
                                    ' or a DP3, DP4 or DP5 branch set it. Otherwise the result
                                    ' keeps its stored value.
                                    If _SectionCutPlane IsNot Nothing Then
                                        Me.ComputedPointOnCAD.DistanceSectionCutPlane = Point3.DistancePointPlane(Me.ComputedPointOnCAD.Point, _SectionCutPlane)
                                    End If


                                    ' Distances are measured against the feature's nominal THEO
                                    ' point. Example: result (10.2, 5, 3) against nominal (10, 5,
                                    ' 3.1) gives dX 0.2, dY 0, dZ -0.1 and DistanceToFeature about
                                    ' 0.224.
                                    Me.ComputedPointOnCAD.DistanceToFeature = (Me.ComputedPointOnCAD.Point - Me.VWFeature.THEO.Point).Lenght
                                    Me.ComputedPointOnCAD.ComputeDistanceOnCoordinates(Me.VWFeature.THEO.Point)


                                    ' The WinkelZwischen value between the result's vector and
                                    ' this point's own vector is stored on the result.
                                    Me.ComputedPointOnCAD.AngleChange = Vektor3.WinkelZwischen(Me.ComputedPointOnCAD.Vector, Me.Vector)
                                End If

                                ' Only results added to the local list reach the caller's list:
                                ' the VWAA intersection, an accepted IsPointOnCADComputable
                                ' candidate and the VWBK offset point. Results of the
                                ' highest-point scans, the walk by distance and the DP3, DP4 and
                                ' DP5 constructions stay in ComputedPointOnCAD only.
                                If _CadPointViewList Is Nothing = False Then
                                    For Each ComputedCADPointView In _ComputedPointOnCAD
                                        _CadPointViewList.Add(ComputedCADPointView)
                                    Next
                                End If

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CADPointView - Command_ComputeHit()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            ' The command can always execute; its preconditions are checked inside
                            ' the action.
                            Return True
                        End Function)
            End If
            Return _Command_ComputeHit
        End Get
    End Property

    Private _Command_ResetContourPointsList As RelayCommand
    Public ReadOnly Property Command_ResetContourPointsList() As RelayCommand
        Get
            If _Command_ResetContourPointsList Is Nothing Then
                _Command_ResetContourPointsList = New RelayCommand(
                        Sub()
                            Try
                                Dim _CadPointsViewList As New List(Of CADPointView)
                                Dim _CadPointsObservableCollection As New ObservableCollection(Of CADPointView)(_CadPointsViewList)

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "ViewModel_MainWindow - Command_CADSlice()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
            End If
            Return _Command_ResetContourPointsList
        End Get
    End Property

    Private _Command_ResetAllCADPointsList As RelayCommand
    Public ReadOnly Property Command_ResetAllCADPointsList() As RelayCommand
        Get
            If _Command_ResetAllCADPointsList Is Nothing Then
                _Command_ResetAllCADPointsList = New RelayCommand(
                        Sub()
                            Try
                                ' List, observable collection and default view are replaced
                                ' together, so bindings to AnalyzeCADSectionListCollectionView see
                                ' an empty collection. The ObservableCollection constructor copies
                                ' the list's items, so clearing only the list would not reach the
                                ' bound collection.
                                Me.AnalyzeCADSectionViewList = New List(Of AnalyzeCADSectionView)
                                Me.AnalyzeCADSectionObservableCollection = New ObservableCollection(Of AnalyzeCADSectionView)(Me.AnalyzeCADSectionViewList)
                                ' For an ObservableCollection, GetDefaultView returns a
                                ' ListCollectionView, so the TryCast yields the view.
                                Me.AnalyzeCADSectionListCollectionView = TryCast(CollectionViewSource.GetDefaultView(Me.AnalyzeCADSectionObservableCollection), ListCollectionView)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CADPointView - Command_ResetAllCADPointsList()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
            End If
            Return _Command_ResetAllCADPointsList
        End Get
    End Property


    ''' <summary>
    ''' Writes this point's name, coordinates and vector into the part program as a new vector
    ''' point, placed right after the command the point belongs to.
    ''' </summary>
    Private _Command_WriteVP As RelayCommand
    Public ReadOnly Property Command_WriteVP() As RelayCommand
        Get
            If _Command_WriteVP Is Nothing Then
                _Command_WriteVP = New RelayCommand(
                        Sub(obj)
                            Try
                                ' Both the command and its UID are needed, because the command is
                                ' looked up again through UID.Hi and UID.Lo. Cmd itself may have
                                ' been switched to the current command by Command_ComputeHit.
                                If Me.Cmd Is Nothing Then Exit Sub
                                If Me.UID Is Nothing Then Exit Sub
                                Dim Commands As PCDLRN.Commands = Me.Cmd.Parent
                                Me.Cmd = Commands.FindByUniqueID(Me.UID.Hi, Me.UID.Lo)
                                ' The insertion point is set first so the new vector point lands
                                ' directly after the looked-up command.
                                Commands.InsertionPointAfter(Me.Cmd)
                                Dim Command As PCDLRN.Command = Write.AddAVectorPointtoThePP(Me.Name, Me.X, Me.Y, Me.Z, Me.I, Me.J, Me.K, Me.Cmd)
                                Dim addeduid As New ClsUID(Command)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "CADPointView - Command_WriteVP()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function)
            End If
            Return _Command_WriteVP
        End Get
    End Property

#End Region

#Region "Sub New Auftrag"

    ''' <summary>
    ''' Runs one scan of width 2 × MaxCadSearch around _Point and returns its HighestPointOnCAD,
    ''' renamed with " (Highest)". The section is appended without clearing the collection. If the
    ''' scan yields no highest point, renaming it fails, a message box appears and Nothing is
    ''' returned with Status unchanged.
    ''' </summary>
    Public Function AnalyzePointsOnCADInSingleDirection(_Point As Point,
                                          _SurfaceVector As Vektor3,
                                          _PlaneVector As Vektor3,
                                          _DirectionVector As Vektor3,
                                          _Cmd As Command,
                                          _SearchVector As Vektor3) As CADPointView

        Dim ComputedPointOnCADGrob As CADPointView = Nothing

        Try

            Dim SearchStartPoint As Point


            Dim CAD As PCDLRN.CadModel = _Cmd.Application.ActivePartProgram.CadModel

            ' Erstelle die List(of) of CADPointView
            Dim _PointOnCadAllGrob As New List(Of CADPointView)


            Dim _SearchDistance = SharedSettingsView.MaxCadSearch * 2
            Dim _CadHits As Integer
            'Grob
            Me.GrobAnalyzeCADSectionView = New ViewModel.AnalyzeCADSectionView("Grob", _SearchDistance, _CadHits, _Point, _SurfaceVector, _PlaneVector, _DirectionVector, _SearchVector, _Cmd)


            Me.AnalyzeCADSectionObservableCollection.Add(Me.GrobAnalyzeCADSectionView)

            ComputedPointOnCADGrob = Me.GrobAnalyzeCADSectionView.HighestPointOnCAD
            ComputedPointOnCADGrob.Name = Me.Name & " (Highest)"
            Me.Status = Enumerations.ENUM_POINTSTATUS.HIGHEST_POINT


        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - AnalyzePointsOnCADInSingleDirection()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedPointOnCADGrob

    End Function
    'Ich schicke einen HighestPoint_CadPoint zurück.
    Public Function AnalyzePointsOnCADInTwoDirections(_CADHits As Double,
                                                      _Point As Point,
                                                      _SurfaceVector As Vektor3,
                                                      _PlaneVector As Vektor3,
                                                      _DirectionVector As Vektor3,
                                                      _Cmd As Command,
                                                      _SearchVector As Vektor3) As CADPointView

        ' Narrows the search in three stages. The first scan covers 2 × MaxCadSearch around
        ' _Point. The second is centred on the first scan's highest point and covers 4 × the first
        ' scan's StepWidth, and the third does the same relative to the second. Example:
        ' MaxCadSearch 5 gives a width of 10; with a StepWidth of 1 the second scan covers 4, and
        ' with a second StepWidth of 0.4 the third covers 1.6. The returned point is the third
        ' scan's highest point, renamed with "_HIGHEST".
        Dim ComputedPointOnCADFein As CADPointView = Nothing

        Try

            Dim CAD As PCDLRN.CadModel = _Cmd.Application.ActivePartProgram.CadModel

            ' Erstelle die List(of) of CADPointView
            Dim _PointOnCadAllGrob As New List(Of CADPointView)

            Dim _SearchDistance = SharedSettingsView.MaxCadSearch * 2
            Me.GrobAnalyzeCADSectionView = New ViewModel.AnalyzeCADSectionView("Grob", _SearchDistance, _CADHits, _Point, _SurfaceVector, _PlaneVector, _DirectionVector, _SearchVector, _Cmd)


            Dim _SearchDistance1 = Me.GrobAnalyzeCADSectionView.StepWidth * 2
            ' A missing highest point in an earlier scan throws here, so none of the three
            ' sections is added and Nothing is returned.
            Me.MittelAnalyzeCADSectionView = New ViewModel.AnalyzeCADSectionView("Mittel", 2 * _SearchDistance1, _CADHits, Me.GrobAnalyzeCADSectionView.HighestPointOnCAD.Point, _SurfaceVector, _PlaneVector, _DirectionVector, _SearchVector, _Cmd)

            Dim _SearchDistance2 = Me.MittelAnalyzeCADSectionView.StepWidth * 2
            Me.FeinAnalyzeCADSectionView = New ViewModel.AnalyzeCADSectionView("Fein", 2 * _SearchDistance2, _CADHits, Me.MittelAnalyzeCADSectionView.HighestPointOnCAD.Point, _SurfaceVector, _PlaneVector, _DirectionVector, _SearchVector, _Cmd)

            ' The sections are added only after all three scans succeeded, in order of decreasing
            ' width.
            Me.AnalyzeCADSectionObservableCollection.Add(Me.GrobAnalyzeCADSectionView)
            Me.AnalyzeCADSectionObservableCollection.Add(Me.MittelAnalyzeCADSectionView)
            Me.AnalyzeCADSectionObservableCollection.Add(Me.FeinAnalyzeCADSectionView)

            ComputedPointOnCADFein = Me.FeinAnalyzeCADSectionView.HighestPointOnCAD
            ComputedPointOnCADFein.Name = Me.Name & "_HIGHEST"
            Me.Status = Enumerations.ENUM_POINTSTATUS.HIGHEST_POINT


        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - AnalyzePointsOnCADInTwoDirections()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedPointOnCADFein


    End Function

    ''' <summary>
    ''' Determines if the point on CAD is in defined limit to be computed.
    ''' There are two possible cases::
    ''' -Computation on a flat surface
    ''' -Computation on a curved surface
    ''' </summary>
    ''' <param name="_ComputedCADPointView"></param>
    ''' <param name="_CadSliceView"></param>
    ''' <param name="_RunoutPointFromCADView"></param>
    ''' <param name="_VWFeature"></param>
    ''' <param name="CAD"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPointOnCADComputable(ByRef _ComputedCADPointView As CADPointView,
                                          _CadSliceView As CadSliceView,
                                          _RunoutPointFromCADView As RunoutPointView,
                                          _VWFeature As ClsVWFeature,
                                          CAD As CadModel) As Boolean

        ' On success the method replaces _ComputedCADPointView, sets Status to ON_FLAT_SURFACE and
        ' returns True. Otherwise the reference is untouched and Status keeps its value. Unless an
        ' exception occurs first, the NOMINAL point, the PROJECTED point and, if accepted, the
        ' FLAT point are shown together as one section.
        Dim IsOK As Boolean = False

        Try
            ' The runout view must not be Nothing. The nominal point computed next lies Distance
            ' against its edge vector: runout point (0, 0, 0), edge vector (1, 0, 0) and Distance
            ' 3 give (-3, 0, 0).
            Dim _OriginalRunoutPoint As oRunoutPoint = _RunoutPointFromCADView.RunoutPoint
            Dim Command As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand
            Dim _CADPointViewCollection As New List(Of CADPointView)

            '#########################################################################################################
            'Hier wird aus der Distanz und dem Wissen über den Normalenvektor auf dem Runout CAD Wert der 
            ' theoretische punkt errechnet.
            Dim NominalPointFromRunoutPoint As Point = _OriginalRunoutPoint.Point + (_VWFeature.Distance * -_OriginalRunoutPoint.EdgeVector).ToPoint

            Dim CurrentCADPoint As New VectorPoint
            '#########################################################################################################
            'Create the CadPoint View object
            _CADPointViewCollection.Add(New CADPointView(Me.Name + "_NOMINAL", NominalPointFromRunoutPoint.X, NominalPointFromRunoutPoint.Y, NominalPointFromRunoutPoint.Z, _OriginalRunoutPoint.SurfaceVector.I, _OriginalRunoutPoint.SurfaceVector.J, _OriginalRunoutPoint.SurfaceVector.K, Command))

            Dim CADResult As ENUM_CAD_RESULT

            ' The projection searches surfaces without boundary limits and writes the foot point
            ' and its surface vector into CurrentCADPoint. The PROJECTED point is recorded whether
            ' or not the projection hit.
            Dim theCadHandle = CAD.GetEmptyCadHandle

            '##########  Project the Nominal Point to Surface  #########################################################
            CADResult = CAD.CADProjectPoint(NominalPointFromRunoutPoint.X, NominalPointFromRunoutPoint.Y, NominalPointFromRunoutPoint.Z,
               Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
               Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
               Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY, CurrentCADPoint.Point.X, CurrentCADPoint.Point.Y, CurrentCADPoint.Point.Z, CurrentCADPoint.Vector.I, CurrentCADPoint.Vector.J, CurrentCADPoint.Vector.K, theCadHandle)

            'Das Projektions-Ergebnis als Punkt/Richtungspaar verpacken
            _CADPointViewCollection.Add(New CADPointView(Me.Name + "_PROJECTED", CurrentCADPoint.Point.X, CurrentCADPoint.Point.Y, CurrentCADPoint.Point.Z, CurrentCADPoint.Vector.I, CurrentCADPoint.Vector.J, CurrentCADPoint.Vector.K, Me.Cmd))
            '#########################################################################################################

            If CADResult = Enums.ENUM_CAD_RESULT.HIT Then
                'Replace the original CadVector with the HitVector to get the angle into the normal of the feature.
                CurrentCADPoint.Vector = Vektor3.GetOrthoganalProjectedVector(_OriginalRunoutPoint.SurfaceVector, CurrentCADPoint.Vector)


                'Compute the Angle of the new CADPoint
                Dim AngleOfPointCadToRunoutPoint = Vektor3.WinkelZwischen(CurrentCADPoint.Vector, _OriginalRunoutPoint.SurfaceVector)

                'Compute the Distance of the new CADPoint to the nominal Runout Point
                Dim DistancePointCadToNominalFromCADRunout = (CurrentCADPoint.Point - NominalPointFromRunoutPoint).Lenght

                'Check if the defined limits are ok and then accept the new CadPoint
                If _
                    AngleOfPointCadToRunoutPoint <= SharedSettingsView.TresholdAngle AndAlso
                    DistancePointCadToNominalFromCADRunout - _VWFeature.Distance <= SharedSettingsView.TresholdDistance Then

                    'Accept the new CadPoint
                    _ComputedCADPointView = _
                        New CADPointView(Me.Name + "_FLAT", CurrentCADPoint.Point.X, CurrentCADPoint.Point.Y, CurrentCADPoint.Point.Z, CurrentCADPoint.Vector.I, _
                                            CurrentCADPoint.Vector.J, CurrentCADPoint.Vector.K, Me.Cmd)

                    ' Reached only on a HIT whose re-aligned vector is within TresholdAngle of the
                    ' runout surface vector, and whose distance to the nominal point minus the
                    ' feature's Distance is at most TresholdDistance. The difference is signed.
                    ' Example: with Distance 3 and TresholdDistance 0.1, a projected point 0.5
                    ' from the nominal gives -2.5 and passes, and only distances beyond 3.1 fail.
                    IsOK = True
                    Me.Status = Enumerations.ENUM_POINTSTATUS.ON_FLAT_SURFACE
                    _CADPointViewCollection.Add(_ComputedCADPointView)

                End If
            End If
            '#########################################################################################################

            Dim AnalyzeCADSection As New AnalyzeCADSectionView("ComputedPoints", _CADPointViewCollection, Command, -99.0, -99.0)
            ' The section receives -99.0 in the two positions where FindPointsOnCadByDistance
            ' passes its step and target distances.
            Me.AnalyzeCADSectionObservableCollection.Add(AnalyzeCADSection)

        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + Me.Name, "CADPointView - IsPointOnCADComputable()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return IsOK
    End Function


    ''' <summary>
    ''' Returns a new list holding the same objects in reverse order; an empty input gives an empty
    ''' list.
    ''' </summary>
    Private Function RevertCadPointList(CadPointViewList As List(Of CADPointView)) As List(Of CADPointView)
        Dim RevertedCADPoinViewList As New List(Of CADPointView)

        Try

            For i As Integer = CadPointViewList.Count - 1 To 0 Step -1
                RevertedCADPoinViewList.Add(CadPointViewList(i))
            Next

            Return RevertedCADPoinViewList
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - RevertCadPointList()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Derives the VWBK point without a CAD query: the runout point is moved Distance against its
    ''' surface vector, and the result carries the edge vector as its own vector. Example: runout
    ''' (10, 0, 0), surface vector (0, 0, 1) and Distance 2 give (10, 0, -2).
    ''' </summary>
    Private Function ComputeDP2orPPP2forBK(_RunoutPointFromCADView As RunoutPointView, _VWFeature As ClsVWFeature) As CADPointView
        Dim ComputedCADPoinView As CADPointView = Nothing

        Try
            'Point and Surfacevektor of the critical Kante
            Dim _PointOnRunoutCAD As Point = _RunoutPointFromCADView.Point
            Dim _SurfaceVectorOnRunoutCAD As Vektor3 = _RunoutPointFromCADView.SurfaceVectorView.Vector
            Dim _EdgeVectorOnRunoutCAD As Vektor3 = _RunoutPointFromCADView.EdgeVectorView.Vector

            Dim computedPoint As Point = _PointOnRunoutCAD + (_VWFeature.Distance * -_SurfaceVectorOnRunoutCAD).ToPoint

            ComputedCADPoinView = New CADPointView(Me.Name + "_COMP", computedPoint.X, computedPoint.Y, computedPoint.Z, _EdgeVectorOnRunoutCAD.I, _EdgeVectorOnRunoutCAD.J, _EdgeVectorOnRunoutCAD.K, Me.Cmd)


            Dim ComputedPointViewList As New List(Of CADPointView)
            ComputedPointViewList.Add(ComputedCADPoinView)

            ' The single result is shown as its own section, with the same -99.0 arguments as in
            ' IsPointOnCADComputable.
            Dim AnalyzeCADSection As New AnalyzeCADSectionView("ComputedPoints", ComputedPointViewList, Me.Cmd, -99.0, -99.0)
            Me.AnalyzeCADSectionObservableCollection.Add(AnalyzeCADSection)
            Me.Status = Enumerations.ENUM_POINTSTATUS.COMPUTED_POINT

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - ComputeDP2orPPP2forBK()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return ComputedCADPoinView

    End Function
    ''' <summary>
    ''' Builds DP3 as the point where the line shared by the DP1 and DP2 planes crosses the
    ''' section-cut plane. Each plane passes through a sibling point with that point's vector as
    ''' normal. Example: DP1 at (0, 0, 0) with (0, 0, 1) and DP2 at (5, 0, 0) with (1, 0, 0) share
    ''' the line x = 5, z = 0, which the plane y = 2 cuts at (5, 2, 0). The result carries the
    ''' cut-plane normal as its vector.
    ''' </summary>
    Private Function ComputeDP3ForBD(_SectionCutPlane As Plane) As CADPointView
        Dim ComputedCADPoinView As CADPointView = Nothing

        Try
            Dim DP1CADPointView As CADPointView = Nothing
            Dim DP2CADPointView As CADPointView = Nothing

            'Getting DP1 and DP2

            For Each _ComputedCADPointView In Me.ComputedCADPoinViewList
                ' Only siblings with a feature and a non-empty DesiredPoint count. A later DP1 or
                ' DP2 entry replaces an earlier one, and PPP names are not matched here.
                If _ComputedCADPointView.VWFeature Is Nothing = False AndAlso
                   String.IsNullOrEmpty(_ComputedCADPointView.VWFeature.DesiredPoint) = False Then

                    Select Case _ComputedCADPointView.VWFeature.DesiredPoint
                        Case "DP1"
                            DP1CADPointView = _ComputedCADPointView
                        Case "DP2"
                            DP2CADPointView = _ComputedCADPointView
                        Case Else
                    End Select
                End If
            Next


            ' If either sibling is missing, or either intersection returns Nothing, the method
            ' returns Nothing and Status stays unchanged.
            If DP1CADPointView Is Nothing = True OrElse DP2CADPointView Is Nothing = True Then
                Return Nothing
            End If
            Dim _PointOnLine1 = DP1CADPointView.Point
            Dim _PointOnLine2 = DP2CADPointView.Point
            Dim SurfaceVector1 = DP1CADPointView.Vector
            Dim SurfaceVector2 = DP2CADPointView.Vector

            Dim PlaneFromDP1 As New Plane(_PointOnLine1, SurfaceVector1)
            Dim PlaneFromDP2 As New Plane(_PointOnLine2, SurfaceVector2)

            Dim IntersectLineFromPlanes As New Line
            IntersectLineFromPlanes = Line.IntersetctPlanePlane(PlaneFromDP1, PlaneFromDP2)

            If IntersectLineFromPlanes IsNot Nothing Then

                'Schneide die 2 Planen für jeden X So kriege ich den DP3
                Dim IntersectPoint = Point3.IntersectLinePlane(IntersectLineFromPlanes, _SectionCutPlane)

                If IntersectPoint Is Nothing Then
                    Return Nothing
                Else
                    ComputedCADPoinView = New CADPointView(Name + "_COMP", IntersectPoint, _SectionCutPlane.Vector, Cmd)
                    Status = Enumerations.ENUM_POINTSTATUS.COMPUTED_POINT
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - ComputeDP3ForBD()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedCADPoinView
    End Function
    ''' <summary>
    ''' Same construction as ComputeDP3ForBD, but with the DP2 and DP3 siblings, giving DP4 on the
    ''' section-cut plane.
    ''' </summary>
    Private Function ComputeDP4ForBN(_SectionCutPlane As Plane) As CADPointView

        Dim ComputedCADPoinView As CADPointView = Nothing

        Try
            Dim DP2CADPointView As CADPointView = Nothing
            Dim DP3CADPointView As CADPointView = Nothing

            'Getting DP2 and DP3

            For Each _ComputedCADPointView In Me.ComputedCADPoinViewList
                If _ComputedCADPointView.VWFeature Is Nothing = False AndAlso
                   String.IsNullOrEmpty(_ComputedCADPointView.VWFeature.DesiredPoint) = False Then

                    Select Case _ComputedCADPointView.VWFeature.DesiredPoint
                        Case "DP2"
                            DP2CADPointView = _ComputedCADPointView
                        Case "DP3"
                            DP3CADPointView = _ComputedCADPointView
                        Case Else
                    End Select
                End If
            Next


            If DP2CADPointView Is Nothing = True OrElse DP3CADPointView Is Nothing = True Then
                Return Nothing
            End If
            Dim _PointOnLine1 = DP2CADPointView.Point
            Dim _PointOnLine2 = DP3CADPointView.Point
            Dim SurfaceVector1 = DP2CADPointView.Vector
            Dim SurfaceVector2 = DP3CADPointView.Vector

            Dim PlaneFromDP2 As New Plane(_PointOnLine1, SurfaceVector1)
            Dim PlaneFromDP3 As New Plane(_PointOnLine2, SurfaceVector2)

            Dim IntersectLineFromPlanes As New Line
            IntersectLineFromPlanes = Line.IntersetctPlanePlane(PlaneFromDP2, PlaneFromDP3)

            If IntersectLineFromPlanes IsNot Nothing Then

                'Schneide die 2 Planen für jeden X So kriege ich den DP4
                Dim IntersectPoint = Point3.IntersectLinePlane(IntersectLineFromPlanes, _SectionCutPlane)

                If IntersectPoint Is Nothing Then
                    Return Nothing
                Else
                    ComputedCADPoinView = New CADPointView(Name + "_COMP", IntersectPoint, _SectionCutPlane.Vector, Cmd)
                    Status = Enumerations.ENUM_POINTSTATUS.COMPUTED_POINT
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - ComputeDP4ForBN()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedCADPoinView
    End Function

    ''' <summary>
    ''' Same construction with DP2 and DP3, but the siblings are read from a collection view. Items
    ''' that are not CADPointView fail the TryCast and are skipped.
    ''' </summary>
    Private Function ComputeDP5ForBP(_CadPointsListCollectionView As ListCollectionView, _SectionCutPlane As Plane) As CADPointView
        Dim ComputedCADPoinView As CADPointView = Nothing

        Try
            Dim DP2CADPointView As CADPointView = Nothing
            Dim DP3CADPointView As CADPointView = Nothing

            'Getting DP2 and DP3


            For Each cadPoint In _CadPointsListCollectionView
                Dim _ComputedCADPointView As CADPointView = TryCast(cadPoint, CADPointView)
                If _ComputedCADPointView Is Nothing = False AndAlso _ComputedCADPointView.VWFeature Is Nothing = False AndAlso
                   String.IsNullOrEmpty(_ComputedCADPointView.VWFeature.DesiredPoint) = False Then

                    Select Case _ComputedCADPointView.VWFeature.DesiredPoint
                        Case "DP2"
                            DP2CADPointView = _ComputedCADPointView
                        Case "DP3"
                            DP3CADPointView = _ComputedCADPointView
                        Case Else
                    End Select
                End If
            Next


            If DP2CADPointView Is Nothing = True OrElse DP3CADPointView Is Nothing = True Then
                Return Nothing
            End If
            Dim _PointOnLine1 = DP2CADPointView.Point
            Dim _PointOnLine2 = DP3CADPointView.Point
            Dim SurfaceVector1 = DP2CADPointView.Vector
            Dim SurfaceVector2 = DP3CADPointView.Vector

            Dim PlaneFromDP2 As New Plane(_PointOnLine1, SurfaceVector1)
            Dim PlaneFromDP3 As New Plane(_PointOnLine2, SurfaceVector2)

            Dim IntersectLineFromPlanes As New Line
            IntersectLineFromPlanes = Line.IntersetctPlanePlane(PlaneFromDP2, PlaneFromDP3)

            If IntersectLineFromPlanes IsNot Nothing Then

                'Schneide die 2 Planen für jeden X So kriege ich den DP5
                Dim IntersectPoint = Point3.IntersectLinePlane(IntersectLineFromPlanes, _SectionCutPlane)

                If IntersectPoint Is Nothing Then
                    Return Nothing
                Else
                    ComputedCADPoinView = New CADPointView(Name + "_COMP", IntersectPoint, _SectionCutPlane.Vector, Cmd)
                    Status = Enumerations.ENUM_POINTSTATUS.COMPUTED_POINT
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - ComputeDP5ForBP()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedCADPoinView


    End Function
    ''' <summary>
    ''' Walks the list in order, summing the lengths between consecutive points, and returns the
    ''' point whose running sum lies closest to Distance; ties keep the earlier point. Each visited
    ''' point after the first gets its running sum as DistanceFromEdge and its offsets to the
    ''' feature's THEO point, so VWFeature must be set.
    ''' </summary>
    Public Function GetPointByDistance(IntersectPointsOnCad As List(Of CADPointView), Distance As Double) As CADPointView
        Dim ComputedCADPointView As CADPointView = Nothing
        Dim CADPointID As String = String.Empty

        Try
            Dim SearchDistance = Distance

            Dim Summe As Double = 0
            Dim LastDeviation As Double = 0
            ' Starts at 999.0, so the first point is taken unless its deviation is at least that
            ' large. The first point's running sum is 0.
            Dim DeviationToSearchDistance = 999.0
            Dim _CADPointView As CADPointView = Nothing


            'Suche iterativ den passenden Kantenpunkt
            For Each CADPointView In IntersectPointsOnCad

                'LastIndex ist 'The index of the CADPointView in the List 
                Dim LastIndex = IntersectPointsOnCad.IndexOf(CADPointView)

                'With LastIndex I can access the CADPoint in the List
                _CADPointView = IntersectPointsOnCad.Item(LastIndex)

                'Get the CADPoint Name
                CADPointID = CADPointView.Name

                'Check if there is a previous point available
                If LastIndex > 0 Then

                    ' The predecessor is found through IndexOf, which returns an item's first
                    ' position, so an item listed twice is measured from the predecessor of its
                    ' first occurrence.
                    Dim LastDistance = (IntersectPointsOnCad.Item(LastIndex - 1).Point - _CADPointView.Point).Lenght 'Compute the distance to the previous CAD Point

                    Summe = Summe + LastDistance 'Sum the Distance
                    _CADPointView.DistanceFromEdge = Summe
                    _CADPointView.ComputeDistanceOnCoordinates(Me.VWFeature.THEO.Point)
                End If

                Dim tmpDeviationToSearchDistance As Double = System.Math.Abs(SearchDistance - Summe) 'Compute the deviation of the real distance to the searched Distance

                'Check if the deviation is smaller to the last computed deviation
                If tmpDeviationToSearchDistance < DeviationToSearchDistance Then
                    DeviationToSearchDistance = tmpDeviationToSearchDistance
                    ComputedCADPointView = _CADPointView
                Else
                    ' Example with running sums 0, 1, 2 and 3 and Distance 2.4: the deviations
                    ' 2.4, 1.4, 0.4 and 0.6 pick the third point. On the fourth point this branch
                    ' sets the third point's DistanceFromEdge to 3 - 0.6 = 2.4.
                    ComputedCADPointView.DistanceFromEdge = Summe - tmpDeviationToSearchDistance
                End If

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + vbCrLf + CADPointID, "CADPointView - GetPointByDistance()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ComputedCADPointView
    End Function
    ''' <summary>
    ''' Treats this point with SearchDirection as a plane and returns the list point lying farthest
    ''' along that direction, marked HIGHEST_POINT. Example: from (0, 0, 0) with direction (0, 0,
    ''' 1), points at heights 0.2, 0.5 and -0.1 select the one at 0.5. An empty list or an exception
    ''' gives Nothing.
    ''' </summary>
    Public Function GetPointByVector(IntersectPointsOnCad As List(Of CADPointView), SearchDirection As Vektor3) As CADPointView
        Dim ComputedCADPointView As CADPointView = Nothing
        Dim SaveDistanceToFeature As Double
        Dim SectionCutPlane As Plane
        Try
            ' With a start value of -999.0, a point must lie above that signed distance to be
            ' chosen at all.
            SaveDistanceToFeature = -999.0
            SectionCutPlane = New Plane
            SectionCutPlane.Point = New Point(X, Y, Z)
            SectionCutPlane.Vector = SearchDirection

            For Each PointOnCAD In IntersectPointsOnCad
                'Point3.DistancePointPlane computes a result which might have a negative Value, depending on the direction of the Planevector
                Dim _DistanceToFeatureAlongVector = Point3.DistancePointPlane(PointOnCAD.Point, SectionCutPlane)
                ' A strictly greater value is required, so the first of equally far points wins.
                ' Every point that was the best at some moment keeps the
                ' DistanceToFeatureAlongVector written here.
                If _DistanceToFeatureAlongVector > SaveDistanceToFeature Then
                    SaveDistanceToFeature = _DistanceToFeatureAlongVector
                    ComputedCADPointView = PointOnCAD
                    ComputedCADPointView.DistanceToFeatureAlongVector = _DistanceToFeatureAlongVector

                End If
            Next
            If ComputedCADPointView IsNot Nothing Then ComputedCADPointView.Status = Enumerations.ENUM_POINTSTATUS.HIGHEST_POINT
            Return ComputedCADPointView
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - GetPointByVector()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


    End Function
    ''' <summary>
    ''' Probes NumberOfHits + 1 times along the surface. Each probe shoots back toward the surface
    ''' from a point that lies out along the in-plane normal, and every hit is appended to the
    ''' caller's list, which is also returned. IDs are sId followed by a number that starts at 1 for
    ''' each call and is counted by the local list. On an exception the function returns Nothing.
    ''' </summary>
    Public Function IntersectPointsOnCad(sId As String, NumberOfHits As Integer, SearchDist As Double, _PointOnCad As Point, _SurfVectorPointOnCad As Vektor3, _PlaneVector As Vektor3, _DirectionVector As Vektor3, CAD As PCDLRN.CadModel, ByRef _CADPointViewList As List(Of CADPointView)) As List(Of CADPointView)

        'Vorteil: Ich übergebe die gewünschte ID als sId.
        'Änderung: Ich übergebe gleich die Liste, der ich dann nur noch ein Element je hit aus der Schleife hinzufügen muss
        'Bedingung: Ich übergebe beim ersten Mal eine leere Liste
        'und packe alle Punkte rein
        Dim ComputedCADPoinViewList As New List(Of CADPointView)

        Try
            Dim StartPointForSearchPoint = New Point(_PointOnCad)
            Dim SearchSurfVector = New Vektor3(_SurfVectorPointOnCad)
            Dim SearchPlaneVector = New Vektor3(_PlaneVector)
            ' Step per probe. SearchDist 4 with 8 hits gives 0.5 and 9 probes. With NumberOfHits 0
            ' the Double division gives infinity rather than an exception.
            Dim SearchStepWidth = SearchDist / NumberOfHits


            '#### 20070824 Start: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim MittelrpProjectedVector = Vektor3.GetOrthoganalProjectedVectorToPlane(SearchSurfVector, SearchPlaneVector, True)

            Dim ProjectedDirectionVector = New Vektor3(_DirectionVector)
            '#### 20070824 Ende: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim _PointOnRunoutCAD As New Point

            'StartPoint for the vector search
            Dim DirectionPoint = New Point(StartPointForSearchPoint)

            ' The first probe starts SearchDist out from the start point, along the surface vector
            ' projected into the plane.
            DirectionPoint = StartPointForSearchPoint + (MittelrpProjectedVector * SearchDist)


            Dim CADResult As ENUM_CAD_RESULT
            Dim theCadHandle = CAD.GetEmptyCadHandle

            For i As Integer = 1 To NumberOfHits + 1

                ' Clipped intersection along the negated in-plane normal. The hit point and its
                ' vector are received into StartPointForSearchPoint and SearchSurfVector, so the
                ' next step is steered by the vector from the latest call.
                CADResult = CAD.CADIntersectLine(DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z,
                       -MittelrpProjectedVector.I, -MittelrpProjectedVector.J, -MittelrpProjectedVector.K,
                       Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
                       Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
                        Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
                       Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped,
                       StartPointForSearchPoint.X, StartPointForSearchPoint.Y, StartPointForSearchPoint.Z, SearchSurfVector.I,
                       SearchSurfVector.J, SearchSurfVector.K, theCadHandle)


                Select Case CADResult
                    Case ENUM_CAD_RESULT.HIT
                        Dim CADPoint = New CADPointView(sId & (ComputedCADPoinViewList.Count + 1), StartPointForSearchPoint.X, StartPointForSearchPoint.Y,
                                                        StartPointForSearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, Me.Cmd)

                        ComputedCADPoinViewList.Add(CADPoint)
                        _CADPointViewList.Add(CADPoint)

                End Select
                '------------------------------------------------------------------------

                'Adding the SearchStepWidth to the Start/old point in Vektor Direction to start a new vektor search
                StartPointForSearchPoint = DirectionPoint

                'Determine the new vektor direction
                MittelrpProjectedVector = Vektor3.GetOrthoganalProjectedVectorToPlane(SearchSurfVector, SearchPlaneVector, True)
                ' The new normal is the latest vector projected into the plane. The travel
                ' direction is then re-aligned against the cross product of the plane vector and
                ' this normal. The next probe starts at the old probe point, moved one step along
                ' that direction and SearchDist out along the new normal.
                Dim CrossVector = New Vektor3
                CrossVector = Vektor3.Cross(SearchPlaneVector, MittelrpProjectedVector)
                ProjectedDirectionVector = Vektor3.GetOrthoganalProjectedVector(ProjectedDirectionVector, CrossVector)

                'Add the Direction vector and the normal vector
                ' => max. endpoint of the new vector
                DirectionPoint = StartPointForSearchPoint + SearchStepWidth * ProjectedDirectionVector + MittelrpProjectedVector * SearchDist
            Next
            '###################################################################################################

            Return _CADPointViewList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - IntersectPointsOnCad()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function
    ''' <summary>
    ''' Walks along the CAD from _PointOnCad in _DirectionVector in steps of _StepDistance, summing
    ''' the distances between successive hits. Once the sum passes _TargetDistance, it returns the
    ''' hit whose sum is closest. Any miss, or a hit whose vector turned more than
    ''' MaxSurfaceAngleDeviation, ends the walk with Nothing and adds no sections. The caller's list
    ''' must start empty, because the first hit is recognised by Count = 1.
    ''' </summary>
    Public Function FindPointsOnCadByDistance(sId As String, _TargetDistance As Double, _StepDistance As Double, _PointOnCad As Point, _SurfVectorPointOnCad As Vektor3, _PlaneVector As Vektor3, _DirectionVector As Vektor3, CAD As PCDLRN.CadModel, ByRef _CADPointViewList As List(Of CADPointView), _WriteAllHits As Boolean) As CADPointView

        Dim ComputedPointOnCad As CADPointView = Nothing

        Try


            Dim StartPointForSearchPoint = New Point(_PointOnCad)
            Dim SearchPoint = New Point(_PointOnCad)

            Dim SearchSurfVector = New Vektor3(_SurfVectorPointOnCad)
            Dim SearchPlaneVector = New Vektor3(_PlaneVector)

            ' With _WriteAllHits set, the start, every probe and every pierced point are inserted
            ' into the part program as vector points. Command_ComputeHit passes False.
            If _WriteAllHits = True Then Write.AddAVectorPointtoThePP("Start", StartPointForSearchPoint.X, StartPointForSearchPoint.Y, StartPointForSearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, Me.Cmd)

            Dim SearchStepWidth = _StepDistance

            '#### 20070824 Start: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim MittelrpProjectedVector = Vektor3.GetOrthoganalProjectedVectorToPlane(SearchSurfVector, SearchPlaneVector, True)

            Dim ProjectedDirectionVector = New Vektor3(_DirectionVector)
            '#### 20070824 Ende: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim _PointOnRunoutCAD As New Point

            'StartPoint for the vector search
            Dim DirectionPoint = New Point(SearchPoint)

            ' Probes start MaxCadSearch out along the in-plane normal, whatever _StepDistance is.
            DirectionPoint = SearchPoint + (MittelrpProjectedVector * SharedSettingsView.MaxCadSearch)


            ' Allows ten more probes than the target needs, plus one from the loop bound. Example:
            ' target 3 and step 0.5 give 6 + 10 = 16, so at most 17 probes. CInt rounds halves to
            ' even, so 1.25 / 0.5 = 2.5 becomes 2.
            Dim NumberOfHits As Integer = CInt(_TargetDistance / _StepDistance) + 10


            Dim CADResult As ENUM_CAD_RESULT

            Dim theCadHandle = CAD.GetEmptyCadHandle


            ' The running length on this instance starts at 0.1, and the first probe is moved 0.1
            ' along the direction, so the count includes that offset.
            Me.DistanceFromEdge = 0.1
            DirectionPoint = DirectionPoint + (ProjectedDirectionVector * 0.1)
            Dim _PreHitList As New List(Of CADPointView)


            For i As Integer = 1 To NumberOfHits + 1

                Dim ComputedCADPoinView As CADPointView = Nothing

                If _WriteAllHits = True Then Write.AddAVectorPointtoThePP("Prehit_" & i, DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z, -MittelrpProjectedVector.I, -MittelrpProjectedVector.J, -MittelrpProjectedVector.K, Me.Cmd)
                ' Every probe is kept as a Prehit marker for the PreHits section, whether it hits
                ' or not.
                Dim _PreHitCADPoinView = New CADPointView("Prehit_" & i, DirectionPoint, -MittelrpProjectedVector, Me.Cmd)
                _PreHitList.Add(_PreHitCADPoinView)

                Dim CrossVector As New Vektor3
                CADResult = CAD.CADIntersectLine(DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z,
                       -MittelrpProjectedVector.I, -MittelrpProjectedVector.J, -MittelrpProjectedVector.K,
                       ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE, ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
                       ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY, ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped,
                       SearchPoint.X, SearchPoint.Y, SearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, theCadHandle)


                ' A miss along the clipped line is retried forward along the positive normal from
                ' the same probe point. Both attempts deliver their result into SearchPoint and
                ' SearchSurfVector.
                If CADResult = ENUM_CAD_RESULT.NO_HIT Then
                    'Kein Treffer, daher in Gegenrichtung vorwärts suchen
                    CADResult = CAD.CADIntersectLine(DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z,
                      MittelrpProjectedVector.I, MittelrpProjectedVector.J, MittelrpProjectedVector.K,
                      ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE, ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
                      ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY, ENUM_CAD_LINE_INTERSECT_FLAGS.Forward,
                      SearchPoint.X, SearchPoint.Y, SearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, theCadHandle)
                End If

                If CADResult = ENUM_CAD_RESULT.HIT Then

                    'Wenn der Vektor auf das CAD zeigt
                    ComputedCADPoinView = New CADPointView("Pierced_" & (_CADPointViewList.Count + 1), SearchPoint.X, SearchPoint.Y, SearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, Me.Cmd)
                    ComputedCADPoinView.DistanceFromEdge = Me.DistanceFromEdge
                    If _WriteAllHits = True Then Write.AddAVectorPointtoThePP(ComputedCADPoinView.Name, SearchPoint.X, SearchPoint.Y, SearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, Me.Cmd)
                    ' The angle is taken between the normal used for this probe and the new hit's
                    ' vector, and it is rounded by CInt before the comparison.
                    If _
                        CInt(Vektor3.WinkelZwischen(MittelrpProjectedVector, SearchSurfVector)) >
                        SharedSettingsView.MaxSurfaceAngleDeviation Then

                        'Wenn ihren vorgegebenen Wert hier überschreitet, darf kein Runout Punkt errechnet werden.
                        Return Nothing
                    End If

                    ' Only hits within the angle limit join the caller's list, and the running
                    ' length is updated after that.
                    _CADPointViewList.Add(ComputedCADPoinView)

                Else
                    'Wenn der Vektor NICHT auf das CAD zeigt, darf er nur als Bemaßung genutzt werden, d.h. als DP3 und DP4, falls der Punkt auf einer abhängigen Kante liegt.
                    'Der Vektor zeigt nicht auf das CAD, darf also NICHT als Suchvektor verwendet werden
                    'Quit the Function
                    Return Nothing

                End If

                ' The running length grows by the distance from the previous hit, or from the
                ' start for the first hit. Each pierced point stored the total before this
                ' addition, so hit n holds 0.1 plus the path up to hit n - 1.
                If _CADPointViewList.Count = 1 Then
                    Me.DistanceFromEdge = Me.DistanceFromEdge + (SearchPoint - StartPointForSearchPoint).Lenght
                Else
                    Dim _OldDirectionPoint = _CADPointViewList(_CADPointViewList.Count - 2).Point
                    Me.DistanceFromEdge = Me.DistanceFromEdge + (SearchPoint - _OldDirectionPoint).Lenght
                End If


                'Überprüfe ob ich schon die Wunschdistanz _TargetDistance zur Kante erreicht habe.
                'Wenn mein berechneter Weg kleiner ist als die Soll Entfernung _TargetDistance, suche weiter
                If ComputedCADPoinView.DistanceFromEdge > _TargetDistance Then
                    'Jetzt ist mein berechneter Weg größer als _TargetDistance
                    'Jetzt muß entschieden werden, welcher Punkt näher an dem geforderten _TargetDistance ist.
                    'Deswegen vergleiche ich aktuelle Distanzdifferenz des aktuellen und des vorherigen Punktes zur Soll_Distanz
                    Dim tmpDistanceDifferenzOld = System.Math.Abs(_CADPointViewList(_CADPointViewList.Count - 2).DistanceFromEdge - _TargetDistance)
                    ' Once the current hit's stored length exceeds the target, the closer of the
                    ' previous and current hits wins, and ties go to the current one. Example:
                    ' target 3 with 2.8 before and 3.3 now gives differences 0.2 and 0.3, so the
                    ' previous hit is chosen. If the first hit already exceeds the target, the
                    ' index is -1 and the exception ends in a message box.
                    Dim tmpDistanceDifferenzActual = System.Math.Abs(ComputedCADPoinView.DistanceFromEdge - _TargetDistance)

                    If tmpDistanceDifferenzOld < tmpDistanceDifferenzActual Then
                        ComputedPointOnCad = _CADPointViewList(_CADPointViewList.Count - 2)
                    Else
                        ComputedPointOnCad = _CADPointViewList.Last
                    End If

                    ' The chosen hit is renamed after this point, and Status records the
                    ' by-distance result. A walk that never passes the target returns Nothing but
                    ' still adds its sections.
                    ComputedPointOnCad.Name = Me.Name + "_BYDISTANCE"
                    Me.Status = Enumerations.ENUM_POINTSTATUS.FOUND_BYDISTANCE
                    Exit For
                End If


                ' Same re-alignment as in IntersectPointsOnCad, but the next probe is placed from
                ' the latest hit: one step along the direction and MaxCadSearch out along the new
                ' normal.
                MittelrpProjectedVector = Vektor3.GetOrthoganalProjectedVectorToPlane(SearchSurfVector, SearchPlaneVector, True)
                CrossVector = Vektor3.Cross(SearchPlaneVector, MittelrpProjectedVector)
                ProjectedDirectionVector = Vektor3.GetOrthoganalProjectedVector(ProjectedDirectionVector, CrossVector)

                'Add the Direction vector and the normal vector
                ' => max. endpoint of the new vector
                DirectionPoint = SearchPoint + (SearchStepWidth * ProjectedDirectionVector) + (MittelrpProjectedVector * SharedSettingsView.MaxCadSearch)

            Next
            ' The sections receive _StepDistance and _TargetDistance, and the pierced section is
            ' given the caller's list object itself.
            Dim _PreHitsAnalyzeCADSection As New AnalyzeCADSectionView("PreHits", _PreHitList, Me.Cmd, _StepDistance, _TargetDistance)
            Dim _PiercedAnalyzeCADSection As New AnalyzeCADSectionView("PiercedHits", _CADPointViewList, Me.Cmd, _StepDistance, _TargetDistance)

            Me.AnalyzeCADSectionObservableCollection.Add(_PreHitsAnalyzeCADSection)
            Me.AnalyzeCADSectionObservableCollection.Add(_PiercedAnalyzeCADSection)
            Return ComputedPointOnCad


        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - FindPointsOnCadByDistance()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


    End Function
    ''' <summary>
    ''' Like IntersectPointsOnCad, but the probes lie on a straight line: the normal and direction
    ''' are never updated, and each probe point is one step further along the fixed direction. Each
    ''' probe is recorded in _PreDistPointList. Hits farther than MaxCadSearch from
    ''' _StartPointForSearch are dropped. Example: SearchDist 2 with 4 hits gives five probes 0.5
    ''' apart, each 2 out along the normal.
    ''' </summary>
    Public Function IntersectPointsOnCadLinearHitPattern(sId As String, NumberOfHits As Integer, SearchDist As Double, _StartPointForSearch As Point, _SurfVectorPointOnCad As Vektor3, _PlaneVector As Vektor3, _DirectionVector As Vektor3, CAD As PCDLRN.CadModel, ByRef _IntersectPointsOnCadViewList As List(Of CADPointView), ByRef _PreDistPointList As List(Of CADPointView)) As List(Of CADPointView)

        'Vorteil: Ich übergebe die gewünschte ID als sId.
        'Änderung: Ich übergebe gleich die Liste, der ich dann nur noch ein Element je hit aus der Schleife hinzufügen muss
        'Bedingung: Ich übergebe beim ersten Mal eine leere Liste
        'und packe alle Punkte rein
        Dim ComputedCADPoinViewList As New List(Of CADPointView)
        Dim preD As CADPointView
        Try
            Dim StartPointForSearchPoint = New Point(_StartPointForSearch)
            Dim SearchSurfVector = New Vektor3(_SurfVectorPointOnCad)
            Dim SearchPlaneVector = New Vektor3(_PlaneVector)
            Dim SearchStepWidth = SearchDist / NumberOfHits


            '#### 20070824 Start: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim MittelrpProjectedVector = Vektor3.GetOrthoganalProjectedVectorToPlane(SearchSurfVector, SearchPlaneVector, True)

            Dim ProjectedDirectionVector = New Vektor3(_DirectionVector)
            '#### 20070824 Ende: Flexibilisierung Suche, damit Werkstückkanten unempfindlicher umfahrbar werden ######
            Dim _PointOnRunoutCAD As New Point

            'StartPoint for the vector search
            Dim DirectionPoint = New Point(StartPointForSearchPoint)

            DirectionPoint = StartPointForSearchPoint + (MittelrpProjectedVector * SearchDist)


            Dim CADResult As ENUM_CAD_RESULT
            Dim theCadHandle = CAD.GetEmptyCadHandle

            ' With NumberOfHits + 1 probes, the last one lies SearchDist along the direction from
            ' the first.
            For i As Integer = 1 To NumberOfHits + 1
                'find the line
                preD = New CADPointView("PreDist_" & sId & i, DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z, -MittelrpProjectedVector.I, -MittelrpProjectedVector.J, -MittelrpProjectedVector.K, Me.Cmd) 'Schreibe einen neuen computepoint in die liste
                _PreDistPointList.Add(preD)

                CADResult = CAD.CADIntersectLine(DirectionPoint.X, DirectionPoint.Y, DirectionPoint.Z,
                       -MittelrpProjectedVector.I, -MittelrpProjectedVector.J, -MittelrpProjectedVector.K,
                       Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
                       Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
                        Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
                       Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped,
                       StartPointForSearchPoint.X, StartPointForSearchPoint.Y, StartPointForSearchPoint.Z, SearchSurfVector.I,
                       SearchSurfVector.J, SearchSurfVector.K, theCadHandle)


                Select Case CADResult
                    Case ENUM_CAD_RESULT.HIT
                        ' The hit was received into StartPointForSearchPoint, so this measures how
                        ' far the hit lies from the original start.
                        If (StartPointForSearchPoint - _StartPointForSearch).Lenght <= SharedSettingsView.MaxCadSearch Then
                            Dim CADPoint = New CADPointView("IL_" & sId & ComputedCADPoinViewList.Count, StartPointForSearchPoint.X, StartPointForSearchPoint.Y, StartPointForSearchPoint.Z, SearchSurfVector.I, SearchSurfVector.J, SearchSurfVector.K, Me.Cmd)
                            ' Each accepted hit references itself and its probe marker, so
                            ' FindPointOnClosestBoundary can later pass both on to the tangent
                            ' point. Names are "IL_" followed by sId and a count starting at 0.
                            CADPoint.IntersectPointOnCADView = CADPoint
                            CADPoint.PreDistCADPointView = preD
                            ComputedCADPoinViewList.Add(CADPoint)
                            _IntersectPointsOnCadViewList.Add(CADPoint)
                        End If
                    Case Else

                End Select

                '------------------------------------------------------------------------

                'Adding the SearchStepWidth to the Start/old point in Vektor Direction to start a new vektor search
                StartPointForSearchPoint = DirectionPoint

                DirectionPoint = DirectionPoint + SearchStepWidth * ProjectedDirectionVector
            Next
            '###################################################################################################

            Return _IntersectPointsOnCadViewList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - IntersectPointsOnCadLinearHitPattern()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when any list point lies closer than TresholdDistance and its WinkelZwischen
    ''' value rounds to 0. An empty list gives False.
    ''' </summary>
    Public Function IsPointAlreadyPresentInList(ListToSearchForTheCADPoint As List(Of CADPointView)) As Boolean
        Dim IsPointAlreadyPresent As Boolean = False
        Try
            Dim CADPointView As CADPointView


            For Each CADPointView In ListToSearchForTheCADPoint
                Dim tmpDistance = (Me.Point - CADPointView.Point).Lenght
                ' Assigning the angle to an Integer rounds it to the nearest whole number with
                ' halves to even, so 0.4 and 0.5 count as 0 while 0.6 becomes 1.
                Dim tmpAngle As Integer = Vektor3.WinkelZwischen(Me.Vector, CADPointView.Vector)
                If tmpDistance < SharedSettingsView.TresholdDistance AndAlso tmpAngle = 0 Then
                    IsPointAlreadyPresent = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - IsPointAlreadyPresentInList()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return IsPointAlreadyPresent

    End Function

    Public Function FindPointOnClosestBoundary(_cmdESF As PCDLRN.Command, CAD As PCDLRN.CadModel, NominalRunout As oRunoutPoint, _SectionCutPlaneOnCAD As Plane) As CADPointView
        ' Projects this point onto a surface boundary and turns the result into a tangent point
        ' linked to the same probe marker and intersection as this point. The CAD edge vector is
        ' received into the new runout's PlaneVector, re-aligned against the nominal plane vector
        ' and then checked. Any failed check returns Nothing without touching
        ' TangentToCurveCADPointView.
        Dim newTangentToCurveCADPointView As CADPointView = Nothing

        Try
            Dim _cadhandle = CAD.GetEmptyCadHandle
            Dim Command As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand
            Dim Messprinzip = Me.MessprinzipReadFromCommand

            'Neues Runoutpoint
            Dim newRP As New oRunoutPoint
            Dim NominalEdgeVector = NominalRunout.EdgeVector

            'Hole neuen Vektor aus dem Cad
            Dim SurfVectorNew As New Vektor3
            Dim Result As PCDLRN.ENUM_CAD_RESULT = CAD.CADProjectPoint(Me.X, Me.Y, Me.Z, Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
                                                                       Enums.ENUM_CAD_VECTOR_OPTION.EDGE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.BOUNDARY,
                                                                       newRP.Point.X, newRP.Point.Y, newRP.Point.Z, newRP.PlaneVector.I, newRP.PlaneVector.J, newRP.PlaneVector.K, _cadhandle)

            If Result <> Enums.ENUM_CAD_RESULT.HIT Then
                newTangentToCurveCADPointView = Nothing
                Exit Function
            End If
            ' When a section-cut plane is given, the projected point is pulled into it before its
            ' distance to the nominal runout point is measured.
            If _SectionCutPlaneOnCAD IsNot Nothing Then newRP.Point = Point3.ProjectPointToPlane(newRP.Point, _SectionCutPlaneOnCAD)
            Dim DistCADPointToNominalPoint As Double = (newRP.Point - NominalRunout.Point).Lenght


            ' A point too far from the nominal runout is logged through Trace with this point's
            ' name and rejected.
            If DistCADPointToNominalPoint > SharedSettingsView.MaxCadSearch Then
                Trace.WriteLine("DistCADPointToNominalPoint > SharedSettingsView.MaxCadSearch - " & Me.Name)
                newTangentToCurveCADPointView = Nothing
                Exit Function
            End If

            'Holt den Vektor durch Projektion
            newRP.PlaneVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.PlaneVector, newRP.PlaneVector)

            ' The re-aligned vector must be at least TresholdAngle long before it is normalized;
            ' shorter vectors are rejected.
            If newRP.PlaneVector.Lenght < SharedSettingsView.TresholdAngle Then
                newTangentToCurveCADPointView = Nothing
                Exit Function
            Else
                newRP.PlaneVector.Normalize()

            End If

            'Normalenvektor vor Proj nach Proj max. Abweichung
            If CInt(Vektor3.WinkelZwischen(NominalRunout.PlaneVector, newRP.PlaneVector)) > SharedSettingsView.MaxPlaneAngleDeviation Then
                ' Reached when the angle between the nominal and the new plane vector, rounded by
                ' CInt, exceeds MaxPlaneAngleDeviation.
                newTangentToCurveCADPointView = Nothing
                Exit Function
            End If

            ' The tangent point uses the part program's current command, not this point's Cmd.
            Me.TangentToCurveCADPointView = New CADPointView("TC_" + Me.Name, newRP.Point.X, newRP.Point.Y, newRP.Point.Z, newRP.PlaneVector.I, newRP.PlaneVector.J, newRP.PlaneVector.K, Command)
            Me.TangentToCurveCADPointView.PreDistCADPointView = Me.PreDistCADPointView
            Me.TangentToCurveCADPointView.IntersectPointOnCADView = Me.IntersectPointOnCADView
            newTangentToCurveCADPointView = Me.TangentToCurveCADPointView

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - FindPointOnClosestBoundary()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return newTangentToCurveCADPointView
    End Function


    ''' <summary>
    ''' Die Methode ist für den Fall, dass man ein BO abfährt und später exakt an dem gefundenen TangentToCurvePoint das RO anlegen will.
    ''' 1) Berechne RP
    ''' 2) Fahre vom RP um 0.3 in Oberflächenrichtung weg
    ''' 3) Von hieraus starte eine neue Suche aus (Fast)Normalenrichtung (Geownorientiert)
    ''' 4) Je Trefferpunkt errechne die Distanz nach 0.4 mm Fehler. Nehme den Punkt mit der kleinsten Distanz. (Evtl Treshold einbauen)    
    ''' </summary>
    ''' <param name="_cmdESF"></param>
    ''' <param name="CAD"></param>
    ''' <returns></returns>
    Public Function GetRunoutPointFromTangentPoint(_cmdESF As PCDLRN.Command, CAD As PCDLRN.CadModel, NominalRunout As oRunoutPoint, WritePoints As Boolean, _AnalyzeCADSectionObservableCollection As ObservableCollection(Of AnalyzeCADSectionView)) As RunoutPointView
        ' This point's vector becomes the runout's plane vector. Its projection on the CAD
        ' supplies the position and one vector of the runout frame, and the other vector is built
        ' by cross product.
        Dim newRunoutPointView As RunoutPointView = Nothing

        Try
            Dim _cadhandle = CAD.GetEmptyCadHandle
            Dim Command As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand

            'Neues Runoutpoint
            Dim newRP As New oRunoutPoint
            newRP.PlaneVector = Me.Vector

            Dim EdgeAngleBetween As Integer
            Dim NominalEdgeVector = NominalRunout.EdgeVector

            'Holt den Vektor aus dem Cad
            Dim SurfVectorNew As New Vektor3
            ' SURFACE_AND_BOUNDARY lets the projection land on a surface or its boundary, and the
            ' foot point goes straight into newRP.Point.
            Dim Result As ENUM_CAD_RESULT = CAD.CADProjectPoint(Me.X, Me.Y, Me.Z, Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
                                                                Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.SURFACE_AND_BOUNDARY,
                                                                newRP.Point.X, newRP.Point.Y, newRP.Point.Z, SurfVectorNew.I, SurfVectorNew.J, SurfVectorNew.K, _cadhandle)

            If Result <> Enums.ENUM_CAD_RESULT.HIT Then
                Return Nothing
            End If

            ' A foot point farther than MaxCadSearch from the nominal runout point is rejected.
            If (newRP.Point - NominalRunout.Point).Lenght > SharedSettingsView.MaxCadSearch Then
                Return Nothing
            End If

            ' The CAD vector is classified by its angle to the nominal edge vector, held as an
            ' Integer. Near 0 it is taken as the edge vector, near 90 as the surface vector, and
            ' anything else is rejected. Example with MaxEdgeAngleDeviation 10: 4 takes the first
            ' branch, 87 takes the second because |87 - 90| = 3, and 45 returns Nothing.
            EdgeAngleBetween = Vektor3.WinkelZwischen(NominalRunout.EdgeVector, SurfVectorNew)

            If EdgeAngleBetween < SharedSettingsView.MaxEdgeAngleDeviation Then
                'SurfaceVector contains the nominal orientation, use plane and edge-vector from measured point and
                '    compute orientation to PCD (nominal)
                newRP.EdgeVector = SurfVectorNew.Normalize
                newRP.EdgeVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.EdgeVector, newRP.EdgeVector).Normalize
                ' The surface vector completes the frame as plane vector × edge vector and is then
                ' re-aligned with the nominal surface vector.
                newRP.SurfaceVector = Vektor3.Cross(newRP.PlaneVector, newRP.EdgeVector)
                newRP.SurfaceVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.SurfaceVector, newRP.SurfaceVector)
                newRP.SurfaceVector.Normalize()
            ElseIf System.Math.Abs(EdgeAngleBetween - 90) < SharedSettingsView.MaxEdgeAngleDeviation Then
                'Edgevector contains the nominal orientation, use plane and surface-vector from measured point and
                '    compute orientation to PCD (nominal)
                newRP.SurfaceVector = SurfVectorNew.Normalize
                newRP.SurfaceVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.SurfaceVector, newRP.SurfaceVector).Normalize
                newRP.EdgeVector = Vektor3.Cross(newRP.PlaneVector, newRP.SurfaceVector)
                newRP.EdgeVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.EdgeVector, newRP.EdgeVector)
                newRP.EdgeVector.Normalize()
                ' A NaN length after normalizing rejects the result.
                If newRP.EdgeVector IsNot Nothing AndAlso Double.IsNaN(newRP.EdgeVector.Lenght) Then
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

            newRP.Name = "RP_" + Me.Name

            ' The runout view is stored on this point and returned. This point's offsets and
            ' DistanceToFeature are then measured against the runout position instead of the
            ' feature.
            Me.RunoutPointView = New RunoutPointView(newRP, _cmdESF, Me)

            Me.ComputeDistanceOnCoordinates(newRP.Point)

            newRunoutPointView = Me.RunoutPointView

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - GetRunoutPointFromTangentPoint()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return newRunoutPointView
    End Function

    ''' <summary>
    ''' Diese Methode ist in Anwendung beim "Kreisschneider" bzw "Rechteckschneider". Die Objekte haben keine bestimmte Orientierung.
    ''' Aus den HitPoints, die vom ersten Suchstrahl erzeugt wurden, wird der zweite Suchvektor-Ausgangspunkt errechnet.
    ''' </summary>
    ''' <param name="_cmdESF"></param>
    ''' <param name="CAD"></param>
    ''' <param name="NominalRunout"></param>
    ''' <param name="WritePoints"></param>
    ''' <returns></returns>
    Public Function GetRunoutPointForBKFromIntersectPoints(_cmdESF As PCDLRN.Command, CAD As PCDLRN.CadModel, NominalRunout As oRunoutPoint, WritePoints As Boolean, _RunoutPointCadPointsViewList As List(Of CADPointView)) As RunoutPointView
        ' Finds a runout point from two CAD intersections. A first ray against the nominal edge
        ' vector finds one face, and a second ray against the nominal surface vector finds the
        ' other. The runout point comes from the intersection of their planes, and the resulting
        ' frame is made orthogonal and appended to _RunoutPointCadPointsViewList.
        Dim newRunoutPointView As RunoutPointView = Nothing
        Dim EdgeAngleBetween As Integer
        Dim SurfaceAngleBetween As Integer

        Try
            Dim _cadhandle = CAD.GetEmptyCadHandle
            Dim Command As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand
            ''' Analyze from now on samewise like a AA because the normal vector is not reliable

            'Immer eine Stelle NB weiter und Von dort aus eine neue Suche
            Dim surfVec = NominalRunout.SurfaceVector
            Dim edgeVec = NominalRunout.EdgeVector
            Dim SurfVectorNew As New Vektor3
            ' The first ray starts 0.3 against the nominal surface vector and MaxCadSearch along
            ' the nominal edge vector from this point.
            Dim startRP As Point = Me.Point - (NominalRunout.SurfaceVector * 0.3).ToPoint + (NominalRunout.EdgeVector * SharedSettingsView.MaxCadSearch).ToPoint

            If WritePoints Then
                Write.AddAVectorPointtoThePP("SearchPoint" + "_" + Me.Name, startRP.X, startRP.Y, startRP.Z,
                                                         -NominalRunout.EdgeVector.I, -NominalRunout.EdgeVector.J, -NominalRunout.EdgeVector.K, _cmdESF)
            End If

            Dim RPTangentPoint1 As New VectorPoint
            Dim RPTangentPoint2 As New VectorPoint
            Dim Result As ENUM_CAD_RESULT
            Dim RPRunoutPoint As Point = Nothing

            ' The loop body runs exactly once, and the Return statements inside it leave the
            ' method directly.
            For i As Integer = 1 To 1

                'Search for the 1st TangentPoint to Cad
                Result = CAD.CADIntersectLine(startRP.X, startRP.Y, startRP.Z, -NominalRunout.EdgeVector.I, -NominalRunout.EdgeVector.J, -NominalRunout.EdgeVector.K,
                                Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE, Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
                                Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped, RPTangentPoint1.Point.X, RPTangentPoint1.Point.Y, RPTangentPoint1.Point.Z, RPTangentPoint1.Vector.I,
                                RPTangentPoint1.Vector.J, RPTangentPoint1.Vector.K, _cadhandle)


                ' The first hit must exist, lie within MaxCadSearch of the nominal runout point
                ' and have a vector within MaxEdgeAngleDeviation of the nominal edge vector.
                If Result <> Enums.ENUM_CAD_RESULT.HIT Then
                    Return Nothing
                End If

                'Check if the Distance of the Hit from the CAD is within the limit
                If (NominalRunout.Point - RPTangentPoint1.Point).Lenght > SharedSettingsView.MaxCadSearch Then Return Nothing

                'Does the Angle Suchrichtung <=> Linie on CAD (RPTangentPoint1.Vector) vs EdgeVektor be within limit
                Dim EdgeAngleBetweenRPTangentPoint1 As Integer = Vektor3.WinkelZwischen(NominalRunout.EdgeVector, RPTangentPoint1.Vector)
                If EdgeAngleBetweenRPTangentPoint1 > SharedSettingsView.MaxEdgeAngleDeviation Then Return Nothing
                '#######################

                RPRunoutPoint = Point3.FromPlanePlaneLineIntersection(New Plane(Me.Point, Me.Vector), New Plane(RPTangentPoint1.Point, RPTangentPoint1.Vector))

                'Start a new Point 0.3 to Surface and 0.3 to Edge to start the search for RPTangentPoint2
                startRP = RPRunoutPoint + (NominalRunout.SurfaceVector * 0.3).ToPoint - (RPTangentPoint1.Vector * 0.3).ToPoint
                If WritePoints Then
                    Write.AddAVectorPointtoThePP("SearchPoint2" + "_" + Me.Name, startRP.X, startRP.Y, startRP.Z, -NominalRunout.EdgeVector.I, -NominalRunout.EdgeVector.J, -NominalRunout.EdgeVector.K, _cmdESF)
                End If

                'Search for the 2nd TangentPoint to Cad
                Result = CAD.CADIntersectLine(startRP.X, startRP.Y, startRP.Z, -NominalRunout.SurfaceVector.I, -NominalRunout.SurfaceVector.J, -NominalRunout.SurfaceVector.K,
                                Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE, Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
                                Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped, RPTangentPoint2.Point.X, RPTangentPoint2.Point.Y, RPTangentPoint2.Point.Z, RPTangentPoint2.Vector.I,
                                RPTangentPoint2.Vector.J, RPTangentPoint2.Vector.K, _cadhandle)

                ' On a second hit, the runout estimate is recomputed from both hit planes. On a
                ' miss, the estimate from this point's plane and the first hit plane is kept.
                Select Case Result
                    Case ENUM_CAD_RESULT.HIT
                        RPRunoutPoint = Point3.FromPlanePlaneLineIntersection(New Plane(RPTangentPoint2.Point, RPTangentPoint2.Vector),
                                                                              New Plane(RPTangentPoint1.Point, RPTangentPoint1.Vector))
                        startRP = RPRunoutPoint - (RPTangentPoint1.Vector * 0.3).ToPoint + (RPTangentPoint2.Vector * 0.3).ToPoint

                End Select

            Next

            If RPRunoutPoint Is Nothing = False Then
                Dim newRP As New oRunoutPoint
                newRP.Point = RPRunoutPoint

                newRP.SurfaceVector = (RPTangentPoint2.Vector).Normalize()
                newRP.EdgeVector = (RPTangentPoint1.Vector).Normalize()
                ' The frame is rebuilt from the two hit vectors: plane = surface × edge, then edge
                ' = plane × surface, which removes any part of the edge vector along the surface
                ' vector. Example: surface (0, 0, 1) and edge (0.995, 0, 0.0995) give plane (0,
                ' 0.995, 0) and edge (0.995, 0, 0).
                newRP.PlaneVector = Vektor3.Cross(newRP.SurfaceVector, newRP.EdgeVector)
                newRP.EdgeVector = Vektor3.Cross(newRP.PlaneVector, newRP.SurfaceVector)

                newRP.Name = "RP_" + Me.Name

                Me.RunoutPointView = New RunoutPointView(newRP, _cmdESF, Me)

                ' The caller's list receives the runout as a point carrying the edge vector.
                _RunoutPointCadPointsViewList.Add(New CADPointView(newRP.Name, newRP.Point, newRP.EdgeVector, _cmdESF))

                If WritePoints Then
                    Write.AddAVectorPointtoThePP(newRP.Name, newRP.Point.X, newRP.Point.Y, newRP.Point.Z, newRP.SurfaceVector.I, newRP.SurfaceVector.J, newRP.SurfaceVector.K, _cmdESF)
                End If
                newRunoutPointView = Me.RunoutPointView

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - GetRunoutPointForBKFromIntersectPoints()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return newRunoutPointView

    End Function
    Public Function GetRunoutPointForBKFromTangentPoint(_cmdESF As PCDLRN.Command, CAD As PCDLRN.CadModel, NominalRunout As oRunoutPoint, WritePoints As Boolean, _AnalyzeCADSectionObservableCollection As ObservableCollection(Of AnalyzeCADSectionView)) As RunoutPointView
        ' Projects this point onto the CAD and builds a runout frame the same way as
        ' GetRunoutPointFromTangentPoint. It then confirms the position with one ray against the
        ' edge vector, and accepts the runout only if that hit lies within 0.4 of the projected
        ' point.
        Dim newRunoutPointView As RunoutPointView = Nothing

        Try
            Dim _cadhandle = CAD.GetEmptyCadHandle
            Dim Command As PCDLRN.Command = CAD.Parent.Commands.CurrentCommand

            'Neues Runoutpoint
            Dim newRP As New oRunoutPoint
            newRP.PlaneVector = Me.Vector
            Dim NominalEdgeVector = NominalRunout.EdgeVector


            'Holt den Vektor aus dem Cad
            Dim SurfVectorNew As New Vektor3
            Dim Result As ENUM_CAD_RESULT = CAD.CADProjectPoint(Me.X, Me.Y, Me.Z, Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
                                                                Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.SURFACE_AND_BOUNDARY,
                                                                newRP.Point.X, newRP.Point.Y, newRP.Point.Z, SurfVectorNew.I, SurfVectorNew.J, SurfVectorNew.K, _cadhandle)

            If Result <> Enums.ENUM_CAD_RESULT.HIT Then
                Return Nothing
            End If

            'Check if the Distance of the Hit from the CAD is within the limit
            If (newRP.Point - NominalRunout.Point).Lenght > SharedSettingsView.MaxCadSearch Then
                Return Nothing
            End If

            Dim EdgeAngleBetween As Integer = Vektor3.WinkelZwischen(NominalRunout.EdgeVector, SurfVectorNew)
            If EdgeAngleBetween < SharedSettingsView.MaxEdgeAngleDeviation Then
                'SurfaceVector contains the nominal orientation, use plane and edge-vector from measured point and
                '    compute orientation to PCD (nominal)
                newRP.EdgeVector = SurfVectorNew.Normalize
                newRP.EdgeVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.EdgeVector, newRP.EdgeVector).Normalize
                newRP.SurfaceVector = Vektor3.Cross(newRP.PlaneVector, newRP.EdgeVector)
                newRP.SurfaceVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.SurfaceVector, newRP.SurfaceVector)
                newRP.SurfaceVector.Normalize()
            Else
                If System.Math.Abs(EdgeAngleBetween - 90) < SharedSettingsView.MaxEdgeAngleDeviation Then
                    'Edgevector contains the nominal orientation, use plane and surface-vector from measured point and
                    '    compute orientation to PCD (nominal)
                    newRP.SurfaceVector = SurfVectorNew.Normalize
                    newRP.SurfaceVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.SurfaceVector, newRP.SurfaceVector).Normalize
                    newRP.EdgeVector = Vektor3.Cross(newRP.PlaneVector, newRP.SurfaceVector)
                    newRP.EdgeVector = Vektor3.GetOrthoganalProjectedVector(NominalRunout.EdgeVector, newRP.EdgeVector)
                    newRP.EdgeVector.Normalize()
                Else
                    Return Nothing
                End If
            End If


            Dim newRPTangentPoint As New VectorPoint
            ' The probe point lies 0.3 against the surface vector and 0.3 along the edge vector
            ' from the projected point. The ray runs against the edge vector, and its hit
            ' overwrites the probe point and vector.
            newRPTangentPoint.Point = newRP.Point - (newRP.SurfaceVector * 0.3).ToPoint + (newRP.EdgeVector * 0.3).ToPoint
            If WritePoints Then
                Write.AddAVectorPointtoThePP("TMP_Point_" + Me.Name, newRPTangentPoint.Point.X, newRPTangentPoint.Point.Y, newRPTangentPoint.Point.Z, -newRP.EdgeVector.I, -newRP.EdgeVector.J, -newRP.EdgeVector.K, _cmdESF)
            End If

            Dim CADResult As ENUM_CAD_RESULT = CAD.CADIntersectLine(newRPTangentPoint.Point.X, newRPTangentPoint.Point.Y, newRPTangentPoint.Point.Z, -newRP.EdgeVector.I, -newRP.EdgeVector.J, -newRP.EdgeVector.K,
                                Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE, Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR, Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
                                Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped, newRPTangentPoint.Point.X, newRPTangentPoint.Point.Y, newRPTangentPoint.Point.Z, newRPTangentPoint.Vector.I,
                                newRPTangentPoint.Vector.J, newRPTangentPoint.Vector.K, _cadhandle)

            ' This marker is written whenever WritePoints is set, whether the ray hit or not.
            If WritePoints Then
                Write.AddAVectorPointtoThePP("TMP_Point_CAD_POSITIVE_" + Me.Name, newRPTangentPoint.Point.X, newRPTangentPoint.Point.Y, newRPTangentPoint.Point.Z, newRPTangentPoint.Vector.I, newRPTangentPoint.Vector.J, newRPTangentPoint.Vector.K, _cmdESF)
            End If

            If CADResult = Enums.ENUM_CAD_RESULT.HIT Then
                ' A hit farther than 0.4 from the projected point rejects the runout, and no hit
                ' also leaves the result Nothing.
                If (newRP.Point - newRPTangentPoint.Point).Lenght > 0.4 Then
                    Return Nothing
                Else
                    ' The accepted runout is the hit moved 0.3 back along the surface vector. This
                    ' point's DistanceFromEdge and offsets are then measured to it.
                    newRP.Point = newRPTangentPoint.Point + newRP.SurfaceVector * 0.3
                    newRP.Name = "RP_" + Me.Name

                    Me.RunoutPointView = New RunoutPointView(newRP, _cmdESF, Me)

                    Me.DistanceFromEdge = (newRP.Point - Me.Point).Lenght
                    Me.ComputeDistanceOnCoordinates(newRP.Point)

                    If WritePoints Then
                        Write.AddAVectorPointtoThePP("RunoutPoint", newRP.Point.X, newRP.Point.Y, newRP.Point.Z, newRP.SurfaceVector.I, newRP.SurfaceVector.J, newRP.SurfaceVector.K, _cmdESF)
                    End If

                    newRunoutPointView = Me.RunoutPointView

                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - GetRunoutPointFromTangentPoint()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return newRunoutPointView
    End Function
#End Region

#Region "alte Methoden Auftrag"

    Public Function IntersectForPointAAOnCad(sId As String, SearchDist As Double, _PointFromFeature As Point, _SurfVectorFromFeature As Vektor3, CAD As PCDLRN.CadModel) As CADPointView
        ' Shoots one clipped ray from SearchDist out along the feature vector back toward the
        ' feature, and returns the hit with its vector re-aligned to the feature vector. Status
        ' becomes AA_INTERSECTED, then AA_EXEEDS_MAX_ANGLE if the angle exceeds MaxAngleDeviation,
        ' then AA_EXEEDS_SEARCHDISTANCE if the hit lies farther than SearchDist from the feature
        ' point; the last check wins. The point is returned in all three cases, while a miss
        ' returns Nothing and leaves Status unchanged. Example: feature (0, 0, 10), vector (0, 0,
        ' 1) and SearchDist 5 start the ray at (0, 0, 15).
        Dim ComputedCADPoinView As CADPointView = Nothing

        Try

            Dim _PointOnFeature As New Point
            Dim _SurfVectorOnFeature As New Vektor3
            'Point for the vector search
            Dim SearchEndPoint As New Point
            'SearchEndPoint is the Point where Point1 is the replacement for AA
            SearchEndPoint = _PointFromFeature + (_SurfVectorFromFeature * SearchDist) 'Since this point is the 2nd part of the vector, it must be the sum of 1st part + vector*SearchDist



            Dim _CADPointView As CADPointView  'Temp Variable for vector search
            Dim CADResult As ENUM_CAD_RESULT

            'Set the cad handle
            Dim theCadHandle = CAD.GetEmptyCadHandle

            ' The hit point and vector are received into _PointOnFeature and _SurfVectorOnFeature,
            ' which start as empty values.
            CADResult = CAD.CADIntersectLine(SearchEndPoint.X, SearchEndPoint.Y, SearchEndPoint.Z,
              -_SurfVectorFromFeature.I, -_SurfVectorFromFeature.J, -_SurfVectorFromFeature.K,
              Enums.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE,
              Enums.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR,
              Enums.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY,
              Enums.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped,
              _PointOnFeature.X, _PointOnFeature.Y, _PointOnFeature.Z, _SurfVectorOnFeature.I,
              _SurfVectorOnFeature.J, _SurfVectorOnFeature.K, theCadHandle)


            If CADResult = Enums.ENUM_CAD_RESULT.HIT Then

                'Replace the original CadVector with the HitVector to get the angle into the normal of the feature.

                _SurfVectorOnFeature = Vektor3.GetOrthoganalProjectedVector(_SurfVectorFromFeature, _SurfVectorOnFeature).Normalize

                ' The angle is held as an Integer, so it is rounded before it is compared with
                ' MaxAngleDeviation.
                Dim AngleBetweenTheNominalnVectorandHitVector As Integer = Vektor3.WinkelZwischen(_SurfVectorFromFeature, _SurfVectorOnFeature)
                _CADPointView = New CADPointView(sId, _PointOnFeature.X, _PointOnFeature.Y, _PointOnFeature.Z, _SurfVectorOnFeature.I, _SurfVectorOnFeature.J,
                                                                   _SurfVectorOnFeature.K, Me.Cmd)

                Me.Status = Enumerations.ENUM_POINTSTATUS.AA_INTERSECTED
                If AngleBetweenTheNominalnVectorandHitVector > SharedSettingsView.MaxAngleDeviation Then
                    Me.Status = Enumerations.ENUM_POINTSTATUS.AA_EXEEDS_MAX_ANGLE
                End If

                Dim DistancePlausibleTheNominalPointToCadPoint = (_PointFromFeature - _PointOnFeature).Lenght

                If DistancePlausibleTheNominalPointToCadPoint > SearchDist Then
                    Me.Status = Enumerations.ENUM_POINTSTATUS.AA_EXEEDS_SEARCHDISTANCE
                End If
                ComputedCADPoinView = _CADPointView
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - IntersectForPointAAOnCad()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return ComputedCADPoinView


    End Function
#End Region

    ''' <summary>
    ''' Stores the signed per-axis offsets of this point from _PointOnFeature and the straight
    ''' distance between them. It returns False only after an exception was shown. Example: this
    ''' point (3, 4, 0) against (0, 0, 0) gives dX 3, dY 4, dZ 0 and DistanceToFeature 5.
    ''' </summary>
    Public Function ComputeDistanceOnCoordinates(_PointOnFeature As Point) As Boolean
        Dim ProcessSuccessful As Boolean = False
        Try
            dX = Me.X - _PointOnFeature.X
            dY = Me.Y - _PointOnFeature.Y
            dZ = Me.Z - _PointOnFeature.Z
            Me.DistanceToFeature = (Me.Point - _PointOnFeature).Lenght
            ProcessSuccessful = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - ComputeDistanceOnCoordinates()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return ProcessSuccessful
    End Function
    'Reusable
    Public Function MessprinzipReadFromCommand() As String
        ' Reads the toolkit data stored under "VWMP" on this point's command and returns it only
        ' when it starts with "VW". Otherwise, or when there is no command, the result is Nothing.
        Dim AnsErg As String = Nothing

        Try

            If Me.Cmd Is Nothing Then
                Return AnsErg
            End If

            Dim Messprinzip As String = CStr(Me.Cmd.GetToolkitData("VWMP"))
            If Messprinzip.StartsWith("VW") = True Then AnsErg = Messprinzip

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - MessprinzipReadFromCommand()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return AnsErg
    End Function


End Class
End Namespace
