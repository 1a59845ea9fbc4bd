' Exposes only the slice tolerance to a WPF view, reading and writing it on the settings view
' model passed to the constructor. Nothing is saved to a file here; a change is kept on that view
' model and announced through PropertyChanged.
Imports System.ComponentModel
Imports System.Windows
Imports Common.CADAccessLibrary.ViewModel

Namespace ViewModel

    Public Class OperationCADSliceView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Public, so an instance from the parameterless constructor can be given a view model
        ''' before Tolerance is used.
        ''' </summary>
        Property CadAccessSettingsViewModel As CadAccessSettingsViewModel

        Public Sub New()

        End Sub

        'Konstruktor
        Sub New(ByVal _CadAccessSettingsViewModel As CadAccessSettingsViewModel)
            Try

                Me.CadAccessSettingsViewModel = _CadAccessSettingsViewModel

            Catch ex As Exception
                MessageBox.Show(ex.Message, "OperationProjectPointView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property Tolerance As Double
            Get
                Return CadAccessSettingsViewModel.CadSliceTolerance
            End Get
            Set(value As Double)
                ' The value lives on the view model, so other views built on the same instance,
                ' such as OperationCADCollectionSliceView, read the new tolerance, though they get
                ' no notification from this view.
                CadAccessSettingsViewModel.CadSliceTolerance = value
                OnPropertyChanged(NameOf(Tolerance))
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
