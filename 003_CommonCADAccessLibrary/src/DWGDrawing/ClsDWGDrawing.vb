Imports ACadSharp
Imports ACadSharp.Entities
Imports CSMath

Namespace DWGDrawing
    ''' <summary>
    ''' Draws points and simple solids as wireframes of lines and circles into an ACadSharp
    ''' document. The caller owns the document and saves it. Lengths are in drawing units; an
    ''' extrusion (thickness, height) runs along +Z.
    ''' </summary>
    Public Class ClsDWGDrawing

        ''' <summary>A line from the point along the normalised vector, and a circle of the sphere diameter at the point.</summary>
        Public Shared Sub DrawVectorPointAsArrow(VP As Common.Math.WAI.VectorPoint, doc As CadDocument, arrowLength As Double, sphereDiameter As Double, color As Color)
            Dim v = Common.Math.WAI.Vektor3.Normalize(VP.Vector)
            Dim p As New XYZ(VP.Point.X, VP.Point.Y, VP.Point.Z)
            DrawLine(p, Offset(p, v.I * arrowLength, v.J * arrowLength, v.K * arrowLength), doc, color, 0)
            DrawSphere(p, doc, color, sphereDiameter / 2)
        End Sub

        ''' <summary>A circle in the XY plane; with a thickness, also its top circle and four side lines.</summary>
        Public Shared Sub DrawCircle(center As XYZ, radius As Double, doc As CadDocument, color As Color, thickness As Double)
            doc.Entities.Add(New Circle With {.Center = center, .Radius = radius, .Color = color})
            If thickness = 0 Then Return
            doc.Entities.Add(New Circle With {.Center = Offset(center, 0, 0, thickness), .Radius = radius, .Color = color})
            For Each d In {New XYZ(radius, 0, 0), New XYZ(-radius, 0, 0), New XYZ(0, radius, 0), New XYZ(0, -radius, 0)}
                Dim b = Offset(center, d.X, d.Y, 0)
                DrawLine(b, Offset(b, 0, 0, thickness), doc, color, 0)
            Next
        End Sub

        Public Shared Sub DrawCylinder(center As XYZ, radius As Double, doc As CadDocument, color As Color, height As Double)
            DrawCircle(center, radius, doc, color, height)
        End Sub

        ''' <summary>A line; with a thickness, the face it sweeps along +Z.</summary>
        Public Shared Sub DrawLine(startPoint As XYZ, endPoint As XYZ, doc As CadDocument, color As Color, thickness As Double)
            doc.Entities.Add(New Line With {.StartPoint = startPoint, .EndPoint = endPoint, .Color = color})
            If thickness = 0 Then Return
            DrawLine(Offset(startPoint, 0, 0, thickness), Offset(endPoint, 0, 0, thickness), doc, color, 0)
            DrawLine(startPoint, Offset(startPoint, 0, 0, thickness), doc, color, 0)
            DrawLine(endPoint, Offset(endPoint, 0, 0, thickness), doc, color, 0)
        End Sub

        ''' <summary>Three circles, one per axis plane.</summary>
        Public Shared Sub DrawSphere(center As XYZ, doc As CadDocument, color As Color, radius As Double)
            For Each n In {New XYZ(0, 0, 1), New XYZ(0, 1, 0), New XYZ(1, 0, 0)}
                doc.Entities.Add(New Circle With {.Center = center, .Radius = radius, .Normal = n, .Color = color})
            Next
        End Sub

        ''' <summary>The base circle normal to the axis and the given number of lines from it to the apex.</summary>
        Public Shared Sub DrawCone(baseCenter As XYZ, axis As XYZ, height As Double, radius As Double, doc As CadDocument, color As Color, segments As Integer)
            Dim a = Common.Math.WAI.Vektor3.Normalize(New Common.Math.WAI.Vektor3(axis.X, axis.Y, axis.Z))
            Dim u = Common.Math.WAI.Vektor3.Cross(a, If(System.Math.Abs(a.I) < 0.9, New Common.Math.WAI.Vektor3(1, 0, 0), New Common.Math.WAI.Vektor3(0, 1, 0))).Normalize()
            Dim w = Common.Math.WAI.Vektor3.Cross(a, u)
            Dim apex = Offset(baseCenter, a.I * height, a.J * height, a.K * height)
            doc.Entities.Add(New Circle With {.Center = baseCenter, .Radius = radius, .Normal = New XYZ(a.I, a.J, a.K), .Color = color})
            For i = 0 To segments - 1
                Dim t = 2 * System.Math.PI * i / segments
                Dim r = radius * System.Math.Cos(t) * u + radius * System.Math.Sin(t) * w
                DrawLine(Offset(baseCenter, r.I, r.J, r.K), apex, doc, color, 0)
            Next
        End Sub

        ''' <summary>A rectangle around the center: width along the direction, height along Z x direction.</summary>
        Public Shared Sub DrawRechteck(center As XYZ, width As Double, height As Double, doc As CadDocument, color As Color, direction As XYZ)
            Dim d = Common.Math.WAI.Vektor3.Normalize(New Common.Math.WAI.Vektor3(direction.X, direction.Y, direction.Z)) * (width / 2)
            Dim h = Common.Math.WAI.Vektor3.Cross(New Common.Math.WAI.Vektor3(0, 0, 1), d).Normalize() * (height / 2)
            Dim corners = {Offset(center, d.I + h.I, d.J + h.J, d.K + h.K), Offset(center, -d.I + h.I, -d.J + h.J, -d.K + h.K),
                           Offset(center, -d.I - h.I, -d.J - h.J, -d.K - h.K), Offset(center, d.I - h.I, d.J - h.J, d.K - h.K)}
            For i = 0 To 3
                DrawLine(corners(i), corners((i + 1) Mod 4), doc, color, 0)
            Next
        End Sub

        Private Shared Function Offset(p As XYZ, dx As Double, dy As Double, dz As Double) As XYZ
            Return New XYZ(p.X + dx, p.Y + dy, p.Z + dz)
        End Function
    End Class
End Namespace
