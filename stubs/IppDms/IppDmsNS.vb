' Stand-in for the outside I++ DMS service library (IppDMSServiceLibrary), which cannot be had:
' only the data classes of an IPP-DMS database that the part-program writer reads, with the
' members it reads. Written from its callers; it holds data and does nothing else.
Namespace IppDmsNS

    ''' <summary>A single inspection element of the database.</summary>
    Public Class IPE_Single
        ''' <summary>True when the element is calculated from other elements (its operands).</summary>
        Public Property CalculatedElement As Boolean
        Public Property Calculation_NominalElement As Calculation()
    End Class

    ''' <summary>How a calculated element is built: the operation name and its operands.</summary>
    Public Class Calculation
        Public Property Operation As String
        Public Property Operand As Operand()
    End Class

    Public Class Operand
        ''' <summary>References to the geometric elements the operand stands for.</summary>
        Public Property IPE_Geometric_ref As SuperID()
    End Class

    Public Class SuperID
        Public Property uuid As String
    End Class

    Public Class IPE_Line
        Public Property name As String
        Public Property Origin As Coordinate
        Public Property MainAxis As Coordinate
    End Class

    Public Class Coordinate
        Public Property x As Double
        Public Property y As Double
        Public Property z As Double
    End Class

End Namespace
