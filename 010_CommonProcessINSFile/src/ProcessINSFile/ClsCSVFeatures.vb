Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel

Partial Public Module ProcessINSFile

    ''' <summary>
    ''' All features and operations read from one or more CSV files. Einlesen_CSVDatei keeps them in
    ''' file order; Create_TheExecutionOrderedLists sorts out the planes and builds the execution
    ''' order.
    ''' </summary>
    Partial Public Class ClsCSVFeatures

        ''' <summary>
        ''' Largest distance, in mm, of a point that still lies in its section plane.
        ''' </summary>
        Public Const SectionCutPlaneTolerance As Double = 0.01

        Public Property CSVSettings As oCSVSettings
        Public Property Localize As LocalizeCSV
        Public Property LastCSVFileDir As String
        ''' <summary>
        ''' Every feature and operation, in the order read.
        ''' </summary>
        Public Property AllCSVFeaturesAndOperations As New ICSVFeatures
        ''' <summary>
        ''' The features and operations without the planes and without the features an operation is
        ''' built from (those are in the operation).
        ''' </summary>
        Public Property AllCSVFeaturesAndOperationsInExecutionOrder As New ICSVFeatures
        ''' <summary>
        ''' The plane features (method code "__"), by name.
        ''' </summary>
        Public Property PlaneFeatureDictionary As New Dictionary(Of String, ClsCSVFeature)

        Public Sub New()
            Me.New(New oCSVSettings, New LocalizeCSV)
        End Sub

        Public Sub New(_CSVSettings As oCSVSettings, _Localize As LocalizeCSV)
            CSVSettings = _CSVSettings
            Localize = _Localize
        End Sub

        Public Function FindCSVFeatureByName(name As String) As ClsCSVFeature
            For Each item In AllCSVFeaturesAndOperations
                Dim feature = TryCast(item, ClsCSVFeature)
                If feature IsNot Nothing AndAlso feature.CSVFeatureName = name Then Return feature
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the measuring program's feature kind of a feature from its CSV type, and the image
        ''' shown for it.
        ''' </summary>
        Public Shared Sub FindPCDTypeAndAssignAssociatedImage(feature As ClsCSVFeature)
            Select Case feature.CSVFeatureType
                Case "PT" : feature.PCDType = "POINT"
                Case "CIR" : feature.PCDType = "CIRCLE"
                Case "SLT" : feature.PCDType = "SLOT"
                Case "HEX" : feature.PCDType = "POLYGON"
                Case Else : feature.PCDType = Nothing
            End Select
            feature.AssociatedImage = feature.PCDType
        End Sub

        ''' <summary>
        ''' Builds PlaneFeatureDictionary and AllCSVFeaturesAndOperationsInExecutionOrder from what
        ''' was read, and links each feature to the plane named in its Orient.
        ''' </summary>
        Public Sub Create_TheExecutionOrderedLists(token As CancellationToken, progress As IProgress(Of ClsStatusBarInfo))
            AllCSVFeaturesAndOperationsInExecutionOrder.Clear()
            PlaneFeatureDictionary.Clear()

            Dim members As New HashSet(Of ClsCSVFeature)
            For Each opr In AllCSVFeaturesAndOperations.OfType(Of CSV_OPR)()
                members.UnionWith(opr.FeatureInExecutionOrder)
                members.Add(opr.CSVFeature)
            Next

            Dim count = AllCSVFeaturesAndOperations.Count
            Dim counter = 0
            For Each item In AllCSVFeaturesAndOperations
                token.ThrowIfCancellationRequested()
                Dim feature = TryCast(item, ClsCSVFeature)
                If feature IsNot Nothing AndAlso feature.GetMessStrategyName() = "VWG___" Then
                    ' A second plane of the same name throws.
                    PlaneFeatureDictionary.Add(feature.CSVFeatureName, feature)
                ElseIf feature Is Nothing OrElse Not members.Contains(feature) Then
                    AllCSVFeaturesAndOperationsInExecutionOrder.Add(item)
                End If

                counter += 1
                progress?.Report(New ClsStatusBarInfo With {
                    .Message = "Ordering the CSV features",
                    .ProgressMessage = counter & " / " & count,
                    .Value = counter,
                    .PGBMaximum = count})
            Next

            For Each feature In AllCSVFeaturesAndOperations.OfType(Of ClsCSVFeature)()
                Dim plane As ClsCSVFeature = Nothing
                If Not String.IsNullOrEmpty(feature.Orient) AndAlso PlaneFeatureDictionary.TryGetValue(feature.Orient, plane) Then
                    feature.SectionCutPlane = plane
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes, for each point, its distance to the plane (through the plane feature's position,
        ''' along its normal) and whether it lies in the plane. True if all of them do.
        ''' </summary>
        Public Shared Function Verify_ThatAllPointsLayInSectionCutPlane(SectionCutPlane As ClsCSVFeature, Points As List(Of ClsCSVFeature), tw As TextWriter) As Boolean
            Dim nx = ToDouble(SectionCutPlane.I), ny = ToDouble(SectionCutPlane.J), nz = ToDouble(SectionCutPlane.K)
            Dim length = System.Math.Sqrt(nx * nx + ny * ny + nz * nz)
            Dim bAllInPlane = True
            For Each point In Points
                Dim distance = ((ToDouble(point.X) - ToDouble(SectionCutPlane.X)) * nx +
                                (ToDouble(point.Y) - ToDouble(SectionCutPlane.Y)) * ny +
                                (ToDouble(point.Z) - ToDouble(SectionCutPlane.Z)) * nz) / length
                Dim bInPlane = System.Math.Abs(distance) <= SectionCutPlaneTolerance
                bAllInPlane = bAllInPlane And bInPlane
                tw.WriteLine($"{SectionCutPlane.CSVFeatureName}; {point.CSVFeatureName}; {distance.ToString("F4", CultureInfo.InvariantCulture)}; {If(bInPlane, "OK", "NOT IN PLANE")}")
            Next
            Return bAllInPlane
        End Function

        ''' <summary>
        ''' A number of a CSV feature (as the reader hands it on, in the current culture); an empty value is 0.
        ''' </summary>
        Public Shared Function ToDouble(value As String) As Double
            If String.IsNullOrEmpty(value) Then Return 0
            Return Double.Parse(value, CultureInfo.CurrentCulture)
        End Function

    End Class

End Module
