Imports System.Globalization
Imports Common.Math.WAI

' The VW toolkit commands of the measuring program (TOOLKITCOMMAND with GetToolkitData("VWMP") = the VW code) and
' their readers. A toolkit command keeps each value under its own name (GetToolkitData(name)); a point or feature
' is kept as "X;Y;Z" or "X;Y;Z;I;J;K" (invariant culture), its actual values under name & ".ACTL".
Friend Module ToolkitReader
    Friend Function Text(ByVal cmd As PCDLRN.Command, ByVal name As String) As String
        Dim v = cmd.GetToolkitData(name)
        Return If(v Is Nothing, "", Convert.ToString(v, CultureInfo.InvariantCulture)) ' a number put as such reads as the text form does
    End Function

    Friend Function Num(ByVal cmd As PCDLRN.Command, ByVal name As String) As Double
        Dim d As Double
        Double.TryParse(Text(cmd, name), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        Return d
    End Function

    ''' <summary>The numbers of "a;b;c..."; Nothing when the value is missing.</summary>
    Friend Function Nums(ByVal cmd As PCDLRN.Command, ByVal name As String) As Double()
        Dim s = Text(cmd, name)
        If s = "" Then Return Nothing
        Return s.Split(";"c).Select(Function(p) Double.Parse(p, CultureInfo.InvariantCulture)).ToArray
    End Function

    Friend Function VP(ByVal cmd As PCDLRN.Command, ByVal name As String) As VectorPoint
        Dim n = Nums(cmd, name)
        If n Is Nothing Then Return Nothing
        If n.Length < 6 Then ReDim Preserve n(5)
        Return New VectorPoint(n(0), n(1), n(2), n(3), n(4), n(5))
    End Function
End Module

Partial Public Module ProcessINSFile


    Public Class oXYZ
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    ''' <summary>The dimension commands written for a feature, kept so their IDs can be changed afterwards.</summary>
    Public Class ClsChangeManagerLocationDimensionCommand
        Public Property DIMENSION_START_LOCATION As PCDLRN.Command
    End Class

    ''' <summary>One point of a VW toolkit command: nominal and actual vector point.</summary>
    Public Class ClsVWFeature
        Public Property ID As String
        Public Property NOM As VectorPoint
        Public Property ACTL As VectorPoint
        Public Property Skip As Boolean
        Public Property ChangeManagerLocationDimensionCommand As New ClsChangeManagerLocationDimensionCommand
        ''' <summary>The toolkit command the point was read from and its VW code.</summary>
        Public Property PCDCmd As PCDLRN.Command
        Public Property MP As String
        ''' <summary>The distance of the point from the edge (kept under name &amp; ".DISTANCE").</summary>
        Public Property Distance As Double
        ''' <summary>Which defining point (e.g. "DP3") the point is searched as (kept under name &amp; ".DESIREDPOINT").</summary>
        Public Property DesiredPoint As String

        ''' <summary>The nominal point and vector.</summary>
        Public ReadOnly Property THEO As VectorPoint
            Get
                Return NOM
            End Get
        End Property

        ''' <summary>The feature kept under name in the command; Nothing when the command has none.</summary>
        Public Shared Function Read(ByVal cmd As PCDLRN.Command, ByVal name As String) As ClsVWFeature
            Dim nom = VP(cmd, name)
            If nom Is Nothing Then Return Nothing
            Return New ClsVWFeature With {.ID = name, .NOM = nom, .ACTL = VP(cmd, name & ".ACTL"), .Skip = Text(cmd, name & ".SKIP") = "1",
                .PCDCmd = cmd, .MP = Text(cmd, "VWMP"), .Distance = Num(cmd, name & ".DISTANCE"),
                .DesiredPoint = Text(cmd, name & ".DESIREDPOINT")}
        End Function
    End Class

    ''' <summary>A single VW point (VWAA).</summary>
    Public Class VW_Point
        Public Property ID As String
        Public Property Feature As ClsVWFeature

        Public Sub Read_FromCommand_VWPointFeature(ByVal cmd As PCDLRN.Command, ByVal Settings As oCSVSettings)
            ID = Text(cmd, "ID")
            Feature = ClsVWFeature.Read(cmd, "Feature")
        End Sub
    End Class

    ''' <summary>A VW hole (standard part, VWL*): search, depths, spacers and safe point.</summary>
    Public Class ClsVWStandardPart
        Public Property Settings As oCSVSettings
        Public Property ID As String
        Public Property Feature As ClsVWFeature
        Public Property HOLE_Search As Integer
        Public Property SafeDistance As Double
        Public Property ShortDepth As Double
        Public Property LongDepth As Double
        Public Property ShortSpacer As Double
        Public Property LongSpacer As Double
        Public Property SafeMovePnt As oXYZ

        Public Sub New(ByVal Settings As oCSVSettings)
            Me.Settings = Settings
        End Sub

        Public Overridable Sub Read_FromCommand_VWHoleFeature(ByVal cmd As PCDLRN.Command)
            ID = Text(cmd, "ID")
            Feature = ClsVWFeature.Read(cmd, "Feature")
            HOLE_Search = CInt(Num(cmd, "HOLE_Search"))
            SafeDistance = Num(cmd, "SafeDistance")
            ShortDepth = Num(cmd, "ShortDepth")
            LongDepth = Num(cmd, "LongDepth")
            ShortSpacer = Num(cmd, "ShortSpacer")
            LongSpacer = Num(cmd, "LongSpacer")
            Dim p = Nums(cmd, "SafeMovePnt")
            SafeMovePnt = If(p Is Nothing, Nothing, New oXYZ With {.X = p(0), .Y = p(1), .Z = p(2)})
        End Sub
    End Class

    ''' <summary>A VW circle hole (VWCA).</summary>
    Public Class VW_CA
        Inherits ClsVWStandardPart
        Public Property StartAngle As Double
        Public Property MeasDiameter As Double
        Public Property TheoDiameter As Double

        Public Sub New(ByVal Settings As oCSVSettings)
            MyBase.New(Settings)
        End Sub

        Public Overrides Sub Read_FromCommand_VWHoleFeature(ByVal cmd As PCDLRN.Command)
            MyBase.Read_FromCommand_VWHoleFeature(cmd)
            StartAngle = Num(cmd, "StartAngle")
            MeasDiameter = Num(cmd, "MeasDiameter")
            TheoDiameter = Num(cmd, "TheoDiameter")
        End Sub
    End Class

    ''' <summary>A VW slot (VWDG).</summary>
    Public Class VW_DG
        Inherits ClsVWStandardPart
        Public Property MeasWidth As Double
        Public Property TheoWidth As Double
        Public Property MeasLength As Double
        Public Property TheoLength As Double

        Public Sub New(ByVal Settings As oCSVSettings)
            MyBase.New(Settings)
        End Sub

        Public Overrides Sub Read_FromCommand_VWHoleFeature(ByVal cmd As PCDLRN.Command)
            MyBase.Read_FromCommand_VWHoleFeature(cmd)
            MeasWidth = Num(cmd, "MeasWidth")
            TheoWidth = Num(cmd, "TheoWidth")
            MeasLength = Num(cmd, "MeasLength")
            TheoLength = Num(cmd, "TheoLength")
        End Sub
    End Class

    ''' <summary>A runout point of a contour: where the edge leaves the surface.</summary>
    Public Class oRunoutPoint
        Public Property Name As String
        Public Property Point As Point
        Public Property PlaneVector As Vektor3
        Public Property SurfaceVector As Vektor3
        Public Property EdgeVector As Vektor3
        Public Property IsReadFromAutomationReturnsZero As Boolean
        Public Property IsRunoutpointFromAutomationIncorrect As Boolean

        ''' <summary>The plane through the runout point normal to its edge vector; a point's distance from it is its distance from the edge.</summary>
        Public ReadOnly Property SectionCutPlane As Plane
            Get
                Return New Plane(Point, EdgeVector, Name)
            End Get
        End Property

        Public Function GetSectionCutPlane() As Plane
            Return SectionCutPlane
        End Function

        ''' <summary>Kept as "X;Y;Z;PI;PJ;PK;SI;SJ;SK;EI;EJ;EK".</summary>
        Friend Shared Function Read(ByVal cmd As PCDLRN.Command, ByVal name As String) As oRunoutPoint
            Dim n = Nums(cmd, name)
            If n Is Nothing Then Return Nothing
            If n.Length < 12 Then ReDim Preserve n(11)
            Return New oRunoutPoint With {.Name = name, .Point = New Point(n(0), n(1), n(2)), .PlaneVector = New Vektor3(n(3), n(4), n(5)),
                .SurfaceVector = New Vektor3(n(6), n(7), n(8)), .EdgeVector = New Vektor3(n(9), n(10), n(11)),
                .IsReadFromAutomationReturnsZero = n.Take(3).All(Function(d) d = 0)}
        End Function
    End Class

    ''' <summary>A VW contour point (VWB*): its defining points, runout points and slice plane.</summary>
    Public Class VWContourPoint
        Public Property MP As String
        Public Property ID As String
        Public Property SafeMovePnt As oXYZ
        Public Property PPP1 As ClsVWFeature
        Public Property PPP2 As ClsVWFeature
        Public Property DP1 As ClsVWFeature
        Public Property DP2 As ClsVWFeature
        Public Property DP3 As ClsVWFeature
        Public Property DP4 As ClsVWFeature
        Public Property DP5 As ClsVWFeature
        Public Property R1RunoutPoint As oRunoutPoint
        Public Property R2RunoutPoint As oRunoutPoint
        ''' <summary>The plane the contour point's slice lies in: its point and normal, as the command keeps them (SliceCAD_Coord, SliceCAD_Vector).</summary>
        Public Property SliceCADPlane As VectorPoint
        ''' <summary>The internal contour points.</summary>
        Public Property InternalPoints As New List(Of ClsVWFeature)
#If NETFRAMEWORK Then
        ''' <summary>A collection view of InternalPoints for the views (WPF, so .NET Framework only).</summary>
        Public ReadOnly Property InternalPointsView As System.Windows.Data.ListCollectionView
            Get
                Return New System.Windows.Data.ListCollectionView(InternalPoints)
            End Get
        End Property
#End If

        Public Sub New()
        End Sub

        Public Sub New(ByVal MP As String, Optional ByVal Settings As oCSVSettings = Nothing)
            Me.MP = MP
        End Sub

        ''' <summary>Reads the command; with OnlyIDAndMP only ID and code.</summary>
        Public Sub Read_VWContourPoint_FromCommand(ByVal cmd As PCDLRN.Command, Optional ByVal OnlyIDAndMP As Boolean = False)
            ID = Text(cmd, "ID")
            MP = Text(cmd, "VWMP")
            If OnlyIDAndMP Then Exit Sub
            Dim p = Nums(cmd, "SafeMovePnt")
            SafeMovePnt = If(p Is Nothing, Nothing, New oXYZ With {.X = p(0), .Y = p(1), .Z = p(2)})
            PPP1 = ClsVWFeature.Read(cmd, "PPP1")
            PPP2 = ClsVWFeature.Read(cmd, "PPP2")
            DP1 = ClsVWFeature.Read(cmd, "DP1")
            DP2 = ClsVWFeature.Read(cmd, "DP2")
            DP3 = ClsVWFeature.Read(cmd, "DP3")
            DP4 = ClsVWFeature.Read(cmd, "DP4")
            DP5 = ClsVWFeature.Read(cmd, "DP5")
            R1RunoutPoint = oRunoutPoint.Read(cmd, "R1")
            R2RunoutPoint = oRunoutPoint.Read(cmd, "R2")
            SliceCADPlane = New VectorPoint(Num(cmd, "SliceCAD_Coord.X"), Num(cmd, "SliceCAD_Coord.Y"), Num(cmd, "SliceCAD_Coord.Z"),
                                            Num(cmd, "SliceCAD_Vector.I"), Num(cmd, "SliceCAD_Vector.J"), Num(cmd, "SliceCAD_Vector.K"))
            InternalPoints.Clear()
            Dim i = 1
            Do
                Dim f = ClsVWFeature.Read(cmd, "IP" & i)
                If f Is Nothing Then Exit Do
                InternalPoints.Add(f)
                i += 1
            Loop
        End Sub
    End Class

End Module

Partial Public Module ProcessINSFile
    ''' <summary>Sample data for designers (d:DataContext).</summary>
    Public Class DataProvider
        Public Class DataProvider_VWMP
            ''' <summary>A VWBA contour point with its first defining point set.</summary>
            Public Shared Function Get_BA() As VWContourPoint
                Dim vp As New Common.Math.WAI.VectorPoint(100, 50, 0, 0, 0, 1)
                Return New VWContourPoint("VWBA", Nothing) With {.ID = "BA1", .PPP1 = New ClsVWFeature With {.ID = "PPP1", .NOM = vp, .ACTL = vp}}
            End Function
        End Class
    End Class
End Module
