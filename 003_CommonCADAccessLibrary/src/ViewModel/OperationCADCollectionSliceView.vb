' Exposes the settings for a CAD collection slice operation to a WPF view through property-change
' notification. The constructor takes a shared settings view model and creates its own settings
' reader. The tolerance is read from and written to that view model. The selected CAD collection
' type lives in the view model's settings object and is written to the reader's file on every
' change.
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Kernfunktionen.CAD
Imports Common.CADAccessLibrary.ViewModel
Imports netDxf

Namespace ViewModel

    Public Class OperationCADCollectionSliceView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Source of all values shown here. The parameterless constructor leaves it Nothing, so it
        ''' must be assigned before Tolerance, SelectedCADType or CADAccessSettings is read.
        ''' </summary>
        Property CadAccessSettingsViewModel As CadAccessSettingsViewModel

        Dim _SettingsReader As XMLSettingsReader            'Instanz des Settingsleser
        ''' <summary>
        ''' Used only for the file path that SelectedCADType writes the settings to.
        ''' </summary>
        Property SettingsReader As XMLSettingsReader
            Get
                Return _SettingsReader
            End Get
            Set(ByVal value As XMLSettingsReader)
                _SettingsReader = value
            End Set
        End Property

        ReadOnly Property CADAccessSettings As ClsCADAccessSettings
            Get
                Return CadAccessSettingsViewModel.CadAccessSettings
            End Get
        End Property

        Public Sub New()

        End Sub

        'Konstruktor
        Sub New(ByVal _CadAccessSettingsViewModel As CadAccessSettingsViewModel)
            ' Any failure, for example while creating the settings reader, is shown as a warning
            ' and swallowed, so the exception does not leave the constructor but SettingsReader
            ' may stay Nothing.
            Try

                Me.CadAccessSettingsViewModel = _CadAccessSettingsViewModel
                'erstmal Instanz des Settingsleser
                SettingsReader = New XMLSettingsReader        'Instanz des Settingsleser

            Catch ex As Exception
                MessageBox.Show(ex.Message, "OperationProjectPointView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property Tolerance As Double
            Get
                Return CadAccessSettingsViewModel.CadSliceTolerance
            End Get
            Set(value As Double)
                CadAccessSettingsViewModel.CadSliceTolerance = value
                ' The tolerance is not written to a file here; the notification lets bound
                ' controls pick up the new value.
                OnPropertyChanged(NameOf(Tolerance))
            End Set
        End Property

        Public Property SelectedCADType As PCDLRN.ENUM_CAD_COLLECTIONS
            Get
                Return CADAccessSettings.CadCollectionSliceCadType
            End Get
            Set
                CADAccessSettings.CadCollectionSliceCadType = Value
                ' Saved before notifying, so listeners reacting to the change find the new type
                ' already in the file.
                CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged(NameOf(SelectedCADType))
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
