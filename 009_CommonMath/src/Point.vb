Imports System.Globalization

Namespace WAI

	''' <summary>
	''' Point in space with the coordinates X, Y, Z. New Point() is the origin.
	''' </summary>
	Public Class Point

		Public Property X As Double
		Public Property Y As Double
		Public Property Z As Double

#Region "Constructors"

		Public Sub New()
		End Sub

		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
			Me.X = x
			Me.Y = y
			Me.Z = z
		End Sub

		Public Sub New(ByVal Point As Point)
			Me.New(Point.X, Point.Y, Point.Z)
		End Sub

#End Region 'Constructors

#Region "Instance Members"

		''' <summary>
		''' Sets all three coordinates.
		''' </summary>
		Public Sub XYZ(ByVal x As Double, ByVal y As Double, ByVal z As Double)
			Me.X = x
			Me.Y = y
			Me.Z = z
		End Sub

		''' <summary>
		''' Distance from the origin.
		''' </summary>
		Public ReadOnly Property Lenght As Double
			Get
				Return ToVector().Lenght
			End Get
		End Property

		Public Function ToVector() As Vektor3
			Return New Vektor3(X, Y, Z)
		End Function

		Public Function ToNormalizedVector() As Vektor3
			Return ToVector().Normalize()
		End Function

		Public Function ProjectToLine(ByVal Line As Line) As Point
			Return Point3.ProjectPointToLine(Me, Line)
		End Function

		Public Overrides Function ToString() As String
			Return String.Format(CultureInfo.InvariantCulture, "{0:F4} {1:F4} {2:F4}", X, Y, Z)
		End Function

#End Region 'Instance Members

#Region "Operators"

		Public Shared Operator +(ByVal p1 As Point, ByVal p2 As Point) As Point
			Return New Point(p1.X + p2.X, p1.Y + p2.Y, p1.Z + p2.Z)
		End Operator

		Public Shared Operator -(ByVal p1 As Point, ByVal p2 As Point) As Point
			Return New Point(p1.X - p2.X, p1.Y - p2.Y, p1.Z - p2.Z)
		End Operator

		Public Shared Operator +(ByVal p As Point, ByVal v As Vektor3) As Point
			Return New Point(p.X + v.I, p.Y + v.J, p.Z + v.K)
		End Operator

		Public Shared Operator -(ByVal p As Point, ByVal v As Vektor3) As Point
			Return New Point(p.X - v.I, p.Y - v.J, p.Z - v.K)
		End Operator

		Public Shared Operator *(ByVal d As Double, ByVal p As Point) As Point
			Return New Point(d * p.X, d * p.Y, d * p.Z)
		End Operator

#End Region 'Operators

	End Class

	''' <summary>
	''' A point with a direction, e.g. a hit with its surface vector.
	''' </summary>
	Public Class VectorPoint

		Public Property Point As Point
		Public Property Vector As Vektor3

		Public Sub New()
			Me.New(New Point, New Vektor3)
		End Sub

		Public Sub New(ByVal Point As Point, ByVal Vector As Vektor3)
			Me.Point = Point
			Me.Vector = Vector
		End Sub

		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal i As Double, ByVal j As Double, ByVal k As Double)
			Me.New(New Point(x, y, z), New Vektor3(i, j, k))
		End Sub

		' The coordinates and components one by one.
		Public ReadOnly Property X As Double
			Get
				Return Point.X
			End Get
		End Property

		Public ReadOnly Property Y As Double
			Get
				Return Point.Y
			End Get
		End Property

		Public ReadOnly Property Z As Double
			Get
				Return Point.Z
			End Get
		End Property

		Public ReadOnly Property I As Double
			Get
				Return Vector.I
			End Get
		End Property

		Public ReadOnly Property J As Double
			Get
				Return Vector.J
			End Get
		End Property

		Public ReadOnly Property K As Double
			Get
				Return Vector.K
			End Get
		End Property

	End Class

	''' <summary>
	''' Plane through Point with the normal Vector.
	''' </summary>
	Public Class Plane

		Public Property Point As Point
		Public Property Vector As Vektor3
		Public Property Name As String

		Public Sub New()
			Me.New(New Point, New Vektor3(0, 0, 1), String.Empty)
		End Sub

		Public Sub New(ByVal Point As Point, ByVal Vector As Vektor3, Optional ByVal Name As String = "")
			Me.Point = Point
			Me.Vector = Vector
			Me.Name = Name
		End Sub

		''' <summary>The plane's normal as a line: through its point along its vector.</summary>
		Public Shared Narrowing Operator CType(ByVal Plane As Plane) As Line
			Return New Line(Plane.Point, Plane.Vector, 0, Plane.Name)
		End Operator

	End Class

	''' <summary>
	''' Line from Point along the unit Vector, Length long. Intersections and projections treat it
	''' as endless.
	''' </summary>
	Public Class Line

		Public Property Point As Point
		Public Property Vector As Vektor3
		Public Property Length As Double
		Public Property Name As String

		Public Sub New()
			Me.New(New Point, New Vektor3(0, 0, 1), 0, String.Empty)
		End Sub

		''' <summary>
		''' Line from StartPoint to EndPoint.
		''' </summary>
		Public Sub New(ByVal StartPoint As Point, ByVal EndPoint As Point)
			Me.New(StartPoint, Vektor3.Normalize(EndPoint - StartPoint), (EndPoint - StartPoint).Lenght, String.Empty)
		End Sub

		Public Sub New(ByVal Point As Point, ByVal Vector As Vektor3, Optional ByVal Length As Double = 0, Optional ByVal Name As String = "")
			Me.Point = Point
			Me.Vector = Vektor3.Normalize(Vector)
			Me.Length = Length
			Me.Name = Name
		End Sub

		''' <summary>
		''' The line where the two planes meet, along n1 x n2, through the point of it nearest to
		''' Plane1.Point; Nothing for parallel planes.
		''' </summary>
		Public Shared Function IntersetctPlanePlane(ByVal Plane1 As Plane, ByVal Plane2 As Plane) As Line
			Dim n1 As Vektor3 = Plane1.Vector
			Dim n2 As Vektor3 = Plane2.Vector
			Dim vDirection As Vektor3 = Vektor3.Cross(n1, n2)
			Dim dNenner As Double = Vektor3.Dot(vDirection, vDirection)
			If dNenner < Epsilon Then Return Nothing
			' The point solves n1·x = d1, n2·x = d2 and direction·x = direction·Plane1.Point.
			Dim d1 As Double = Vektor3.Dot(n1, Plane1.Point.ToVector())
			Dim d2 As Double = Vektor3.Dot(n2, Plane2.Point.ToVector())
			Dim d3 As Double = Vektor3.Dot(vDirection, Plane1.Point.ToVector())
			Dim vPoint As Vektor3 = (d1 * Vektor3.Cross(n2, vDirection) + d2 * Vektor3.Cross(vDirection, n1) + d3 * Vektor3.Cross(n1, n2)) * (1.0 / Vektor3.Dot(n1, Vektor3.Cross(n2, vDirection)))
			Return New Line(vPoint.ToPoint(), vDirection)
		End Function

	End Class

End Namespace
