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
        ''' Writes every feature of the operation; True only if the operation has features and all
        ''' of them were written.
        ''' </summary>
        Public Function ExportToCoreView(sw As TextWriter) As Boolean
            Dim bSuccess = FeatureInExecutionOrder.Count > 0
            For Each feature In FeatureInExecutionOrder
                bSuccess = feature.ExportToCoreView(sw) And bSuccess
            Next
            Return bSuccess
        End Function

    End Class

End Module
