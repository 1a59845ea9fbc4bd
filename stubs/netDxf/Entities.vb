' Stand-in replacement for the netDxf library: the entities the callers draw (LINE, CIRCLE).
Imports netDxf.Tables

Namespace Entities
    Public MustInherit Class Entity
        Public Property Layer As New Layer("0")
        Public Property Color As New AciColor(256)
        Friend MustOverride ReadOnly Property DxfName As String
        ''' <summary>The entity's own group code / value pairs.</summary>
        Friend MustOverride Function Codes() As Object()
    End Class

    Public Class Line : Inherits Entity
        Public Property StartPoint As Vector3
        Public Property EndPoint As Vector3

        Public Sub New(startPoint As Vector3, endPoint As Vector3)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint
        End Sub

        Friend Overrides ReadOnly Property DxfName As String = "LINE"

        Friend Overrides Function Codes() As Object()
            Return {10, StartPoint.X, 20, StartPoint.Y, 30, StartPoint.Z, 11, EndPoint.X, 21, EndPoint.Y, 31, EndPoint.Z}
        End Function
    End Class

    Public Class Circle : Inherits Entity
        Public Property Center As Vector3
        Public Property Radius As Double
        ''' <summary>
        ''' Unlike netDxf, whose Normal setter rejects the zero vector and stores the value
        ''' normalized, this stub keeps the normal as given, so a zero normal is accepted here and
        ''' only turns into NaN coordinates when Codes runs.
        ''' </summary>
        Public Property Normal As New Vector3(0, 0, 1)

        Public Sub New(center As Vector3, radius As Double)
            Me.Center = center : Me.Radius = radius
        End Sub

        Friend Overrides ReadOnly Property DxfName As String = "CIRCLE"

        ''' <summary>DXF stores a circle's centre in its object coordinate system (arbitrary axis algorithm on the normal).</summary>
        Friend Overrides Function Codes() As Object()
            Dim n = Unit(Normal.X, Normal.Y, Normal.Z)
            Dim ax = If(System.Math.Abs(n(0)) < 1 / 64 AndAlso System.Math.Abs(n(1)) < 1 / 64,
                        Unit(n(2), 0, -n(0)), Unit(-n(1), n(0), 0))
            Dim ay = Unit(n(1) * ax(2) - n(2) * ax(1), n(2) * ax(0) - n(0) * ax(2), n(0) * ax(1) - n(1) * ax(0))
            Dim dot = Function(a As Double()) Center.X * a(0) + Center.Y * a(1) + Center.Z * a(2)
            Return {10, dot(ax), 20, dot(ay), 30, dot(n), 40, Radius, 210, n(0), 220, n(1), 230, n(2)}
        End Function

        Private Shared Function Unit(x As Double, y As Double, z As Double) As Double()
            Dim l = System.Math.Sqrt(x * x + y * y + z * z)
            Return {x / l, y / l, z / l}
        End Function
    End Class
End Namespace
