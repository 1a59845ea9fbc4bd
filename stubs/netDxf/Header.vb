' Stand-in replacement for the netDxf library: header variables, version, units and layer.
Namespace Header
    ''' <summary>The version asked for; the file written is R12 (AC1009) in any case.</summary>
    Public Enum DxfVersion
        AutoCad2013 = 1027
    End Enum

    Public Class HeaderVariables
        Public Property AcadVer As DxfVersion
        Public Property InsUnits As Units.DrawingUnits
    End Class
End Namespace

Namespace Units
    ''' <summary>Values are the $INSUNITS codes.</summary>
    Public Enum DrawingUnits
        Millimeters = 4
    End Enum
End Namespace

Namespace Tables
    Public Class Layer
        Public ReadOnly Property Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class
End Namespace
