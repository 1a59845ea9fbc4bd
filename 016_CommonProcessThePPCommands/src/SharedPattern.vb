Namespace SharedPattern
    ''' <summary>
    ''' Markers written into part program texts, so the commands can be told apart when the
    ''' part program is read back.
    ''' </summary>
    Public Class SharedStrings
        ''' <summary>Starts a comment line that carries the input line of a CSV feature.</summary>
        Public Const CSVFidesLineIndicator As String = "CSV:"
        ''' <summary>Starts the ID of a dimension written for an IXVIVAN IPP feature.</summary>
        Public Const IXVIVANIppFeatureLabelIndicator As String = "IPP_"
    End Class
End Namespace

Namespace SharedRegex
    Public Class SharedCompiledRegex
        ''' <summary>
        ''' A VW toolkit measuring type: "VW" and two capital letters (VWAA, VWBA ... VWBP).
        ''' Strategy names such as VWG_CA do not match.
        ''' </summary>
        Public Shared ReadOnly RegexVW As New Text.RegularExpressions.Regex("VW[A-Z]{2}", Text.RegularExpressions.RegexOptions.Compiled)
    End Class
End Namespace
