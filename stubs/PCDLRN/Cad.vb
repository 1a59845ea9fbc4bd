' Stand-in for the measuring program's automation library (host program, not rebuilt): point data, matrices and the CAD model
' (triangles the host adds, no CAD kernel).
Imports System.Runtime.InteropServices

Public Interface IPoint
    Property X As Double
    Property Y As Double
    Property Z As Double
    Property I As Double
    Property J As Double
    Property K As Double
    Sub XYZ(X As Double, Y As Double, Z As Double)
    Sub IJK(I As Double, J As Double, K As Double)
End Interface

<ComImport, Guid("6F1D3C0A-3B59-4F6B-9E1A-2C7D5B8E4A10"), CoClass(GetType(PointDataClass))>
Public Interface PointData
    Inherits IPoint
End Interface

<ProgId("PCDLRN.PointData")>
Public Class PointDataClass
    Implements PointData
    Public Property X As Double Implements IPoint.X
    Public Property Y As Double Implements IPoint.Y
    Public Property Z As Double Implements IPoint.Z
    Public Property I As Double Implements IPoint.I
    Public Property J As Double Implements IPoint.J
    Public Property K As Double Implements IPoint.K

    Public Sub XYZ(X As Double, Y As Double, Z As Double) Implements IPoint.XYZ
        Me.X = X : Me.Y = Y : Me.Z = Z
    End Sub

    Public Sub IJK(I As Double, J As Double, K As Double) Implements IPoint.IJK
        Me.I = I : Me.J = J : Me.K = K
    End Sub
End Class

' Offset and three axes; forward maps a point of this system into its parent system.
<ProgId("PCDLRN.DmisMatrix")>
Public Class DmisMatrix
    Public Property Offset As PointData = P(0, 0, 0)
    Public Property PrimaryAxis As PointData = P(1, 0, 0)
    Public Property SecondaryAxis As PointData = P(0, 1, 0)
    Public Property TertiaryAxis As PointData = P(0, 0, 1)

    Private Shared Function P(x As Double, y As Double, z As Double) As PointData
        Dim r As New PointDataClass()
        r.XYZ(x, y, z)
        Return r
    End Function

    ' Origin at the point; the local axis that the plane type names runs along the vector, the other two complete it.
    Public Sub SetMatrix(vector As PointData, point As PointData, plane As ENUM_PLANE_TYPE)
        Dim l As Double = Math.Sqrt(vector.I ^ 2 + vector.J ^ 2 + vector.K ^ 2)
        Dim v() As Double = {vector.I / l, vector.J / l, vector.K / l}
        Dim h() As Double = If(Math.Abs(v(0)) < 0.9, {1.0, 0, 0}, {0, 1.0, 0})
        Dim u() As Double = Cross(h, v)
        l = Math.Sqrt(u(0) ^ 2 + u(1) ^ 2 + u(2) ^ 2)
        u = {u(0) / l, u(1) / l, u(2) / l}
        Dim w() As Double = Cross(v, u)
        Dim axes() As PointData = {P(u(0), u(1), u(2)), P(w(0), w(1), w(2)), P(v(0), v(1), v(2))}
        Dim a As Integer = LevelAxisIndex(plane)
        PrimaryAxis = axes((5 - a) Mod 3)
        SecondaryAxis = axes((3 - a) Mod 3)
        TertiaryAxis = axes((4 - a) Mod 3)
        Offset = P(point.X, point.Y, point.Z)
    End Sub

    ' 0 for the X axis planes, 1 for Y, 2 for Z (the level axis).
    Private Shared Function LevelAxisIndex(plane As ENUM_PLANE_TYPE) As Integer
        Select Case plane
            Case ENUM_PLANE_TYPE.XPLUS, ENUM_PLANE_TYPE.XMINUS : Return 0
            Case ENUM_PLANE_TYPE.YPLUS, ENUM_PLANE_TYPE.YMINUS : Return 1
        End Select
        Return 2
    End Function

    Public Function Copy() As DmisMatrix
        Dim o As PointData = Offset, a As PointData = PrimaryAxis, b As PointData = SecondaryAxis, c As PointData = TertiaryAxis
        Return New DmisMatrix With {.Offset = P(o.X, o.Y, o.Z), .PrimaryAxis = P(a.X, a.Y, a.Z), .SecondaryAxis = P(b.X, b.Y, b.Z), .TertiaryAxis = P(c.X, c.Y, c.Z)}
    End Function

    Public Function TransformDataForward(ByRef pd As PointData, type As ENUM_TRANSFORMATION_TYPES, plane As ENUM_PLANE_TYPE) As Boolean
        Dim a As PointData = PrimaryAxis, b As PointData = SecondaryAxis, c As PointData = TertiaryAxis
        Dim x As Double = pd.X, y As Double = pd.Y, z As Double = pd.Z, i As Double = pd.I, j As Double = pd.J, k As Double = pd.K
        pd.XYZ(Offset.X + x * a.X + y * b.X + z * c.X, Offset.Y + x * a.Y + y * b.Y + z * c.Y, Offset.Z + x * a.Z + y * b.Z + z * c.Z)
        pd.IJK(i * a.X + j * b.X + k * c.X, i * a.Y + j * b.Y + k * c.Y, i * a.Z + j * b.Z + k * c.Z)
        Return True
    End Function
End Class

Public Class DmisDialog
End Class

' Names a face of the model: CadSequence is its 1-based number (0 in an empty handle).
Public Class CadHandle
    Friend Sub New(Optional face As Integer = 0)
        CadSequence = face
    End Sub

    Public ReadOnly Property CadSequence As Integer
    Public ReadOnly Property Collection As Integer
    Public ReadOnly Property PartInstanceId As Integer
    Public ReadOnly Property SubCadId As Integer
End Class

Public Class CadPointOnSurface
    Friend Sub New(p As Double(), n As Double(), face As Integer)
        X = p(0) : Y = p(1) : Z = p(2)
        I = n(0) : J = n(1) : K = n(2)
        CadHandle = New CadHandle(face)
    End Sub

    Public ReadOnly Property CadHandle As CadHandle
    Public ReadOnly Property X As Double
    Public ReadOnly Property Y As Double
    Public ReadOnly Property Z As Double
    Public ReadOnly Property I As Double
    Public ReadOnly Property J As Double
    Public ReadOnly Property K As Double
End Class

Public Class CadPointsOnSurface
    Friend ReadOnly L As New List(Of CadPointOnSurface)

    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property

    ' 1-based, as the callers read it (1 to Count).
    Public ReadOnly Property Item(index As Integer) As CadPointOnSurface
        Get
            Return L(index - 1)
        End Get
    End Property
End Class

Public Class CadPolyLineOnSurface
    Public ReadOnly Property CadPoints As New CadPointsOnSurface()
End Class

Public Class CadPolyLinesOnSurface
    Friend ReadOnly L As New List(Of CadPolyLineOnSurface)

    Friend Sub New(model As CadModel)
        Parent = model
    End Sub

    ' The CAD model that made the section.
    Public ReadOnly Property Parent As CadModel

    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property

    ' 1-based, as the callers read it (1 to Count).
    Public ReadOnly Property Item(index As Integer) As CadPolyLineOnSurface
        Get
            Return L(index - 1)
        End Get
    End Property
End Class

Public Interface ICadModel
    Function GetEmptyCadHandle() As CadHandle
    Function CADModelFilename() As String
    Function CADProjectPoint(x As Double, y As Double, z As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION, boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION,
                             ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
    Function CadCollectionSliceEx(collection As ENUM_CAD_COLLECTIONS, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double,
                                  tolerance As Double, projectPoints As Boolean, sortPolylines As Boolean, cutoffDistance As Double, tessellation As Double) As CadPolyLinesOnSurface
End Interface

' The model is the triangles the host adds (AddTriangle); each query computes against them, and an empty model answers NO_HIT or an
' empty set of poly lines and leaves the ByRef outputs as they were. Filter, vector, boundary and collection options, and projectPoints,
' sortPolylines and cutoffDistance, are taken as given; the result vector is the face's outward normal.
Public Class CadModel
    Implements ICadModel
    ' Per face: its three corners and its normal.
    Private ReadOnly Faces As New List(Of Double()())

    Friend Sub New(pp As PartProgram)
        Parent = pp
    End Sub

    Public ReadOnly Property Parent As PartProgram

    ' A face with the right-hand outward normal (p2-p1)x(p3-p1), normalised.
    Public Sub AddTriangle(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, x3 As Double, y3 As Double, z3 As Double)
        Dim a As Double() = {x1, y1, z1}, b As Double() = {x2, y2, z2}, c As Double() = {x3, y3, z3}
        Faces.Add({a, b, c, Unit(Cross(Minus(b, a), Minus(c, a)))})
    End Sub

    Public Function GetEmptyCadHandle() As CadHandle Implements ICadModel.GetEmptyCadHandle
        Return New CadHandle()
    End Function

    Public Function CADModelFilename() As String Implements ICadModel.CADModelFilename
        Return ""
    End Function

    ' The nearest point on a face.
    Public Function CADProjectPoint(x As Double, y As Double, z As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION, boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION,
                                    ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT Implements ICadModel.CADProjectPoint
        Dim q As Double() = {x, y, z}
        Return Found(Enumerable.Range(0, Faces.Count).Select(Function(f) (Nearest(q, Faces(f)), f)), q, px, py, pz, pi, pj, pk, handle)
    End Function

    ' The hit of the line through the point along the vector that lies nearest the point; Forward and FIND_ANY_POINT_UNIDIRECTIONALLY only ahead.
    Public Function CADIntersectLine(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION,
                                     boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION, lineFlags As ENUM_CAD_LINE_INTERSECT_FLAGS,
                                     ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
        Dim o As Double() = {x, y, z}, d As Double() = {i, j, k}
        Dim ahead As Boolean = lineFlags = ENUM_CAD_LINE_INTERSECT_FLAGS.Forward OrElse lineFlags = ENUM_CAD_LINE_INTERSECT_FLAGS.FIND_ANY_POINT_UNIDIRECTIONALLY
        Dim hits As New List(Of (Double(), Integer))
        For f As Integer = 0 To Faces.Count - 1
            Dim n As Double() = Faces(f)(3)
            If Math.Abs(Dot(d, n)) < 0.000000001 Then Continue For
            Dim t As Double = Dot(Minus(Faces(f)(0), o), n) / Dot(d, n)
            Dim p As Double() = Plus(o, Times(d, t))
            If (t >= 0 OrElse Not ahead) AndAlso Inside(p, Faces(f)) Then hits.Add((p, f))
        Next
        Return Found(hits, o, px, py, pz, pi, pj, pk, handle)
    End Function

    ' The point of the cut of the faces with the plane through the point (normal i, j, k) that lies nearest the point.
    Public Function CADIntersectPlane(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION,
                                      boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION, ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
        Dim q As Double() = {x, y, z}
        Return Found(Cut(q, {i, j, k}).Select(Function(s) (OnSegment(q, s.A, s.B), s.Face)), q, px, py, pz, pi, pj, pk, handle)
    End Function

    Public Function CADSlice(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double) As CadPolyLinesOnSurface
        Return Slice(x, y, z, i, j, k, tolerance, 0)
    End Function

    Public Function CADSliceEx(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double, projectPoints As Boolean, sortPolylines As Boolean, cutoffDistance As Double, tessellation As Double) As CadPolyLinesOnSurface
        Return Slice(x, y, z, i, j, k, tolerance, tessellation)
    End Function

    Public Function CadCollectionSlice(collection As ENUM_CAD_COLLECTIONS, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double) As CadPolyLinesOnSurface
        Return Slice(x, y, z, i, j, k, tolerance, 0)
    End Function

    Public Function CadCollectionSliceEx(collection As ENUM_CAD_COLLECTIONS, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double,
                                         tolerance As Double, projectPoints As Boolean, sortPolylines As Boolean, cutoffDistance As Double, tessellation As Double) As CadPolyLinesOnSurface Implements ICadModel.CadCollectionSliceEx
        Return Slice(x, y, z, i, j, k, tolerance, tessellation)
    End Function

    ' The nearest of the candidates (point, face) to q into the outputs, with the face's normal and handle.
    Private Function Found(candidates As IEnumerable(Of (P As Double(), Face As Integer)), q As Double(), ByRef px As Double, ByRef py As Double, ByRef pz As Double,
                           ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
        Dim best = candidates.OrderBy(Function(c) Length(Minus(c.P, q))).FirstOrDefault()
        If best.P Is Nothing Then Return ENUM_CAD_RESULT.NO_HIT
        Dim n As Double() = Faces(best.Face)(3)
        px = best.P(0) : py = best.P(1) : pz = best.P(2)
        pi = n(0) : pj = n(1) : pk = n(2)
        handle = New CadHandle(best.Face + 1)
        Return ENUM_CAD_RESULT.HIT
    End Function

    Private Class Segment
        Friend A, B As Double()
        Friend Face As Integer
    End Class

    ' Each face's cut with the plane through o normal to n: a segment where its corners lie on both sides (a corner on the plane counts
    ' as above, so an edge in the plane comes from the face below it).
    Private Function Cut(o As Double(), n As Double()) As List(Of Segment)
        Dim r As New List(Of Segment)
        For f As Integer = 0 To Faces.Count - 1
            Dim c As Double()() = Faces(f)
            Dim d As Double() = c.Take(3).Select(Function(p) Dot(Minus(p, o), n)).ToArray()
            Dim ends As New List(Of Double())
            For e As Integer = 0 To 2
                Dim e2 As Integer = (e + 1) Mod 3
                If (d(e) < 0) <> (d(e2) < 0) Then ends.Add(Plus(c(e), Times(Minus(c(e2), c(e)), d(e) / (d(e) - d(e2)))))
            Next
            If ends.Count = 2 AndAlso Length(Minus(ends(1), ends(0))) > 0 Then r.Add(New Segment With {.A = ends(0), .B = ends(1), .Face = f})
        Next
        Return r
    End Function

    ' The cut joined into poly lines (ends within the tolerance join); each segment gives its start and, with a tessellation, a point
    ' every tessellation along it, each with its face's normal and handle.
    Private Function Slice(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double, tessellation As Double) As CadPolyLinesOnSurface
        Dim r As New CadPolyLinesOnSurface(Me)
        Dim rest As List(Of Segment) = Cut({x, y, z}, {i, j, k})
        tolerance = Math.Max(tolerance, 0.000001)
        Do While rest.Count > 0
            Dim chain As New List(Of Segment) From {rest(0)}
            rest.RemoveAt(0)
            For pass As Integer = 1 To 2
                Do
                    Dim tail As Double() = chain.Last().B
                    Dim s As Segment = rest.Find(Function(c) Length(Minus(c.A, tail)) <= tolerance OrElse Length(Minus(c.B, tail)) <= tolerance)
                    If s Is Nothing Then Exit Do
                    rest.Remove(s)
                    chain.Add(If(Length(Minus(s.A, tail)) <= tolerance, s, New Segment With {.A = s.B, .B = s.A, .Face = s.Face}))
                Loop
                chain = chain.AsEnumerable().Reverse().Select(Function(c) New Segment With {.A = c.B, .B = c.A, .Face = c.Face}).ToList()
            Next
            Dim line As New CadPolyLineOnSurface()
            For Each s As Segment In chain
                Dim l As Double = Length(Minus(s.B, s.A)), t As Double = 0
                Do
                    line.CadPoints.L.Add(New CadPointOnSurface(Plus(s.A, Times(Minus(s.B, s.A), If(l > 0, t / l, 0))), Faces(s.Face)(3), s.Face + 1))
                    t += tessellation
                Loop While tessellation > 0 AndAlso t < l
            Next
            line.CadPoints.L.Add(New CadPointOnSurface(chain.Last().B, Faces(chain.Last().Face)(3), chain.Last().Face + 1))
            r.L.Add(line)
        Loop
        Return r
    End Function

    Private Shared Function Nearest(q As Double(), c As Double()()) As Double()
        Dim p As Double() = Minus(q, Times(c(3), Dot(Minus(q, c(0)), c(3))))
        If Inside(p, c) Then Return p
        Return {OnSegment(q, c(0), c(1)), OnSegment(q, c(1), c(2)), OnSegment(q, c(2), c(0))}.OrderBy(Function(e) Length(Minus(e, q))).First()
    End Function

    ' p in the face's plane lies within its three edges.
    Private Shared Function Inside(p As Double(), c As Double()()) As Boolean
        Return Enumerable.Range(0, 3).All(Function(e) Dot(Cross(Minus(c((e + 1) Mod 3), c(e)), Minus(p, c(e))), c(3)) >= -0.000000001)
    End Function

    Private Shared Function OnSegment(q As Double(), a As Double(), b As Double()) As Double()
        Dim ab As Double() = Minus(b, a)
        Dim l2 As Double = Dot(ab, ab)
        Return Plus(a, Times(ab, If(l2 > 0, Math.Max(0, Math.Min(1, Dot(Minus(q, a), ab) / l2)), 0)))
    End Function
End Class

' Vector arithmetic on {x, y, z} arrays.
Friend Module Vec
    Friend Function Cross(a() As Double, b() As Double) As Double()
        Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
    End Function

    Friend Function Dot(a() As Double, b() As Double) As Double
        Return a(0) * b(0) + a(1) * b(1) + a(2) * b(2)
    End Function

    Friend Function Minus(a() As Double, b() As Double) As Double()
        Return {a(0) - b(0), a(1) - b(1), a(2) - b(2)}
    End Function

    Friend Function Plus(a() As Double, b() As Double) As Double()
        Return {a(0) + b(0), a(1) + b(1), a(2) + b(2)}
    End Function

    Friend Function Times(a() As Double, s As Double) As Double()
        Return {a(0) * s, a(1) * s, a(2) * s}
    End Function

    Friend Function Length(a() As Double) As Double
        Return Math.Sqrt(Dot(a, a))
    End Function

    Friend Function Unit(a() As Double) As Double()
        Return Times(a, 1 / Length(a))
    End Function
End Module
