Imports System.Threading
Imports RshKernel.Feature

Namespace ViewModel
''' <summary>
''' The names of the SDK features, one a feature in list order. Progress reports the 1-based
''' position of the feature just taken.
''' </summary>
Public Class ViewModel_MMFeatures

    Public ReadOnly Property FeatureNames As New List(Of String)

    Sub New(_IMMFeatureList As List(Of IMMFeature), progress As IProgress(Of Integer), token As CancellationToken)
        For Each feature In _IMMFeatureList
            token.ThrowIfCancellationRequested()
            FeatureNames.Add(feature.GetName())
            progress?.Report(FeatureNames.Count)
        Next
    End Sub

End Class

End Namespace
