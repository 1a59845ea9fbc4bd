Imports System.IO

Partial Public Module ProcessINSFile

    ''' <summary>
    ''' An operation of a CSV file (e.g. DIST or an edge): its main feature and the features it is
    ''' built from, in execution order.
    ''' </summary>
    Public Class CSV_OPR
        Implements ICSVFeature

        Public Property ID As String Implements ICSVFeature.ID
        Public Property Name As String
        Public Property OperationType As String
        Public Property CSVFullFileName As String
        Public Property CSVFeature As ClsCSVFeature
        Public Property FeatureInExecutionOrder As New List(Of ClsCSVFeature)
        Public Property AssociatedImage As String

        Public Sub AssociateImageFromOPRType()
            AssociatedImage = OperationType
        End Sub

        ''' <summary>
        ''' Writes the operation whole or not at all: its features' lines are written, and True is
        ''' returned, only if the operation has features and every one of them is supported.
        ''' </summary>
        Public Function ExportToCoreView(sw As TextWriter) As Boolean
            Dim lines As New StringWriter With {.NewLine = sw.NewLine}
            Dim bSuccess = FeatureInExecutionOrder.Count > 0
            For Each feature In FeatureInExecutionOrder
                bSuccess = feature.ExportToCoreView(lines) And bSuccess
            Next
            If bSuccess Then sw.Write(lines.ToString())
            Return bSuccess
        End Function

    End Class

End Module
