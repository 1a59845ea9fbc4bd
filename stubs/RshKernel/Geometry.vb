' STAND-IN for the outside RshKernel SDK (vector and point types). Written from the calls the
' project makes; the type parameter is kept for the callers, the values are held as Double.
Namespace RshKernel.Math

    Public Structure MGVectorT(Of T)
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Operator -(v As MGVectorT(Of T)) As MGVectorT(Of T)
            Return New MGVectorT(Of T)(-v.X, -v.Y, -v.Z)
        End Operator

        Public Shared Operator *(v As MGVectorT(Of T), f As Double) As MGVectorT(Of T)
            Return New MGVectorT(Of T)(v.X * f, v.Y * f, v.Z * f)
        End Operator

        Public Overrides Function ToString() As String
            Return X & ", " & Y & ", " & Z
        End Function
    End Structure

End Namespace

Namespace RshKernel.Point

    Public Structure MGPointT(Of T)
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Operator +(p As MGPointT(Of T), v As RshKernel.Math.MGVectorT(Of T)) As MGPointT(Of T)
            Return New MGPointT(Of T)(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        ' A point taken where a vector is asked for gives the vector from the origin to it.
        Public Shared Widening Operator CType(p As MGPointT(Of T)) As RshKernel.Math.MGVectorT(Of T)
            Return New RshKernel.Math.MGVectorT(Of T)(p.X, p.Y, p.Z)
        End Operator
    End Structure

End Namespace
