''' <summary>A point with its vector and ID that writes itself into the part program.</summary>
Public Class ClsWrapperVectorPoint
    Inherits VectorPoint

    Public Property ID As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal Point As Point, ByVal Vector As Vektor3, ByVal ID As String)
        MyBase.New(Point, Vector)
        Me.ID = ID
    End Sub

    ''' <summary>Writes a vector point with the ID behind Cmd; Cmd is then the new command.</summary>
    Public Sub SchreibeVektorpunkt(ByRef Cmd As Command, ByVal ID As String)
        ' Add puts the new command behind Cmd. Assigning it back through ByRef Cmd makes the next
        ' write land behind this one, so a caller can chain several writes.
        Cmd = Add(Cmd, OBTYPE.eMeasPointVectorCmd)
        ' With a null or empty ID, the new command keeps whatever ID it was given when it was
        ' added.
        If Not String.IsNullOrEmpty(ID) Then Cmd.ID = ID
        ' Values and Fields pair up by position: X, Y and Z go to the nominal position fields, and
        ' I, J and K go to the nominal vector fields. The loop over 0 to 5 writes all six.
        Dim Values As Double() = {Point.X, Point.Y, Point.Z, Vector.I, Vector.J, Vector.K}
        Dim Fields As ENUM_FIELD_TYPES() = {ENUM_FIELD_TYPES.eFeatK_NomPosX, ENUM_FIELD_TYPES.eFeatK_NomPosY, ENUM_FIELD_TYPES.eFeatK_NomPosz,
                                            ENUM_FIELD_TYPES.eFeatK_NomI, ENUM_FIELD_TYPES.eFeatK_NomJ, ENUM_FIELD_TYPES.eFeatK_NomK}
        For n As Integer = 0 To 5
            Cmd.PutText(CStr(Values(n)), Fields(n), 0)
        Next
        Cmd.ReDraw()
    End Sub

    ''' <summary>Writes a move to the point shifted Prehit along its vector behind Cmd; Cmd is then the move.</summary>
    Public Sub SchreibeVektorpunktAsMovePoint(ByRef Cmd As Command, ByVal Prehit As Double)
        Cmd = Add(Cmd, OBTYPE.OB_MOVE_PTP)
        ' Point (10,0,0) with Vector (0,0,1) and Prehit 2 moves to (10,0,2). A negative Prehit
        ' moves against the vector, and the shift scales with the vector's length.
        Dim P As Point = Point + Vector * Prehit
        ' The move command takes its target as a PointDataClass, so the shifted coordinates are
        ' copied into one.
        Dim Pd As New PointDataClass
        Pd.XYZ(P.X, P.Y, P.Z)
        Cmd.MoveCommand.XYZ = Pd
        Cmd.ReDraw()
    End Sub

    ''' <summary>
    ''' Every command written by this class goes into Cmd's own parent Commands, directly behind
    ''' Cmd, and is marked.
    ''' </summary>
    Private Shared Function Add(ByVal Cmd As Command, ByVal Type As OBTYPE) As Command
        Dim Cmds As Commands = Cmd.Parent
        Cmds.InsertionPointAfter(Cmd)
        Dim NewCmd As Command = Cmds.Add(Type, True)
        NewCmd.Marked = True
        Return NewCmd
    End Function
End Class

''' <summary>
''' One point of a CAD polyline (section cut) with the results of the auto-move analysis that the
''' CAD access views compute for it.
''' </summary>
Public Class ClsWrapperCadPointOnSurface

    Public Property Parent As ClsWrapperCADPolyLineOnSurface
    Public Property ID As String
    Public Property CadPolyLineIndex As Integer
    Public Property VP As ClsWrapperVectorPoint
    Public Property CADHandle As CadHandle
    Public Property IsSelected As Boolean
    Public Property D1 As Double
    Public Property D2 As Double
    Public Property D3 As Double
    Public Property D4 As Double
    Public Property IsPointOnLine As Boolean
    Public Property IsPointOnLineOfInterest As Boolean
    Public Property IsHighestPoint As Boolean
    Public Property IsFinalMoveUpPossible As Boolean
    Public Property IsFinalMoveDownPossible As Boolean
    ''' <summary>
    ''' OnAutoLine starts as an empty vector point rather than Nothing.
    ''' </summary>
    Public Property OnAutoLine As New ClsWrapperVectorPoint
    ''' <summary>
    ''' OnRetractPrehitLine starts as an empty vector point rather than Nothing.
    ''' </summary>
    Public Property OnRetractPrehitLine As New ClsWrapperVectorPoint
    Public Property LineCADPointToPointOnAutoLine As Line
    Public Property LineMovePFPrehitToOnAutoLine As Line
    Public Property LineMoveCFRetractToOnAutoLine As Line

    Public Sub New(ByVal CadPoint As CadPointOnSurface, ByVal ID As String, ByVal Parent As ClsWrapperCADPolyLineOnSurface)
        Me.Parent = Parent
        Me.ID = ID
        ' The polyline index is copied from Parent at construction, so Parent must not be Nothing
        ' here.
        CadPolyLineIndex = Parent.Index
        CADHandle = CadPoint.CadHandle
        ' VP gets the ID passed here. A later change to this wrapper's ID does not reach VP.ID.
        VP = New ClsWrapperVectorPoint(New Point(CadPoint.X, CadPoint.Y, CadPoint.Z), New Vektor3(CadPoint.I, CadPoint.J, CadPoint.K), ID)
    End Sub

    Public ReadOnly Property Point As Point
        Get
            Return VP.Point
        End Get
    End Property
    Public ReadOnly Property Vector As Vektor3
        Get
            Return VP.Vector
        End Get
    End Property
    Public ReadOnly Property X As Double
        Get
            Return VP.Point.X
        End Get
    End Property
    Public ReadOnly Property Y As Double
        Get
            Return VP.Point.Y
        End Get
    End Property
    Public ReadOnly Property Z As Double
        Get
            Return VP.Point.Z
        End Get
    End Property
    Public ReadOnly Property CadSequence As Integer
        Get
            ' A point without a CAD handle reports 0 for both CadSequence and PartInstanceId.
            Return If(CADHandle Is Nothing, 0, CADHandle.CadSequence)
        End Get
    End Property
    Public ReadOnly Property PartInstanceId As Integer
        Get
            Return If(CADHandle Is Nothing, 0, CADHandle.PartInstanceId)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return $"{ID} {Point}"
    End Function

End Class

''' <summary>One polyline of a CAD section with its points (ID "PL&lt;Index&gt;", points "PL&lt;Index&gt;_PNT&lt;n&gt;").</summary>
Public Class ClsWrapperCADPolyLineOnSurface

    Public ReadOnly Property Parent As Object
    Public ReadOnly Property Index As Integer
    Public ReadOnly Property ID As String
    Public ReadOnly Property WCadPoints As New List(Of ClsWrapperCadPointOnSurface)

    ''' <summary>
    ''' The list is built anew on each read. Adding to or removing from it does not change
    ''' WCadPoints or any IsSelected flag.
    ''' </summary>
    Public ReadOnly Property SelectedItems As List(Of ClsWrapperCadPointOnSurface)
        Get
            Return WCadPoints.Where(Function(P) P.IsSelected).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Index is the 1-based position in the CAD collection. For polyline 3, point n = 2 is named
    ''' PL3_PNT2.
    ''' </summary>
    Public Sub New(ByVal PolyLine As CadPolyLineOnSurface, ByVal Index As Integer, Optional ByVal Parent As Object = Nothing)
        ' Parent is Nothing when the polyline is built on its own rather than by a
        ' ClsWrapperCADPolyLinesOnSurface.
        Me.Parent = Parent
        Me.Index = Index
        ID = $"PL{Index}"
        For n As Integer = 1 To PolyLine.CadPoints.Count
            WCadPoints.Add(New ClsWrapperCadPointOnSurface(PolyLine.CadPoints.Item(n), $"{ID}_PNT{n}", Me))
        Next
    End Sub

End Class
