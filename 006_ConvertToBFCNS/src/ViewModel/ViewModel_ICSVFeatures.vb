Imports Common.ProcessINSFile.ProcessINSFile
Imports RshKernel.Feature

Namespace ViewModel
''' <summary>
''' The SDK features beside the CSV features and operations they were converted from or to.
''' </summary>
Public Class ViewModel_ICSVFeatures

    Public ReadOnly Property IMMFeatures As List(Of IMMFeature)
    Public ReadOnly Property CSVFeatures As ICSVFeatures

    Sub New(_IMMFeatureList As List(Of IMMFeature), _ICSVFeatures As ICSVFeatures)
        IMMFeatures = _IMMFeatureList
        CSVFeatures = _ICSVFeatures
    End Sub

End Class

End Namespace
