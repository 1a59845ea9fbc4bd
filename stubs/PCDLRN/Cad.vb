' Stand-in for the measuring program's automation library (host program, not rebuilt): point data, matrices and the CAD model (no CAD kernel: queries find nothing).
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
        Dim a As Integer = Select1(plane)
        PrimaryAxis = axes((5 - a) Mod 3)
        SecondaryAxis = axes((3 - a) Mod 3)
        TertiaryAxis = axes((4 - a) Mod 3)
        Offset = P(point.X, point.Y, point.Z)
    End Sub

    ' 0 for the X axis planes, 1 for Y, 2 for Z (the level axis).
    Private Shared Function Select1(plane As ENUM_PLANE_TYPE) As Integer
        Select Case plane
            Case ENUM_PLANE_TYPE.XPLUS, ENUM_PLANE_TYPE.XMINUS : Return 0
            Case ENUM_PLANE_TYPE.YPLUS, ENUM_PLANE_TYPE.YMINUS : Return 1
        End Select
        Return 2
    End Function

    Private Shared Function Cross(a() As Double, b() As Double) As Double()
        Return {a(1) * b(2) - a(2) * b(1), a(2) * b(0) - a(0) * b(2), a(0) * b(1) - a(1) * b(0)}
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

Public Class CadHandle
    Public ReadOnly Property CadSequence As Integer
    Public ReadOnly Property Collection As Integer
    Public ReadOnly Property PartInstanceId As Integer
    Public ReadOnly Property SubCadId As Integer
End Class

Public Class CadPointOnSurface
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

' No CAD model is loaded in the stand-in: every query answers NO_HIT or an empty set of poly lines, and leaves the ByRef outputs as they were.
Public Class CadModel
    Implements ICadModel

    Friend Sub New(pp As PartProgram)
        Parent = pp
    End Sub

    Public ReadOnly Property Parent As PartProgram

    Public Function GetEmptyCadHandle() As CadHandle Implements ICadModel.GetEmptyCadHandle
        Return New CadHandle()
    End Function

    Public Function CADModelFilename() As String Implements ICadModel.CADModelFilename
        Return ""
    End Function

    Public Function CADProjectPoint(x As Double, y As Double, z As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION, boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION,
                                    ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT Implements ICadModel.CADProjectPoint
        Return ENUM_CAD_RESULT.NO_HIT
    End Function

    Public Function CADIntersectLine(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION,
                                     boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION, lineFlags As ENUM_CAD_LINE_INTERSECT_FLAGS,
                                     ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
        Return ENUM_CAD_RESULT.NO_HIT
    End Function

    Public Function CADIntersectPlane(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, filter As ENUM_CAD_GEOMETRY_FILTER_FLAGS, vectorOption As ENUM_CAD_VECTOR_OPTION,
                                      boundary As ENUM_CAD_SURFACE_BOUNDARY_OPTION, ByRef px As Double, ByRef py As Double, ByRef pz As Double, ByRef pi As Double, ByRef pj As Double, ByRef pk As Double, ByRef handle As CadHandle) As ENUM_CAD_RESULT
        Return ENUM_CAD_RESULT.NO_HIT
    End Function

    Public Function CADSlice(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double) As CadPolyLinesOnSurface
        Return New CadPolyLinesOnSurface(Me)
    End Function

    Public Function CADSliceEx(x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double, projectPoints As Boolean, sortPolylines As Boolean, cutoffDistance As Double, tessellation As Double) As CadPolyLinesOnSurface
        Return New CadPolyLinesOnSurface(Me)
    End Function

    Public Function CadCollectionSlice(collection As ENUM_CAD_COLLECTIONS, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double, tolerance As Double) As CadPolyLinesOnSurface
        Return New CadPolyLinesOnSurface(Me)
    End Function

    Public Function CadCollectionSliceEx(collection As ENUM_CAD_COLLECTIONS, x As Double, y As Double, z As Double, i As Double, j As Double, k As Double,
                                         tolerance As Double, projectPoints As Boolean, sortPolylines As Boolean, cutoffDistance As Double, tessellation As Double) As CadPolyLinesOnSurface Implements ICadModel.CadCollectionSliceEx
        Return New CadPolyLinesOnSurface(Me)
    End Function
End Class
