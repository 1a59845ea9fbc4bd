Partial Public Module ProcessINSFile

    ''' <summary>
    ''' One tolerance of a feature. Type is the tolerance kind (2, 4, 10, 11, 12, 13 ...), OutputFlag
    ''' "1" or "0". All values are kept as the strings read.
    ''' </summary>
    Public Class CSV_TOL
        Public Property Type As String
        Public Property Name As String
        Public Property Lower As String
        Public Property Upper As String
        Public Property OutputFlag As String
        Public Property AxisLetter As String
    End Class

    Public Class CSV_TOLS
        Inherits List(Of CSV_TOL)

        ''' <summary>
        ''' The first tolerance of this type, or Nothing.
        ''' </summary>
        Public Function FindByType(type As String) As CSV_TOL
            Return Find(Function(t) t.Type = type)
        End Function
    End Class

    ''' <summary>
    ''' The tolerance group of a feature.
    ''' </summary>
    Public Class CSV_TG
        Public Property TolItems As New CSV_TOLS
    End Class

    ''' <summary>
    ''' The measuring strategy of a feature: name/value pairs such as VWG_NUM_PROBING_PTS=4.
    ''' </summary>
    Public Class oCSV_MST
        Public Property ParamPairs As New List(Of oParamPair)
    End Class

    Public Class oParamPair
        Public Property ParamName As String
        Public Property ParamValue As String

        Public Sub New(_ParamName As String, _ParamValue As String)
            ParamName = _ParamName
            ParamValue = _ParamValue
        End Sub
    End Class

End Module
