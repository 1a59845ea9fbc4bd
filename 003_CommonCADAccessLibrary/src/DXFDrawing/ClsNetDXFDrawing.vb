' Adds simple netDxf entities to a caller's DxfDocument: a vector point becomes a single line and
' a sphere becomes three circles. Both methods only add entities to doc.Entities, and saving the
' document is left to the caller.
Option Strict On
Option Explicit On

Imports System.Windows
Imports netDxf
Imports netDxf.Entities

Namespace DXFDrawing
    Public Class ClsNetDXFDrawing
        Private Const ConstClassName = "ClsNetDXFDrawing"
        Public Shared Sub DrawVectorPointAsArrow(VP As Common.Math.WAI.VectorPoint, doc As netDxf.DxfDocument, Optional color As netDxf.AciColor = Nothing)
            Dim MethodName As String = String.Format("{0}´- {1}", ConstClassName, "DrawVectorPointAsArrow")
            Try
                If color Is Nothing Then
                    color = netDxf.AciColor.Yellow
                End If
                Dim Startpunkt As Common.Math.WAI.Point = VP.Point
                Dim Vector As Common.Math.WAI.Vektor3 = VP.Vector
                ' The vector is not normalized, so the line is 5 times the vector's length. For
                ' point (1,2,3) and vector (0,0,1), the line ends at (1,2,8).
                Dim pfeilLaenge As Double = 5
                Dim Endpunkt As Vector3 = New Vector3(Startpunkt.X + Vector.I * pfeilLaenge,
                                       Startpunkt.Y + Vector.J * pfeilLaenge,
                                       Startpunkt.Z + Vector.K * pfeilLaenge)
                Dim Pfeil As Line = New Line(New Vector3(Startpunkt.X, Startpunkt.Y, Startpunkt.Z), Endpunkt)
                Pfeil.Color = color
                doc.Entities.Add(Pfeil)
            Catch ex As Exception
                MessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Three circles of equal radius lie in the XY, XZ and YZ planes, chosen by their normals
        ''' Z, Y and X, and together outline the sphere. Unlike the arrow method, this method lets
        ''' exceptions reach the caller.
        ''' </summary>
        Public Shared Sub DrawSphere(center As Vector3, radius As Double, doc As DxfDocument, Optional color As AciColor = Nothing)
            Dim kreise As New List(Of Circle)
            If color Is Nothing Then
                color = New AciColor(7)
            End If
            Dim circleX As New Circle(center, radius)
            circleX.Normal = New Vector3(0, 0, 1)
            circleX.Color = color

            ' Neue Ebene um 90 Grad gedreht (X-Z-Ebene)
            Dim circleY As New Circle(center, radius)
            circleY.Normal = New Vector3(0, 1, 0)
            circleY.Color = color

            ' Neue Ebene um 90 Grad gedreht (Y-Z-Ebene)
            Dim circleZ As New Circle(center, radius)
            circleZ.Normal = New Vector3(1, 0, 0)
            circleZ.Color = color

            kreise.AddRange({circleX, circleY, circleZ})
            For Each kreis In kreise
                doc.Entities.Add(kreis)
            Next
        End Sub
    End Class
End Namespace
