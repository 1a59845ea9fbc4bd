Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel

    Public Class OperationCADCollectionSliceExView
        Implements INotifyPropertyChanged



        ''' <summary>
        ''' Shared settings view model that every property below reads and writes through; it stays
        ''' Nothing when the parameterless constructor is used.
        ''' </summary>
        Private CadAccessSettingsViewModel As CadAccessSettingsViewModel

        ''' <summary>
        ''' Leaves both the settings view model and SettingsReader unset, so any property access on
        ''' an instance built this way throws.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ByRef _CadAccessSettingsViewModel As CadAccessSettingsViewModel)

            Try

                Me.CadAccessSettingsViewModel = _CadAccessSettingsViewModel


                ' The parameterless constructor sets neither SettingsReader nor the settings view
                ' model, so the properties below work only after this constructor has run.
                SettingsReader = New XMLSettingsReader()

            Catch ex As Exception
                ' On failure a warning shows the exception message and construction still
                ' completes; if the reader's constructor threw, SettingsReader stays Nothing and
                ' every setter then fails when it reads FilePath.
                MessageBox.Show(ex.Message, "OperationProjectPointView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Its FilePath is where every setter writes the whole settings object, so replacing this
        ''' reader redirects all later saves.
        ''' </summary>
        Public Property SettingsReader As XMLSettingsReader

        ''' <summary>
        ''' Read through the view model on every access, so a settings object replaced there is
        ''' picked up.
        ''' </summary>
        Public ReadOnly Property CADAccessSettings As ClsCADAccessSettings
            Get
                Return CadAccessSettingsViewModel.CadAccessSettings
            End Get
        End Property

        ''' <summary>
        ''' The value is stored on the shared settings object, so other views over the same view
        ''' model see it at once, but only this class raises the notification.
        ''' </summary>
        Public Property SelectedCADType() As PCDLRN.ENUM_CAD_COLLECTIONS
            Get
                Return CADAccessSettings.CadCollectionSliceCadType
            End Get
            Set(ByVal value As PCDLRN.ENUM_CAD_COLLECTIONS)
                CADAccessSettings.CadCollectionSliceCadType = value
                ' Each change writes the settings file before PropertyChanged is raised. If
                ' serialization throws, the in-memory value has already changed and no
                ' notification follows. A binding that updates on every keystroke writes the file
                ' on every keystroke.
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("SelectedCADType")
            End Set
        End Property

        ''' <summary>
        ''' No range check is made, so a negative, zero or NaN tolerance is stored and written to
        ''' the file unchanged.
        ''' </summary>
        Public Property CadSliceExTolerance() As Double
            Get
                Return CADAccessSettings.CADSliceExTolerance
            End Get

            Set(ByVal value As Double)
                CADAccessSettings.CADSliceExTolerance = value
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("CadSliceExTolerance")
            End Set
        End Property


        ''' <summary>
        ''' Follows the same order as every setter here: assign the value, write the settings file,
        ''' then notify.
        ''' </summary>
        Public Property ProjectPoints() As Boolean
            Get
                Return CADAccessSettings.ProjectPoints
            End Get

            Set(ByVal value As Boolean)
                CADAccessSettings.ProjectPoints = value
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("ProjectPoints")
            End Set
        End Property


        Public Property SortPolylines() As Boolean
            Get
                Return CADAccessSettings.SortPolylines
            End Get

            Set(ByVal value As Boolean)
                CADAccessSettings.SortPolylines = value
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("SortPolylines")
            End Set
        End Property

        ''' <summary>
        ''' Setting the current value again is not skipped; it still rewrites the file and raises
        ''' PropertyChanged.
        ''' </summary>
        Public Property CutoffDistance() As Double
            Get
                Return CADAccessSettings.CutoffDistance
            End Get

            Set(ByVal value As Double)
                CADAccessSettings.CutoffDistance = value
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("CutoffDistance")
            End Set
        End Property

        ''' <summary>
        ''' Unlike the settings object reference, this value is not cached here; the getter reads
        ''' through the view model on every call.
        ''' </summary>
        Public Property TessellationFactor() As Double
            Get
                Return CADAccessSettings.TessellationFactor
            End Get

            Set(ByVal value As Double)
                CADAccessSettings.TessellationFactor = value
                Me.CADAccessSettings.XMLSerialize(SettingsReader.FilePath)
                OnPropertyChanged("TessellationFactor")
            End Set
        End Property

#Region "Interface"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each setter passes its own property name as a literal string, so renaming a property
        ''' needs the matching string changed too, or bindings stop updating.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

    End Class


End Namespace
