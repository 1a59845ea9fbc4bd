' Binds the extended slice options to a WPF view, passing every read and write through the
' settings object held by the given settings view model. Setting the tolerance, cutoff distance or
' tessellation factor writes the settings to the file path of a settings reader created in the
' constructor, then raises PropertyChanged. The projection and polyline-sorting flags change only
' the in-memory settings before notifying.
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel

    Public Class OperationCADSliceExView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Assigned only in the constructor that takes a view model; all the properties below reach
        ''' the settings through it.
        ''' </summary>
        Dim CadAccessSettingsViewModel As CadAccessSettingsViewModel

        Dim _SettingsReader As XMLSettingsReader            'Instanz des Settingsleser
        Property SettingsReader As XMLSettingsReader
            Get
                Return _SettingsReader
            End Get
            Set(ByVal value As XMLSettingsReader)
                _SettingsReader = value
            End Set
        End Property

        ''' <summary>
        ''' Looked up again on each access, so a settings object replaced on the view model is seen
        ''' at once.
        ''' </summary>
        ReadOnly Property CADAccessSettings As ClsCADAccessSettings
            Get
                Return CadAccessSettingsViewModel.CadAccessSettings
            End Get
        End Property

        Public Sub New()

        End Sub

        'Konstruktor
        Sub New(ByRef _CadAccessSettingsViewModel As CadAccessSettingsViewModel)
            ' Exceptions are shown as a warning and swallowed. If the reader cannot be created,
            ' SettingsReader stays Nothing and the saving setters would throw on
            ' SettingsReader.FilePath.
            Try
                Me.CadAccessSettingsViewModel = _CadAccessSettingsViewModel
                'erstmal Instanz des Settingsleser
                SettingsReader = New XMLSettingsReader        'Instanz des Settingsleser

            Catch ex As Exception
                MessageBox.Show(ex.Message, "OperationProjectPointView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Property CadSliceExTolerance As Double
            Get
                Return CADAccessSettings.CADSliceExTolerance
            End Get
            Set(ByVal value As Double)
                CADAccessSettings.CADSliceExTolerance = value
                ' Written to the file before notifying, so the file already holds the new
                ' tolerance when listeners react.
                CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged(NameOf(CadSliceExTolerance))
            End Set
        End Property

        Public Property ProjectPoints As Boolean
            Get
                Return CADAccessSettings.ProjectPoints
            End Get
            Set(ByVal value As Boolean)
                ' Not saved here. The flag stays in memory until a later XMLSerialize call writes
                ' the settings, for example a change to CutoffDistance.
                CADAccessSettings.ProjectPoints = value
                OnPropertyChanged(NameOf(ProjectPoints))
            End Set
        End Property

        Public Property SortPolylines As Boolean
            Get
                Return CADAccessSettings.SortPolylines
            End Get
            Set(ByVal value As Boolean)
                ' Likewise kept in memory only, unlike the numeric settings around it.
                CADAccessSettings.SortPolylines = value
                OnPropertyChanged(NameOf(SortPolylines))
            End Set
        End Property

        Public Property CutoffDistance As Double
            Get
                Return CADAccessSettings.CutoffDistance
            End Get
            Set(ByVal value As Double)
                CADAccessSettings.CutoffDistance = value
                ' Same write-then-notify order as CadSliceExTolerance.
                CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged(NameOf(CutoffDistance))
            End Set
        End Property

        Public Property TessellationFactor As Double
            Get
                Return CADAccessSettings.TessellationFactor
            End Get
            Set(ByVal value As Double)
                CADAccessSettings.TessellationFactor = value
                CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged(NameOf(TessellationFactor))
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            ' Listeners receive the property name, which the setters pass via NameOf so the names
            ' stay in step with the properties.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
