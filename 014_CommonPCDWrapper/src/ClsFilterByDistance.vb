Public Enum ENUM_DISTANCE_FILTER
    NONE
    PLUS
    MINUS
    PLUS_AND_MINUS
End Enum

''' <summary>Which distances pass (SelectedDistanceFilter) and their bounds; stored in the settings XML.</summary>
Public Class ClsFilterByDistance
    Public Property SelectedDistanceFilter As ENUM_DISTANCE_FILTER = ENUM_DISTANCE_FILTER.NONE
    Public Property Pos As Double
    Public Property Neg As Double
End Class

''' <summary>
''' The lines of a section cut through a feature: the auto move line, the move-up direction and
''' the line from the retract point (its start) to the prehit point (its end).
''' </summary>
Public Class ClsSectionCutPlane
    Public Property MoveLineUpVector As Vektor3
    Public Property AutoMoveLine As Line
    Public Property PFRetractCFPrehitLine As Line
    Public Property Prehit As Double

    Public ReadOnly Property PFRetractPoint As Point
        Get
            Return PFRetractCFPrehitLine.Point
        End Get
    End Property

    Public ReadOnly Property CFPrehitPoint As Point
        Get
            Return PFRetractCFPrehitLine.Point + PFRetractCFPrehitLine.Vector * PFRetractCFPrehitLine.Length
        End Get
    End Property
End Class
