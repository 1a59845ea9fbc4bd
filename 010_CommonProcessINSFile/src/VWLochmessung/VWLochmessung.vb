Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile

' The hit pattern of a VW hole measurement (VW 10126): the hits, edge points and approach moves that the
' writers of Common.WriteToPCD turn into part-program commands. All points and vectors are in CAD coordinates.
' "FlipDependent" members give the data for the side the feature is measured from: with the feature's
' IsMarkedForFlipVector set, every vector is reversed (the points stay).
Namespace VWLochmessung

    Friend Module FlipHelper
        Friend Function IsFlipped(ByVal Feature As ClsCSVFeature) As Boolean
            Return Feature IsNot Nothing AndAlso Feature.IsMarkedForFlipVector
        End Function
    End Module

    Public Class ClsVWHit
        Public Property ID As String
        Public Property VP As VectorPoint
        Public Property MoveToApproachHit As ClsMove

        Public Sub New(ByVal Point As Point, ByVal Vector As Vektor3, Optional ByVal ID As String = "")
            VP = New VectorPoint(Point, Vector)
            Me.ID = ID
        End Sub

        Public Property Point As Point
            Get
                Return VP.Point
            End Get
            Set(value As Point)
                VP.Point = value
            End Set
        End Property

        Public Property Vector As Vektor3
            Get
                Return VP.Vector
            End Get
            Set(value As Vektor3)
                VP.Vector = value
            End Set
        End Property

        ''' <summary>A copy with the vector reversed when Flip is set.</summary>
        Public Function Flipped(ByVal Flip As Boolean) As ClsVWHit
            If Not Flip Then Return Me
            Return New ClsVWHit(Point, -Vector, ID) With {.MoveToApproachHit = MoveToApproachHit}
        End Function
    End Class

    Public Class ClsVWHits
        Inherits List(Of ClsVWHit)

        ''' <summary>The IDs of the hits in the part program, in order.</summary>
        Public ReadOnly Property HitsList As List(Of String)
            Get
                Return Me.Select(Function(h) h.ID).ToList
            End Get
        End Property

        Public Function FlipDependent(ByVal Flip As Boolean) As ClsVWHits
            Dim res As New ClsVWHits
            res.AddRange(Me.Select(Function(h) h.Flipped(Flip)))
            Return res
        End Function
    End Class

    ''' <summary>Hits on a surface, with the surface vector.</summary>
    Public Class ClsVWSurfaceHits
        Inherits ClsVWHits
        Public Property Vektor As Vektor3
    End Class

    ''' <summary>An edge point: the hit on the feature, the hit on the surface beside it and the IDs they got.</summary>
    Public Class ClsVWEdgePoint
        Public Property HitOnFeature As ClsVWHit
        Public Property HitOnSurface As ClsVWHit
        Public Property ProjectedPointsOnPlaneID As String

        Public ReadOnly Property HitOnFeatureID As String
            Get
                Return HitOnFeature?.ID
            End Get
        End Property
    End Class

    Public Class ClsVWEdgePoints
        Inherits List(Of ClsVWEdgePoint)

        Public Property Feature As ClsCSVFeature

        Public ReadOnly Property FeatureHitsIDList As List(Of String)
            Get
                Return Me.Select(Function(e) e.HitOnFeatureID).ToList
            End Get
        End Property

        ''' <summary>The IDs of the hits on the feature (FeatureHitsIDList).</summary>
        Public ReadOnly Property FeatureHitsList As List(Of String)
            Get
                Return FeatureHitsIDList
            End Get
        End Property

        Public ReadOnly Property SurfaceHitsIDList As List(Of String)
            Get
                Return Me.Where(Function(e) e.HitOnSurface IsNot Nothing).Select(Function(e) e.HitOnSurface.ID).ToList
            End Get
        End Property

        Public ReadOnly Property GetVWGEdgePointHitsListFlipDependent As IEnumerable(Of ClsVWEdgePoint)
            Get
                Return Me.Select(Function(e) New ClsVWEdgePoint With {.HitOnFeature = e.HitOnFeature?.Flipped(IsFlipped(Feature)),
                                     .HitOnSurface = e.HitOnSurface?.Flipped(IsFlipped(Feature)), .ProjectedPointsOnPlaneID = e.ProjectedPointsOnPlaneID})
            End Get
        End Property
    End Class

    ''' <summary>A move to a point (CAD coordinates), written in the current alignment.</summary>
    Public Class ClsMove
        Public Property Point As Point

        Public Sub New(ByVal Point As Point)
            Me.Point = Point
        End Sub

        Public Sub WriteMove(ByRef cmd As PCDLRN.Command)
            Point.ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
        End Sub
    End Class

    ''' <summary>The approach moves of a feature, for both sides of the sheet.</summary>
    Public Class ClsFeatureMoves
        Public Property Feature As ClsCSVFeature
        Public Property CentralMoveToApproachFeature As Point
        Public Property CentralMoveToApproachFeatureFlipped As Point
        Public Property MoveToApproachVap As ClsMove
        Public Property MoveToApproachVapFlipped As ClsMove

        Public Function GetCentralMoveToApproachFeatureFlipDependent() As Point
            Return If(IsFlipped(Feature), CentralMoveToApproachFeatureFlipped, CentralMoveToApproachFeature)
        End Function

        Public ReadOnly Property MoveToApproachVapFlipDependent As ClsMove
            Get
                Return If(IsFlipped(Feature), MoveToApproachVapFlipped, MoveToApproachVap)
            End Get
        End Property
    End Class

    ''' <summary>Measuring principle data of a hole: moves, edge points and the IDs of the hits used in the calculation.</summary>
    Public Class ClsMP
        Public Property Moves As ClsFeatureMoves
        Public Property HasErrorsDuringAccessCAD As Boolean
        Public Property VWEdgePoints As ClsVWEdgePoints
        Public Property RLKFeatureHitsFürBerechnung As New List(Of String)
        Public Property RLKFeatureHitsAufKurzerSeiteList As New List(Of String)
    End Class

    ''' <summary>Measuring principle data of a rectangular hole (EK).</summary>
    Public Class ClsEK
        Inherits ClsMP
    End Class

    ''' <summary>All hits of one VW hole measurement.</summary>
    Public Class ClsVWLochMessung
        Public Property Feature As ClsCSVFeature
        Public Property MP As ClsMP
        Public Property AlignHits As New ClsVWHits
        Public Property FeatHits As New ClsVWHits
        Public Property FeatHitsAtMeasureDepth As New ClsVWHits
        Public Property VapHits As New ClsVWHits
        Public Property LagebestHits As New ClsVWHits
        Public Property PlaneOnTopHits As New ClsVWSurfaceHits
        Public Property Istebene1Hits As New ClsVWSurfaceHits
        Public Property MoveToApproachVAP As ClsMove
        Public Property PrehitDistance As Double
        Public Property PrehitDistanceFlipped As Double
        ''' <summary>IDs of the hits projected into the nominal plane, filled by the writers.</summary>
        Public Property ProjectedPointsOnPlaneID As New List(Of String)

        ''' <summary>
        ''' The nominal hit pattern of a hole as the writers' steps describe it, in CAD coordinates, with the unflipped
        ''' vector N, U the main axis (I1 J1 K1, else any axis across N) and W = N x U: point 1 (VAP) on the surface 5 mm
        ''' from the edge along U, points 2 to 5 (Istebene 1, the alignment hits) on the surface 3 mm from the edge along
        ''' U, W, -U and -W, then the hits on the hole wall at the measuring depth, probed towards the inside: a round hole
        ''' (CIRCLE, diameter Var1) at 0, 90, 180 and 270 degrees; a polygon (POLYGON, six sides, inscribed diameter Var1,
        ''' a corner along U) in the middle of each side; a round slot (SLOT, length Var1, width Var2) three on each end
        ''' half circle at 20, 90 and 160 degrees; a rectangular hole (SLOT, Attr1 FLAT, length Var1, width Var2) in the
        ''' middle of each short side and two on each long side at a quarter of the length. For each wall hit an edge
        ''' point (a surface hit 3 mm outside, then the wall hit) and a position hit (LagebestHits); a rectangular hole
        ''' (ClsEK) keeps the wall hits of its edge points, and those of its short sides, for the calculation. Moves at
        ''' the auto-move distance above the center and the VAP (below them for the flipped side). Hits are named
        ''' Name_P&lt;n&gt;, numbered in this order. Other kinds get an empty pattern.
        ''' </summary>
        Public Shared Function Berechne(ByVal F As ClsCSVFeature) As ClsVWLochMessung
            Dim Rechteck As Boolean = F.PCDType = "SLOT" AndAlso F.Attr1 = "FLAT"
            Dim m As New ClsVWLochMessung With {.Feature = F, .MP = If(Rechteck, New ClsEK, New ClsMP)}
            m.MP.VWEdgePoints = New ClsVWEdgePoints With {.Feature = F}
            m.MP.Moves = New ClsFeatureMoves With {.Feature = F}
            Dim C As Point = F.Point, N As Vektor3 = Vektor3.Normalize(F.UnflippedVector)
            Dim L As Double = ClsCSVFeatures.ToDouble(F.Var1) / 2, B As Double = ClsCSVFeatures.ToDouble(F.Var2) / 2
            Dim U As Vektor3 = Vektor3.GetOrthoganalProjectedVectorToPlane(F.OrientVector, N, True)
            If Double.IsNaN(U.Lenght) Then U = Vektor3.GetOrthoganalProjectedVectorToPlane(If(System.Math.Abs(N.I) < 0.9, New Vektor3(1, 0, 0), New Vektor3(0, 1, 0)), N, True)
            Dim W As Vektor3 = Vektor3.Cross(N, U)
            Dim Radial = Function(Grad As Double) System.Math.Cos(Grad * System.Math.PI / 180) * U + System.Math.Sin(Grad * System.Math.PI / 180) * W
            ' The wall points on the edge with their outward direction; LU and LW the half extent of the hole along U and W.
            Dim Kante As New List(Of VectorPoint), LU As Double = L, LW As Double = L
            Select Case F.PCDType
                Case "CIRCLE"
                    Kante.AddRange({0, 90, 180, 270}.Select(Function(a) New VectorPoint(C + L * Radial(a), Radial(a))))
                Case "POLYGON"
                    Kante.AddRange({30, 90, 150, 210, 270, 330}.Select(Function(a) New VectorPoint(C + L * Radial(a), Radial(a))))
                    LU = L / System.Math.Cos(System.Math.PI / 6)
                Case "SLOT"
                    LW = B
                    If Rechteck Then
                        Kante.AddRange({New VectorPoint(C + L * U, U), New VectorPoint(C + L / 2 * U + B * W, W), New VectorPoint(C - L / 2 * U + B * W, W),
                                        New VectorPoint(C - L * U, -U), New VectorPoint(C - L / 2 * U - B * W, -W), New VectorPoint(C + L / 2 * U - B * W, -W)})
                    Else
                        Kante.AddRange({70, 0, -70}.Select(Function(a) New VectorPoint(C + (L - B) * U + B * Radial(a), Radial(a))))
                        Kante.AddRange({110, 180, 250}.Select(Function(a) New VectorPoint(C - (L - B) * U + B * Radial(a), Radial(a))))
                    End If
                Case Else
                    Return m
            End Select
            Dim i As Integer = 0
            Dim Name = Function() $"{F.CSVFeatureName}_P{Threading.Interlocked.Increment(i)}"
            Dim Wand = Function(k As VectorPoint) New ClsVWHit(k.Point - F.MeasureDepth * N, -k.Vector, Name())
            m.VapHits.Add(New ClsVWHit(C + (LU + 5) * U, N, Name()))
            m.Istebene1Hits.Vektor = N
            For a As Integer = 0 To 270 Step 90
                m.Istebene1Hits.Add(New ClsVWHit(C + (If(a Mod 180 = 0, LU, LW) + 3) * Radial(a), N, Name()))
            Next
            m.FeatHits.AddRange(Kante.Select(Wand).ToList)
            m.MP.VWEdgePoints.AddRange(Kante.Select(Function(k) New ClsVWEdgePoint With {.HitOnSurface = New ClsVWHit(k.Point + 3 * k.Vector, N, Name()), .HitOnFeature = Wand(k)}).ToList)
            m.LagebestHits.AddRange(Kante.Select(Wand).ToList)
            If Rechteck Then
                m.MP.RLKFeatureHitsFürBerechnung = m.MP.VWEdgePoints.FeatureHitsIDList
                m.MP.RLKFeatureHitsAufKurzerSeiteList = {0, 3}.Select(Function(k) m.MP.VWEdgePoints(k).HitOnFeatureID).ToList
            End If
            m.AlignHits.AddRange(m.Istebene1Hits)
            m.PlaneOnTopHits.AddRange(m.Istebene1Hits)
            m.PlaneOnTopHits.Vektor = N
            m.FeatHitsAtMeasureDepth.AddRange(m.FeatHits)
            Dim d As Double = F.AutoMoveDistance
            With m.MP.Moves
                .CentralMoveToApproachFeature = C + d * N
                .CentralMoveToApproachFeatureFlipped = C - d * N
                .MoveToApproachVap = New ClsMove(m.VapHits(0).Point + d * N)
                .MoveToApproachVapFlipped = New ClsMove(m.VapHits(0).Point - d * N)
            End With
            m.MoveToApproachVAP = m.MP.Moves.MoveToApproachVap
            Return m
        End Function

        Public Function GetIstebene1HitsFlipDependent() As ClsVWSurfaceHits
            Dim res As New ClsVWSurfaceHits With {.Vektor = If(IsFlipped(Feature) AndAlso Istebene1Hits.Vektor IsNot Nothing, -Istebene1Hits.Vektor, Istebene1Hits.Vektor)}
            res.AddRange(Istebene1Hits.FlipDependent(IsFlipped(Feature)))
            Return res
        End Function

        Public Function GetVAPFlipDependent() As ClsVWHit
            Return VapHits.FirstOrDefault?.Flipped(IsFlipped(Feature))
        End Function

        Public Function GetVWEdgePointsFlipDependent() As ClsVWEdgePoints
            Return MP?.VWEdgePoints
        End Function

        Public Function GetFeatureHitsAtMeasureDepthFlipDependent() As ClsVWHits
            Return FeatHitsAtMeasureDepth.FlipDependent(IsFlipped(Feature))
        End Function

        Public Function GetProjectedFeatureHits() As List(Of String)
            Return ProjectedPointsOnPlaneID
        End Function

        Public Function GetPrehitDistanceFlipDependent() As Double
            Return If(IsFlipped(Feature), PrehitDistanceFlipped, PrehitDistance)
        End Function
    End Class

End Namespace
