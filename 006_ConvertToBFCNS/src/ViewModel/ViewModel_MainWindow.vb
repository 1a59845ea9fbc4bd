Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel
''' <summary>
''' The state of one conversion: the output file, the features read, the converted SDK features and
''' the status bar of the progress window (Window_ConvertToBFC), whose DataContext this is.
''' </summary>
Public Class ViewModel_MainWindow
    Implements INotifyPropertyChanged

    Protected _BFCFileName As String
    Protected _VM_MMFeatures As ViewModel_MMFeatures
    Protected _VM_ICSVFeatures As ViewModel_ICSVFeatures

#Region "Constructor"
    Sub New()
        Try
            VM_StatusBar = New ViewModel_StatusBar(Me)
            ScaleTransform = New System.Windows.Media.ScaleTransform(1, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_MainWindow - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The progress window; set by the window itself.
    ''' </summary>
    Public Property Window As System.Windows.Window

    Public ReadOnly Property VM_StatusBar As ViewModel_StatusBar

    Public ReadOnly Property ScaleTransform As System.Windows.Media.ScaleTransform

    ''' <summary>
    ''' The output file, .BFC or .DMCV. FI_OutFile is the same file.
    ''' </summary>
    Public Property BFCFileName() As String
        Get
            Return Me._BFCFileName
        End Get
        Set(ByVal _Value As String)
            Me._BFCFileName = _Value
            OnPropertyChanged("BFCFileName")
            OnPropertyChanged("FI_OutFile")
        End Set
    End Property

    Public ReadOnly Property FI_OutFile As FileInfo
        Get
            Return New FileInfo(Me._BFCFileName)
        End Get
    End Property

    ''' <summary>
    ''' The CSV features and operations in execution order, filled by the import.
    ''' </summary>
    Public Property FeaturesInExecutionOrder As New ICSVFeatures

    ''' <summary>
    ''' The SDK features, set by whatever loads or converts them.
    ''' </summary>
    Public Property IMMFeatureList As List(Of RshKernel.Feature.IMMFeature)

    Public Property VM_MMFeatures As ViewModel_MMFeatures
        Get
            Return Me._VM_MMFeatures
        End Get
        Set(ByVal _Value As ViewModel_MMFeatures)
            Me._VM_MMFeatures = _Value
            OnPropertyChanged("VM_MMFeatures")
        End Set
    End Property

    Public Property VM_ICSVFeatures As ViewModel_ICSVFeatures
        Get
            Return Me._VM_ICSVFeatures
        End Get
        Set(ByVal _Value As ViewModel_ICSVFeatures)
            Me._VM_ICSVFeatures = _Value
            OnPropertyChanged("VM_ICSVFeatures")
        End Set
    End Property

#Region "Implement INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

End Namespace
