' Builds WPF 3D meshes that show vector points as arrows, and writes the scene to a binary STL
' file. DrawVectorPointAsArrow adds three GeometryModel3D children to the caller's Model3DGroup: a
' sphere at the start point, a cylinder shaft and a cone head. The private mesh builders produce
' these, and the cylinder and cone orient their rings with ComputePerpendicularBasis. ExportToStl
' later walks the same group and reads each mesh and the brush color of its DiffuseMaterial, so an
' arrow's color ends up in the STL attribute bytes. The public methods show errors in a warning
' message box and do not rethrow them.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports System.IO

Public Class ClsHelixToolkitDrawing

    Private Const ConstClassName As String = "ClsHelixToolkitDrawing"

    ''' <summary>
    ''' Erstellt eine Pfeil-Geometrie aus Zylinder und Kegel.
    ''' </summary>
    Public Shared Sub DrawVectorPointAsArrow(
                                            VP As Common.Math.WAI.VectorPoint,
                                            modelGroup As Model3DGroup,
                                            arrowLength As Double,
                                            sphereDiameter As Double,
                                            Optional color As Color = Nothing)
        Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "DrawVectorPointAsArrow")
        Try
            ' An omitted color arrives as the default Color value and is replaced by yellow. A
            ' caller who passes that same value explicitly also gets yellow.
            If color = Nothing Then
                color = Colors.Yellow
            End If
            ' Startpunkt und Richtung aus VectorPoint-Objekt extrahieren
            Dim startPoint As New System.Windows.Media.Media3D.Point3D(VP.Point.X, VP.Point.Y, VP.Point.Z)
            Dim direction As New System.Windows.Media.Media3D.Vector3D(VP.Vector.I, VP.Vector.J, VP.Vector.K)
            ' After normalizing, the lengths below do not depend on the vector's magnitude: the
            ' arrow measures arrowLength along the direction.
            direction.Normalize()

            ' Radii scale with the sphere and lengths with arrowLength. For example,
            ' sphereDiameter 2 and arrowLength 10 give sphere radius 1, shaft radius 0.3, head
            ' radius 0.6, and a cone 2.5 long that starts 7.5 from the start point.
            Dim shaftRadius As Double = sphereDiameter * 0.15
            Dim headRadius As Double = sphereDiameter * 0.3
            Dim headLength As Double = arrowLength * 0.25  ' 25% des Gesamtpfeils als Kegelhöhe

            ' Berechnung der Endpunkte für den Schaft und die Pfeilspitze
            Dim shaftEnd As New System.Windows.Media.Media3D.Point3D(
            startPoint.X + direction.X * (arrowLength - headLength),
            startPoint.Y + direction.Y * (arrowLength - headLength),
            startPoint.Z + direction.Z * (arrowLength - headLength))
            Dim arrowHead As New System.Windows.Media.Media3D.Point3D(
            startPoint.X + direction.X * arrowLength,
            startPoint.Y + direction.Y * arrowLength,
            startPoint.Z + direction.Z * arrowLength)

            ' Kugel zeichnen
            Dim sphereColor As New System.Windows.Media.Media3D.DiffuseMaterial(New System.Windows.Media.SolidColorBrush(color))
            ' ExportToStl reads the brush, not this Color property, when it picks the STL color.
            sphereColor.Color = color
            ' The sphere is centered on the start point, so the shaft begins inside it.
            Dim sphere As Media3D.Model3D = New System.Windows.Media.Media3D.GeometryModel3D(BuildSphereMesh(startPoint, sphereDiameter / 2), sphereColor)
            modelGroup.Children.Add(sphere)

            ' Zylinder (Schaft) erstellen
            Dim material As New System.Windows.Media.Media3D.DiffuseMaterial(New System.Windows.Media.SolidColorBrush(color))
            material.Color = color
            ' The cylinder runs from the start point to shaftEnd and the cone from shaftEnd to the
            ' tip. The two meshes meet at shaftEnd, where the cone base (headRadius) is wider than
            ' the shaft.
            modelGroup.Children.Add(New System.Windows.Media.Media3D.GeometryModel3D(
                BuildCylinderMesh(startPoint, shaftEnd, shaftRadius, 16),
                material))
            ' Kegel (Pfeilspitze) erstellen
            modelGroup.Children.Add(New System.Windows.Media.Media3D.GeometryModel3D(
                BuildConeMesh(shaftEnd, arrowHead, headRadius, 16),
                material))

        Catch ex As Exception
            ' Failures are only reported. Any children added to modelGroup before the exception
            ' stay in it.
            System.Windows.MessageBox.Show(ex.Message, MethodName,
                                           System.Windows.MessageBoxButton.OK,
                                           System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Exportiert die Szene als binäre STL-Datei.
    ''' </summary>
    ''' <param name="modelGroup">Die zu exportierende Model3DGroup.</param>
    ''' <param name="outputPath">Der Pfad zur STL-Datei.</param>
    ''' <param name="solidName">Der Name des STL-Festkörpers (optional).</param>
    Public Shared Sub ExportToStl(modelGroup As System.Windows.Media.Media3D.Model3DGroup, outputPath As String, Optional solidName As String = "Model")
        Dim MethodeName As String = String.Format("{0} - {1}", ConstClassName, "ExportToStl")
        Try
            ' FileMode.Create replaces an existing file. If writing fails partway, the bytes
            ' written so far remain and the error is shown in a message box.
            Using fs As New FileStream(outputPath, FileMode.Create)
                Using bw As New BinaryWriter(fs)
                    ' 1) 80-Byte Header (ASCII-Name des Festkörpers)
                    Dim header(79) As Byte
                    ' Names longer than 80 bytes are cut to 80, and shorter ones leave the rest of
                    ' the header as zero bytes. The ASCII encoding turns non-ASCII characters into
                    ' '?'.
                    Dim headerBytes() As Byte = System.Text.Encoding.ASCII.GetBytes(solidName)
                    Array.Copy(headerBytes, header, System.Math.Min(headerBytes.Length, 80))
                    bw.Write(header)

                    ' 2) Dreieckszahl berechnen und schreiben
                    Dim totalTris As UInt32 = 0UI
                    ' Binary STL needs the triangle count before the triangle records, so this
                    ' first pass counts them. Its filter must match the writing pass below, or the
                    ' stored count will disagree with the records that follow.
                    For Each child In modelGroup.Children
                        Dim gm = TryCast(child, GeometryModel3D)
                        ' Only direct children are examined. A nested Model3DGroup or a non-mesh
                        ' geometry is skipped in both passes.
                        If gm Is Nothing Then Continue For
                        Dim mesh = TryCast(gm.Geometry, MeshGeometry3D)
                        If mesh Is Nothing Then Continue For
                        ' Integer division drops leftover indices. For example, 7 indices count as
                        ' 2 triangles, which matches the writing loop stepping through i = 0 and
                        ' 3.
                        totalTris += CUInt(mesh.TriangleIndices.Count \ 3)
                    Next
                    bw.Write(totalTris)

                    ' 3) Für jedes Dreieck schreiben: Float-Normal, 3×Float-Vertex, 2-Byte Attribut Color
                    For Each child In modelGroup.Children
                        Dim gm = TryCast(child, GeometryModel3D)
                        If gm Is Nothing Then Continue For
                        Dim mesh = TryCast(gm.Geometry, MeshGeometry3D)
                        If mesh Is Nothing Then Continue For

                        ' Standardfarbe gelb, im Material aktualisieren
                        Dim cOut As System.Windows.Media.Color = System.Windows.Media.Colors.Yellow
                        ' The color comes from the SolidColorBrush of a DiffuseMaterial. Any other
                        ' material or brush type keeps the yellow default.
                        Dim mat = TryCast(gm.Material, System.Windows.Media.Media3D.DiffuseMaterial)
                        If mat IsNot Nothing Then
                            Dim brush = TryCast(mat.Brush, System.Windows.Media.SolidColorBrush)
                            If brush IsNot Nothing Then cOut = brush.Color
                        End If
                        ' Each channel is reduced to 5 bits by dropping its low 3 bits, so 255
                        ' becomes 31.
                        Dim r5 As UInt16 = CUShort(cOut.R >> 3)
                        Dim g5 As UInt16 = CUShort(cOut.G >> 3)
                        ' Yellow (255,255,0) packs to 32768 + 31·1024 + 31·32 + 0 = 65504.
                        Dim b5 As UInt16 = CUShort(cOut.B >> 3)
                        ' Bit 15 = 1 (Farbe gültig), Bits 10..14 = R, 5..9 = G, 0..4 = B
                        Dim attrColor As UInt16 = CUShort(32768UI Or (r5 << 10) Or (g5 << 5) Or b5)

                        ' Dreiecke durchlaufen
                        For i As Integer = 0 To mesh.TriangleIndices.Count - 3 Step 3
                            ' Each record is 50 bytes: 12 single-precision floats for the normal
                            ' and three vertices, then the 2-byte attribute.
                            Dim p1 = mesh.Positions(mesh.TriangleIndices(i))
                            Dim p2 = mesh.Positions(mesh.TriangleIndices(i + 1))
                            Dim p3 = mesh.Positions(mesh.TriangleIndices(i + 2))

                            ' Normal berechnen
                            Dim v1 = p2 - p1
                            Dim v2 = p3 - p1
                            ' The normal follows the right-hand rule on the order p1, p2, p3, so
                            ' it points out of the side from which the vertices run
                            ' counter-clockwise.
                            Dim n = Vector3D.CrossProduct(v1, v2)
                            ' Degenerate triangles give a zero cross product, for example at the
                            ' sphere poles where vertices coincide. Normalizing is skipped for
                            ' them, and (0,0,0) is written.
                            If n.Length > 0 Then n.Normalize()

                            ' Schreibe Normal als Float
                            bw.Write(CSng(n.X))
                            bw.Write(CSng(n.Y))
                            bw.Write(CSng(n.Z))

                            ' Schreibe Vertices als Float
                            bw.Write(CSng(p1.X))
                            bw.Write(CSng(p1.Y))
                            bw.Write(CSng(p1.Z))

                            bw.Write(CSng(p2.X))
                            bw.Write(CSng(p2.Y))
                            bw.Write(CSng(p2.Z))

                            bw.Write(CSng(p3.X))
                            bw.Write(CSng(p3.Y))
                            bw.Write(CSng(p3.Z))

                            ' Attribute als UInt16
                            bw.Write(attrColor)
                        Next
                    Next
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Erzeugt eine Kugel-Geometrie (UV-Geometrie).
    ''' </summary>
    Private Shared Function BuildSphereMesh(center As Media3D.Point3D, radius As Double,
                                        Optional thetaDiv As Integer = 16, Optional phiDiv As Integer = 16) As Media3D.MeshGeometry3D
        ' Vertices form a grid of phiDiv+1 rows by thetaDiv+1 columns; phi runs from the +Z pole
        ' to the −Z pole and theta runs around Z. The last column repeats the first, and each pole
        ' row holds copies of one point, which keeps the index arithmetic a plain grid. The
        ' defaults 16 and 16 give 289 positions.
        Dim positions As New Media3D.Point3DCollection()
        Dim triangleIndices As New Int32Collection()

        ' Erstellung aller Positionen
        For i As Integer = 0 To phiDiv
            Dim phi As Double = System.Math.PI * i / phiDiv ' von 0 bis π
            For j As Integer = 0 To thetaDiv
                Dim theta As Double = 2 * System.Math.PI * j / thetaDiv  ' von 0 bis 2π
                Dim x As Double = center.X + radius * System.Math.Sin(phi) * System.Math.Cos(theta)
                Dim y As Double = center.Y + radius * System.Math.Sin(phi) * System.Math.Sin(theta)
                Dim z As Double = center.Z + radius * System.Math.Cos(phi)
                positions.Add(New System.Windows.Media.Media3D.Point3D(x, y, z))
            Next
        Next

        ' Erstellung der Dreiecksindizes (2 Dreiecke pro Quad)
        Dim colCount As Integer = thetaDiv + 1
        ' Each grid cell becomes two triangles, 2·phiDiv·thetaDiv in all (512 for 16 by 16). For
        ' example, row 0, column 0 gives p1=0, p2=1, p3=17, p4=18.
        For i As Integer = 0 To phiDiv - 1
            For j As Integer = 0 To thetaDiv - 1
                Dim p1 As Integer = i * colCount + j
                Dim p2 As Integer = p1 + 1
                Dim p3 As Integer = p1 + colCount
                Dim p4 As Integer = p3 + 1

                ' Dreieck 1: p1, p3, p2 (CCW)
                triangleIndices.Add(p1)
                triangleIndices.Add(p3)
                triangleIndices.Add(p2)

                ' Dreieck 2: p2, p3, p4 (CCW)
                triangleIndices.Add(p2)
                triangleIndices.Add(p3)
                triangleIndices.Add(p4)
            Next
        Next

        Return New System.Windows.Media.Media3D.MeshGeometry3D() With {
        .Positions = positions,
        .TriangleIndices = triangleIndices
    }
    End Function

    ''' <summary>
    ''' Erzeugt eine Zylinder-Geometrie.
    ''' </summary>
    ''' <param name="p1">Startpunkt.</param>
    ''' <param name="p2">Endpunkt.</param>
    ''' <param name="radius">Radius.</param>
    ''' <param name="thetaDiv">Anzahl der Segmente (Unterteilungen).</param>
    Private Shared Function BuildCylinderMesh(p1 As Point3D, p2 As Point3D, radius As Double, Optional ByVal thetaDiv As Integer = 16) As MeshGeometry3D
        ' The cylinder has side faces only: two rings of thetaDiv points around p1 and p2, with no
        ' caps.
        Dim axis As Vector3D = p2 - p1
        Dim perp1, perp2 As Vector3D
        ' perp1 and perp2 span the plane across the axis. The expression center + radius·(cos
        ' θ·perp1 + sin θ·perp2) traces the circle.
        ComputePerpendicularBasis(axis, perp1, perp2)

        Dim positions As New Point3DCollection()
        Dim triangleIndices As New Int32Collection()

        ' Erstellen von zwei Ringen (unten und oben)
        For ringIndex As Integer = 0 To 1
            Dim p = If(ringIndex = 0, p1, p2)
            For j As Integer = 0 To thetaDiv - 1
                Dim theta As Double = 2 * System.Math.PI * j / thetaDiv
                Dim x = p.X + radius * (System.Math.Cos(theta) * perp1.X + System.Math.Sin(theta) * perp2.X)
                Dim y = p.Y + radius * (System.Math.Cos(theta) * perp1.Y + System.Math.Sin(theta) * perp2.Y)
                Dim z = p.Z + radius * (System.Math.Cos(theta) * perp1.Z + System.Math.Sin(theta) * perp2.Z)
                positions.Add(New Point3D(x, y, z))
            Next
        Next

        ' Erstellung der Dreiecksindizes für die Mantelfläche
        ' Ring 1: Index 0 bis thetaDiv-1, Ring 2: thetaDiv bis 2*thetaDiv-1
        For j = 0 To thetaDiv - 1
            Dim b0 = j
            ' Mod wraps the last segment back to the first ring point rather than adding a seam
            ' vertex. For thetaDiv 16 and j=15 this gives b1=0, t0=31, t1=16, for 32 positions and
            ' 32 triangles.
            Dim b1 = (j + 1) Mod thetaDiv
            Dim t0 = thetaDiv + j
            Dim t1 = thetaDiv + ((j + 1) Mod thetaDiv)

            ' Dreieck 1: [b0, b1, t0]
            triangleIndices.Add(b0)
            triangleIndices.Add(b1)
            triangleIndices.Add(t0)

            ' Dreieck 2: [b1, t1, t0]
            triangleIndices.Add(b1)
            triangleIndices.Add(t1)
            triangleIndices.Add(t0)
        Next

        Return New MeshGeometry3D() With {
        .Positions = positions,
        .TriangleIndices = triangleIndices
    }
    End Function

    ''' <summary>
    ''' Erzeugt eine Kegel-Geometrie.
    ''' </summary>
    ''' <param name="baseCenter">Basis-Zentrum.</param>
    ''' <param name="tip">Kegelspitze.</param>
    ''' <param name="baseRadius">Basisradius.</param>
    ''' <param name="thetaDiv">Anzahl der Segmente.</param>
    Private Shared Function BuildConeMesh(baseCenter As Point3D, tip As Point3D, baseRadius As Double, Optional ByVal thetaDiv As Integer = 16) As MeshGeometry3D
        Dim axis As Vector3D = tip - baseCenter
        Dim perp1, perp2 As Vector3D
        ComputePerpendicularBasis(axis, perp1, perp2)

        Dim positions As New Point3DCollection()
        Dim triangleIndices As New Int32Collection()

        ' Spitze hinzufügen
        positions.Add(tip)
        ' Basis-Zentrum hinzufügen
        positions.Add(baseCenter)
        ' Erstellen des Basis-Rings
        For j As Integer = 0 To thetaDiv - 1
            Dim theta As Double = 2 * System.Math.PI * j / thetaDiv
            Dim x = baseCenter.X + baseRadius * (System.Math.Cos(theta) * perp1.X + System.Math.Sin(theta) * perp2.X)
            Dim y = baseCenter.Y + baseRadius * (System.Math.Cos(theta) * perp1.Y + System.Math.Sin(theta) * perp2.Y)
            Dim z = baseCenter.Z + baseRadius * (System.Math.Cos(theta) * perp1.Z + System.Math.Sin(theta) * perp2.Z)
            positions.Add(New System.Windows.Media.Media3D.Point3D(x, y, z))
        Next

        ' Mantelfläche (Spitze, Index 0) und Basisdeckel (Basis-Zentrum, Index 1) erstellen
        ' (Basis-Ring beginnt bei Index 2)
        For j As Integer = 0 To thetaDiv - 1
            ' Each segment adds one side triangle to the tip and one base triangle to the center.
            ' With thetaDiv 16 there are 18 positions and 32 triangles, and ring index 17 wraps to
            ' 2.
            Dim i1 As Integer = 2 + j
            Dim i2 As Integer = 2 + ((j + 1) Mod thetaDiv)
            triangleIndices.Add(0) ' Spitze
            ' Side triangles list the ring as i1, i2 and base triangles as i2, i1, so the two
            ' sets face in opposite directions.
            triangleIndices.Add(i1)
            triangleIndices.Add(i2)
            triangleIndices.Add(1)  ' Basis-Zentrum
            triangleIndices.Add(i2)
            triangleIndices.Add(i1)
        Next

        Return New MeshGeometry3D() With {
        .Positions = positions,
        .TriangleIndices = triangleIndices
    }
    End Function

    ''' <summary>
    ''' Berechnet zwei orthonormale Vektoren senkrecht zur übergebenen Achse.
    ''' </summary>
    Private Shared Sub ComputePerpendicularBasis(axis As Vector3D, ByRef perp1 As Vector3D, ByRef perp2 As Vector3D)
        ' axis is passed by value, so normalizing changes only this copy and not the caller's
        ' vector.
        axis.Normalize()
        Dim helper As Vector3D
        ' Wähle einen Hilfsvektor, der nicht parallel zur Achse ist
        If System.Math.Abs(axis.X) < 0.9 Then
            helper = New Vector3D(1, 0, 0)
        Else
            helper = New Vector3D(0, 1, 0)
        End If
        perp1 = Vector3D.CrossProduct(axis, helper)
        perp1.Normalize()
        ' axis and perp1 are perpendicular unit vectors, so their cross product already has unit
        ' length.
        perp2 = Vector3D.CrossProduct(axis, perp1)
    End Sub
End Class
