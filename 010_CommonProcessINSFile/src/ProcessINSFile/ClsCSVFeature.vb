Imports System.IO

Partial Public Module ProcessINSFile

    ''' <summary>
    ''' Which tolerance items of a feature are written as dimensions (set from the output flags).
    ''' </summary>
    Public Class ClsOutputFlags
        Public Property Is_TolItem_1_ERuleDimension As Boolean
        Public Property Is_TolItem_2_ERuleDimension As Boolean
        Public Property Is_TolItem_3_ERuleDimension As Boolean
        Public Property Is_TolItem_4_ERuleDimension As Boolean
        Public Property Is_TolItem_5_ERuleDimension As Boolean
    End Class

    ''' <summary>
    ''' One feature of a CSV file. Every value is kept as the string read. I, J, K are the normal to
    ''' use (reversed when IsMarkedForFlipVector); IUnflipped, JUnflipped, KUnflipped the normal as
    ''' read.
    ''' </summary>
    Public Class ClsCSVFeature
        Implements ICSVFeature

        Public Property ID As String Implements ICSVFeature.ID
        Public Property CSVFeatureName As String
        Public Property CSVFullFileName As String
        ''' <summary>
        ''' CIR, HEX, SLT, PT ...
        ''' </summary>
        Public Property CSVFeatureType As String
        Public Property X As String
        Public Property Y As String
        Public Property Z As String
        Public Property I As String
        Public Property J As String
        Public Property K As String
        Public Property IUnflipped As String
        Public Property JUnflipped As String
        Public Property KUnflipped As String
        ''' <summary>
        ''' Main axis of a slot or polygon.
        ''' </summary>
        Public Property I1 As String
        Public Property J1 As String
        Public Property K1 As String
        ''' <summary>
        ''' Reference vector, optional.
        ''' </summary>
        Public Property I2 As String
        Public Property J2 As String
        Public Property K2 As String
        ''' <summary>
        ''' Diameter, or the length of a slot.
        ''' </summary>
        Public Property Var1 As String
        ''' <summary>
        ''' Width of a slot, length of a cylinder, angle of a cone.
        ''' </summary>
        Public Property Var2 As String
        Public Property Thick As String
        ''' <summary>
        ''' ROUND or FLAT for a slot.
        ''' </summary>
        Public Property Attr1 As String
        ''' <summary>
        ''' Two-letter measuring method code; "__" is a plane.
        ''' </summary>
        Public Property VWMP As String
        Public Property RoleName As String
        ''' <summary>
        ''' Name of the plane feature the feature lies in; SectionCutPlane is that plane.
        ''' </summary>
        Public Property Orient As String
        Public Property SectionCutPlane As ClsCSVFeature
        Public Property IsMarkedForFlipVector As Boolean
        Public Property ParentCSV_SET As CSV_SET
        Public Property TXT As New CSV_TXT
        Public Property TG As New CSV_TG
        Public Property MST As New oCSV_MST
        Public Property OutputFlags As New ClsOutputFlags
        Public Property Parent As ClsCSVFeatures
        ''' <summary>
        ''' The measuring program's feature kind (POINT, CIRCLE, SLOT, POLYGON), set by
        ''' ClsCSVFeatures.FindPCDTypeAndAssignAssociatedImage.
        ''' </summary>
        Public Property PCDType As String
        Public Property AssociatedImage As String

        ''' <summary>
        ''' "VWG_" and the method code, e.g. VWG_CA, or VWG___ for a plane; Nothing without a code.
        ''' </summary>
        Public Function GetMessStrategyName() As String
            If String.IsNullOrEmpty(VWMP) Then Return Nothing
            Return "VWG_" & VWMP
        End Function

        ''' <summary>
        ''' Writes the feature as one CoreView (DMIS) feature line. Returns False, writing nothing,
        ''' for a kind CoreView export does not support.
        ''' </summary>
        Public Function ExportToCoreView(sw As TextWriter) As Boolean
            ' The reader hands numbers on in the current culture; DMIS takes a decimal point.
            Dim Dmis = Function(values As String()) String.Join(", ", values.Select(Function(v) v?.Replace(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")))
            Dim position = Dmis({X, Y, Z, I, J, K})
            Select Case PCDType
                Case "POINT"
                    sw.WriteLine($"F({CSVFeatureName}) = FEAT / POINT, CART, {position}")
                Case "CIRCLE"
                    sw.WriteLine($"F({CSVFeatureName}) = FEAT / CIRCLE, INNER, CART, {position}, {Dmis({Var1})}")
                Case "SLOT"
                    Dim form = If(Attr1 = "FLAT", "FLAT", "ROUND")
                    sw.WriteLine($"F({CSVFeatureName}) = FEAT / CPARLN, INNER, {form}, CART, {position}, {Dmis({I1, J1, K1, Var1, Var2})}")
                Case Else
                    Return False
            End Select
            Return True
        End Function

    End Class

End Module
