Imports System.Globalization

Namespace WAI

	''' <summary>
	''' Holds Vektor3, Point3 and AXIS_TYPE. As a Module its types are promoted to the namespace, so
	''' WAI.Vektor3 and WAI.Structures.Vektor3 are the same type.
	''' </summary>
	Public Module Structures

		''' <summary>
		''' PCD axis of a direction. The numbers follow PCDLRN.ENUM_AXIS_TYPE (0 +Z, 1 +X, 2 +Y,
		''' 3 -Z, 4 -X, 5 -Y), because callers cast the result to it. The plain names are the minus
		''' directions, the P names the plus directions.
		''' </summary>
		Public Enum AXIS_TYPE
			ZP_AXIS = 0
			XP_AXIS = 1
			YP_AXIS = 2
			Z_AXIS = 3
			X_AXIS = 4
			Y_AXIS = 5
		End Enum

		''' <summary>
		''' Direction or free vector with the components I, J, K.
		''' </summary>
		Public Class Vektor3

			Public Property I As Double
			Public Property J As Double
			Public Property K As Double

#Region "Constructors"

			Public Sub New()
			End Sub

			Public Sub New(ByVal i As Double, ByVal j As Double, ByVal k As Double)
				Me.I = i
				Me.J = j
				Me.K = k
			End Sub

			Public Sub New(ByVal Vector As Vektor3)
				Me.New(Vector.I, Vector.J, Vector.K)
			End Sub

#End Region 'Constructors

#Region "Instance Members"

			Public ReadOnly Property Lenght As Double
				Get
					Return System.Math.Sqrt(I * I + J * J + K * K)
				End Get
			End Property

			''' <summary>
			''' Scales this vector to length 1 in place and returns it. A zero vector gets NaN
			''' components (0 / 0), which callers test with Double.IsNaN(.Lenght).
			''' </summary>
			Public Function Normalize() As Vektor3
				Dim dLenght As Double = Lenght
				I /= dLenght
				J /= dLenght
				K /= dLenght
				Return Me
			End Function

			''' <summary>
			''' True when the two vectors point into opposite half-spaces (negative dot product).
			''' </summary>
			Public Function IstGegenläufig(ByVal Vector As Vektor3) As Boolean
				Return Dot(Me, Vector) < 0
			End Function

			''' <summary>
			''' The part of this vector along Vector.
			''' </summary>
			Public Function ProjectedToVector(ByVal Vector As Vektor3) As Vektor3
				Return GetOrthoganalProjectedVector(Me, Vector)
			End Function

			''' <summary>
			''' This vector with its part along the plane normal removed, scaled to length 1.
			''' </summary>
			Public Function ProjectIntoPlane(ByVal Plane As Plane) As Vektor3
				Return GetOrthoganalProjectedVectorToPlane(Me, Plane.Vector, True)
			End Function

			Public Function ToPoint() As Point
				Return New Point(I, J, K)
			End Function

			Public Function GetPCDLevelAxisForVW(ByVal Reverse As Boolean) As AXIS_TYPE
				Return GetPCDLevelAxisForVW(Me, Reverse)
			End Function

			Public Overrides Function ToString() As String
				Return String.Format(CultureInfo.InvariantCulture, "{0:F6} {1:F6} {2:F6}", I, J, K)
			End Function

#End Region 'Instance Members

#Region "Operators"

			Public Shared Operator +(ByVal v1 As Vektor3, ByVal v2 As Vektor3) As Vektor3
				Return New Vektor3(v1.I + v2.I, v1.J + v2.J, v1.K + v2.K)
			End Operator

			Public Shared Operator -(ByVal v1 As Vektor3, ByVal v2 As Vektor3) As Vektor3
				Return New Vektor3(v1.I - v2.I, v1.J - v2.J, v1.K - v2.K)
			End Operator

			Public Shared Operator -(ByVal v As Vektor3) As Vektor3
				Return New Vektor3(-v.I, -v.J, -v.K)
			End Operator

			Public Shared Operator *(ByVal d As Double, ByVal v As Vektor3) As Vektor3
				Return New Vektor3(d * v.I, d * v.J, d * v.K)
			End Operator

			Public Shared Operator *(ByVal v As Vektor3, ByVal d As Double) As Vektor3
				Return d * v
			End Operator

#End Region 'Operators

#Region "Shared Members"

			Public Shared Function Dot(ByVal v1 As Vektor3, ByVal v2 As Vektor3) As Double
				Return v1.I * v2.I + v1.J * v2.J + v1.K * v2.K
			End Function

			Public Shared Function Cross(ByVal v1 As Vektor3, ByVal v2 As Vektor3) As Vektor3
				Return New Vektor3(v1.J * v2.K - v1.K * v2.J, v1.K * v2.I - v1.I * v2.K, v1.I * v2.J - v1.J * v2.I)
			End Function

			''' <summary>
			''' A normalised copy; Vector itself is left as it is. A zero vector gives NaN.
			''' </summary>
			Public Shared Function Normalize(ByVal Vector As Vektor3) As Vektor3
				Return New Vektor3(Vector).Normalize()
			End Function

			Public Shared Function Normalize(ByVal Point As Point) As Vektor3
				Return Point.ToVector().Normalize()
			End Function

			''' <summary>
			''' Angle between the two vectors in degrees, 0 to 180.
			''' </summary>
			Public Shared Function WinkelZwischen(ByVal v1 As Vektor3, ByVal v2 As Vektor3) As Double
				' Atan2 of |v1 x v2| and v1 . v2 stays exact near 0 and 180 degrees, where Acos does not.
				Return System.Math.Atan2(Cross(v1, v2).Lenght, Dot(v1, v2)) * 180.0 / System.Math.PI
			End Function

			''' <summary>
			''' Orthogonal projection of Vector onto the line of Direction: (v·d / d·d) d. It lies
			''' along Direction, turned towards Vector, with length |v| cos(angle).
			''' </summary>
			Public Shared Function GetOrthoganalProjectedVector(ByVal Vector As Vektor3, ByVal Direction As Vektor3) As Vektor3
				Return (Dot(Vector, Direction) / Dot(Direction, Direction)) * Direction
			End Function

			''' <summary>
			''' Vector minus its part along PlaneVector, i.e. its projection into the plane with
			''' that normal; scaled to length 1 when Normalize is True.
			''' </summary>
			Public Shared Function GetOrthoganalProjectedVectorToPlane(ByVal Vector As Vektor3, ByVal PlaneVector As Vektor3, Optional ByVal Normalize As Boolean = False) As Vektor3
				Dim vProjected As Vektor3 = Vector - GetOrthoganalProjectedVector(Vector, PlaneVector)
				If Normalize Then vProjected.Normalize()
				Return vProjected
			End Function

			''' <summary>
			''' The PCD axis nearest to Vector, with its sign (the level axis of a plane with
			''' this normal). Reverse takes the opposite direction.
			''' </summary>
			Public Shared Function GetPCDLevelAxisForVW(ByVal Vector As Vektor3, Optional ByVal Reverse As Boolean = False) As AXIS_TYPE
				Dim d As Double = If(Reverse, -1.0, 1.0)
				If System.Math.Abs(Vector.K) >= System.Math.Abs(Vector.I) AndAlso System.Math.Abs(Vector.K) >= System.Math.Abs(Vector.J) Then
					Return If(d * Vector.K >= 0, AXIS_TYPE.ZP_AXIS, AXIS_TYPE.Z_AXIS)
				ElseIf System.Math.Abs(Vector.I) >= System.Math.Abs(Vector.J) Then
					Return If(d * Vector.I >= 0, AXIS_TYPE.XP_AXIS, AXIS_TYPE.X_AXIS)
				End If
				Return If(d * Vector.J >= 0, AXIS_TYPE.YP_AXIS, AXIS_TYPE.Y_AXIS)
			End Function

			Public Shared Function GetPCDLevelAxis(ByVal Vector As Vektor3) As AXIS_TYPE
				Return GetPCDLevelAxisForVW(Vector)
			End Function

			''' <summary>
			''' The PCD axis nearest to Vector, without sign (always the plus value), as callers
			''' turn it into a toggle index (1 + axis: Z 1, X 2, Y 3).
			''' </summary>
			Public Shared Function GetPCDRotateAxisForVW(ByVal Vector As Vektor3, Optional ByVal Reverse As Boolean = False) As AXIS_TYPE
				Return CType(GetPCDLevelAxisForVW(Vector, Reverse) Mod 3, AXIS_TYPE)
			End Function

			Public Shared Function GetPCDOriginAxisForVW(ByVal Vector As Vektor3) As AXIS_TYPE
				Return GetPCDRotateAxisForVW(Vector)
			End Function

#End Region 'Shared Members

		End Class

		''' <summary>
		''' Point, line and plane functions.
		''' </summary>
		Public NotInheritable Class Point3

			Private Sub New()
			End Sub

			Public Shared Function Subtract(ByVal p1 As Point, ByVal p2 As Point) As Point
				Return p1 - p2
			End Function

			''' <summary>
			''' Signed distance of Point from Plane, positive on the side the plane vector points to.
			''' </summary>
			Public Shared Function DistancePointPlane(ByVal Point As Point, ByVal Plane As Plane) As Double
				Return Vektor3.Dot((Point - Plane.Point).ToVector(), Plane.Vector) / Plane.Vector.Lenght
			End Function

			''' <summary>
			''' Foot of the perpendicular from Point onto Plane.
			''' </summary>
			Public Shared Function ProjectPointToPlane(ByVal Point As Point, ByVal Plane As Plane) As Point
				Return Point - DistancePointPlane(Point, Plane) * Vektor3.Normalize(Plane.Vector)
			End Function

			''' <summary>
			''' Foot of the perpendicular from Point onto the (endless) Line.
			''' </summary>
			Public Shared Function ProjectPointToLine(ByVal Point As Point, ByVal Line As Line) As Point
				Return Line.Point + Vektor3.GetOrthoganalProjectedVector((Point - Line.Point).ToVector(), Line.Vector)
			End Function

			''' <summary>
			''' Where Line pierces Plane; Nothing when the line runs parallel to the plane.
			''' </summary>
			Public Shared Function IntersectLinePlane(ByVal Line As Line, ByVal Plane As Plane) As Point
				Dim dNenner As Double = Vektor3.Dot(Line.Vector, Plane.Vector)
				If System.Math.Abs(dNenner) < Epsilon Then Return Nothing
				Return Line.Point + (Vektor3.Dot((Plane.Point - Line.Point).ToVector(), Plane.Vector) / dNenner) * Line.Vector
			End Function

			''' <summary>
			''' The point of Line1 nearest to Line2, which is their crossing point when they meet;
			''' Nothing for parallel lines.
			''' </summary>
			Public Shared Function IntersectLineLine(ByVal Line1 As Line, ByVal Line2 As Line) As Point
				Dim vNormal As Vektor3 = Vektor3.Cross(Line1.Vector, Line2.Vector)
				Dim dNenner As Double = Vektor3.Dot(vNormal, vNormal)
				If dNenner < Epsilon Then Return Nothing
				Dim vDelta As Vektor3 = (Line2.Point - Line1.Point).ToVector()
				Return Line1.Point + (Vektor3.Dot(Vektor3.Cross(vDelta, Line2.Vector), vNormal) / dNenner) * Line1.Vector
			End Function

			''' <summary>
			''' A point of the line where the two planes meet (see Line.IntersetctPlanePlane);
			''' Nothing for parallel planes.
			''' </summary>
			Public Shared Function FromPlanePlaneLineIntersection(ByVal Plane1 As Plane, ByVal Plane2 As Plane) As Point
				Return Line.IntersetctPlanePlane(Plane1, Plane2)?.Point
			End Function

		End Class

		Friend Const Epsilon As Double = 0.000000000001

	End Module

End Namespace
