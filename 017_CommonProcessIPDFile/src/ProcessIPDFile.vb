''' <summary>
''' The measuring program's default settings for auto features, one record per feature kind, as
''' the part-program writer fills new auto features with them. Toggle fields hold the toggle
''' index for Command.SetToggleString, hit counts the text that is converted with CInt, and the
''' F_ fields and angles the values written into the feature command.
''' </summary>
Public Module ProcessIPDFile

    ''' <summary>The defaults of an IPD file, one record per auto feature kind; a new one holds the plain defaults.</summary>
    Public Class IPDFile
        Public ReadOnly Property DefAutoLine As New PCDAutoLine
        Public ReadOnly Property DefAutoPlane As New PCDAutoPlane
        Public ReadOnly Property DefAutoCircle As New PCDAutoCircle
        Public ReadOnly Property DefAutoCylinder As New PCDAutoCylinder
        Public ReadOnly Property DefAutoEdge As New PCDAutoEdge
        Public ReadOnly Property DefAutoRoundSlot As New PCDAutoRoundSlot
        Public ReadOnly Property DefAutoSphere As New PCDAutoSphere
        Public ReadOnly Property DefAutoSquareSlot As New PCDAutoSquareSlot
        Public ReadOnly Property DefAutoSurfacePoint As New PCDAutoSurfacePoint
        Public ReadOnly Property DefAutoVectorPoint As New PCDAutoVectorPoint
        Public ReadOnly Property DefAutoPolygon As New PCDAutoPolygon
    End Class

    ''' <summary>The defaults that every filled auto feature kind uses.</summary>
    Public MustInherit Class PCDAutoFeatureDefaults
        Public Show_Details As Integer
        Public Coord_Type As Integer
        Public Move_Type As Integer
        Public Thickness_Type As Integer
        Public Void_Detect As Integer
        Public F_AutoMove As Double
        Public F_Thickness As Double
        Public F_Spacer As Double
    End Class

    ''' <summary>The defaults that the hole kinds (circle, round slot, polygon) add.</summary>
    Public MustInherit Class PCDAutoHoleDefaults
        Inherits PCDAutoFeatureDefaults
        Public Display_Hits As Integer
        Public ReadPos_Type As Integer
        Public FoundHole_Type As Integer
        Public Auto_Onerror_Type As Integer
        Public N_Hits As String
        Public Perm_Hits As String
        Public F_Depth As Double
    End Class

    Public Class PCDAutoCircle
        Inherits PCDAutoHoleDefaults
        Public Circ_Type As Integer
        Public BF_Math_Type As Integer
        Public UsePin_Type As Integer
        Public Init_Hits As String
    End Class

    Public Class PCDAutoRoundSlot
        Inherits PCDAutoHoleDefaults
        Public Init_Hits As String
        Public Meas_Angle As String
    End Class

    Public Class PCDAutoPolygon
        Inherits PCDAutoHoleDefaults
        Public Circ_Type As Integer
        Public BF_Math_Type As Integer
    End Class

    Public Class PCDAutoSphere
        Inherits PCDAutoFeatureDefaults
        Public Display_Hits As Integer
        Public N_Hits As String
        Public N_Rows As String
        Public Init_Hits As String
        Public Perm_Hits As String
        Public Start_Ang As Double
        Public End_Ang As Double
        Public Start_Ang2 As Double
        Public End_Ang2 As Double
    End Class

    Public Class PCDAutoSurfacePoint
        Inherits PCDAutoFeatureDefaults
        Public Snap_Type As Integer
        Public Init_Hits As String
        Public Perm_Hits As String
    End Class

    Public Class PCDAutoEdge
        Inherits PCDAutoFeatureDefaults
        Public Auto_Onerror_Type As Integer
        Public Measure_Order_Type As Integer
        Public EdgeThickness_type As Integer
        Public Perm_Hits As String
        Public F_EdgeThickness As Double
        Public F_Indent As Double
        Public F_Depth As Double
    End Class

    Public Class PCDAutoLine
    End Class

    Public Class PCDAutoPlane
    End Class

    Public Class PCDAutoCylinder
    End Class

    Public Class PCDAutoSquareSlot
    End Class

    Public Class PCDAutoVectorPoint
    End Class

End Module
