' STAND-IN for the outside RshKernel SDK (nominal geometry of the features). Each class holds what
' Init sets on it and hands it back; directions are returned as Nullable values, as the callers read
' them through .Value.
Imports RshKernel.Math
Imports RshKernel.Point

Namespace RshKernel.Feature

    ''' <summary>
    ''' Centre, normal and x direction shared by all nominals. A direction that was not given is the
    ''' zero vector.
    ''' </summary>
    Public MustInherit Class MFNominal
        Protected m_Center As MGPointT(Of Double)
        Protected m_NormalDir As MGVectorT(Of Double)
        Protected m_XDir As MGVectorT(Of Double)

        Public Function GetCenter() As MGPointT(Of Double)
            Return m_Center
        End Function

        Public Function GetNormalDir() As MGVectorT(Of Double)?
            Return m_NormalDir
        End Function

        Public Function GetXDir() As MGVectorT(Of Double)?
            Return m_XDir
        End Function
    End Class

    Public Class MFSurfacePoint
        Inherits MFNominal
        Private m_Thickness As Double

        Public Sub Init(center As MGPointT(Of Double), normal As MGVectorT(Of Double), thickness As Double)
            m_Center = center : m_NormalDir = normal : m_Thickness = thickness
        End Sub
    End Class

    Public Class MFCircle
        Inherits MFNominal
        Private m_Radius As Double

        Public Sub Init(center As MGPointT(Of Double), normal As MGVectorT(Of Double), radius As Double)
            m_Center = center : m_NormalDir = normal : m_Radius = radius
        End Sub

        Public Function GetRadius() As Double
            Return m_Radius
        End Function
    End Class

    ''' <summary>
    ''' Slot: normal, main axis (x direction), width and length.
    ''' </summary>
    Public Class MFRoundSlot
        Inherits MFNominal
        Private m_Width, m_Length As Double

        Public Sub Init(center As MGPointT(Of Double), normal As MGVectorT(Of Double), axis As MGVectorT(Of Double), width As Double, length As Double)
            m_Center = center : m_NormalDir = normal : m_XDir = axis : m_Width = width : m_Length = length
        End Sub

        Public Function GetWidth() As Double
            Return m_Width
        End Function

        Public Function GetLength() As Double
            Return m_Length
        End Function
    End Class

    Public Class MFSquareSlot
        Inherits MFRoundSlot
    End Class

    Public Class MFSphere
        Inherits MFNominal
        Private m_Radius As Double

        Public Sub Init(center As MGPointT(Of Double), radius As Double)
            m_Center = center : m_Radius = radius
        End Sub

        Public Sub SetNormalDir(normal As MGVectorT(Of Double))
            m_NormalDir = normal
        End Sub

        Public Function GetRadius() As Double
            Return m_Radius
        End Function
    End Class

    ''' <summary>
    ''' Cone: full apex angle in degrees, base radius and length; the top radius follows from them.
    ''' </summary>
    Public Class MFCone
        Inherits MFNominal
        Private m_Angle, m_BaseRadius, m_Length As Double

        Public Sub Init(center As MGPointT(Of Double), axis As MGVectorT(Of Double), angle As Double, baseRadius As Double, length As Double)
            m_Center = center : m_NormalDir = axis : m_Angle = angle : m_BaseRadius = baseRadius : m_Length = length
        End Sub

        Public Function GetAngle() As Double
            Return m_Angle
        End Function

        Public Function GetBaseRadius() As Double
            Return m_BaseRadius
        End Function

        Public Function GetTopRadius() As Double
            Return m_BaseRadius - m_Length * System.Math.Tan(m_Angle / 2 * System.Math.PI / 180)
        End Function

        Public Function GetLength() As Double
            Return m_Length
        End Function
    End Class

    Public Class MFCylinder
        Inherits MFNominal
        Private m_Radius, m_Length As Double

        Public Sub Init(center As MGPointT(Of Double), axis As MGVectorT(Of Double), radius As Double, length As Double)
            m_Center = center : m_NormalDir = axis : m_Radius = radius : m_Length = length
        End Sub

        Public Function GetRadius() As Double
            Return m_Radius
        End Function

        Public Function GetLength() As Double
            Return m_Length
        End Function
    End Class

    ''' <summary>
    ''' Regular polygon; its main dimension is the across-flats (inner) diameter.
    ''' </summary>
    Public Class MFRegularPolygon
        Inherits MFNominal
        Private m_Sides As Integer
        Private m_Diameter As Double

        Public Sub Init(center As MGPointT(Of Double), normal As MGVectorT(Of Double), axis As MGVectorT(Of Double), sides As Integer, diameter As Double)
            m_Center = center : m_NormalDir = normal : m_XDir = axis : m_Sides = sides : m_Diameter = diameter
        End Sub

        Public Function GetMainDimension() As Double
            Return m_Diameter
        End Function

        Public Function GetInnerDiameter() As Double
            Return m_Diameter
        End Function
    End Class

End Namespace
