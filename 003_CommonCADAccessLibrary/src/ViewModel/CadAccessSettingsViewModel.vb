' Holds the CAD search parameters (number of hits, maximum search length, maximum distance to CAD
' and the dialog flag) as bindable properties, and pairs them with a ClsCADAccessSettings object
' loaded through an XMLSettingsReader. The constructors set the search parameters first and then
' load the settings. The 9-argument constructor also overwrites some of the loaded values.
' SelectedCADOperation and CadSliceTolerance read and write straight through to that settings
' object and save it to the reader's FilePath on every set. So both need a constructor that loaded
' the settings successfully.
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel
Public Class CadAccessSettingsViewModel
    Implements INotifyPropertyChanged

#Region "Declarations"
    ''' <summary>
    ''' Filled only by the parameterized constructors from XMLSettingsReader.GetSettings; stays
    ''' Nothing after the parameterless constructor or a failed load.
    ''' </summary>
    Private _CadAccessSettings As ClsCADAccessSettings
    Private _SettingsReader As XMLSettingsReader
    Protected _OpenESFDialog As Boolean
    Protected _CADHits As Integer
    Protected _MaxCadSearch As Double
    Protected _MaxDistanceESFToCAD As Double

#End Region

#Region "ctor"
    ''' <summary>
    ''' Leaves SettingsReader and CadAccessSettings as Nothing, so the pass-through properties
    ''' SelectedCADOperation and CadSliceTolerance cannot be used on an instance built this way.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(_NumberOfHits As Integer, _MaxSearchLength As Double, _MaxDistanceESFToCAD As Double, _OpenESFDialog As Boolean)
        Try
            'Properties
            Me.CADHits = _NumberOfHits
            Me.MaxCadSearch = _MaxSearchLength
            Me.MaxDistanceESFToCAD = _MaxDistanceESFToCAD
            Me.OpenESFDialog = _OpenESFDialog

            'XML Filereader
            Me.SettingsReader = New XMLSettingsReader
            ' If reading fails, the Catch shows the message and the instance survives with the
            ' four search properties already set but CadAccessSettings still Nothing.
            Me.CadAccessSettings = SettingsReader.GetSettings()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CadAccessSettingsViewModel - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Public Sub New(_NumberOfHits As Integer, _MaxSearchLength As Double, _MaxDistanceESFToCAD As Double, _Tolerance As Double, _ProjectPoints As Boolean, _SortPolylines As Boolean, _CutoffDistance As Double, _TessellationFactor As Double, _OpenESFDialog As Boolean)
        Try
            'Properties
            Me.CADHits = _NumberOfHits
            Me.MaxCadSearch = _MaxSearchLength
            Me.MaxDistanceESFToCAD = _MaxDistanceESFToCAD
            Me.OpenESFDialog = _OpenESFDialog

            'XML Filereader
            Me.SettingsReader = New XMLSettingsReader
            Me.CadAccessSettings = SettingsReader.GetSettings()
            ' These writes must follow GetSettings because they change the loaded object. They
            ' stay in memory only until a pass-through setter serializes the settings. The
            ' tolerance goes to CADSliceExTolerance, a different member from the CADSliceTolerance
            ' that CadSliceTolerance exposes.
            Me.CadAccessSettings.CADSliceExTolerance = _Tolerance
            Me.CadAccessSettings.ProjectPoints = _ProjectPoints
            Me.CadAccessSettings.SortPolylines = _SortPolylines
            Me.CadAccessSettings.CutoffDistance = _CutoffDistance
            Me.CadAccessSettings.TessellationFactor = _TessellationFactor
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CadAccessSettingsViewModel - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

#Region "Properties"
    Public Property CadAccessSettings As ClsCADAccessSettings
        Get
            Return _CadAccessSettings
        End Get
        Set(value As ClsCADAccessSettings)
            _CadAccessSettings = value
        End Set
    End Property
    Public Property SettingsReader As XMLSettingsReader
        Get
            Return _SettingsReader
        End Get
        Set(value As XMLSettingsReader)
            _SettingsReader = value
        End Set
    End Property
    Public Property OpenESFDialog As Boolean
        Get
            Return _OpenESFDialog
        End Get
        Set(value As Boolean)
            _OpenESFDialog = value
            OnPropertyChanged("OpenESFDialog")
        End Set
    End Property
    Public Property CADHits As Integer
        Get
            Return _CADHits
        End Get
        Set(value As Integer)
            _CADHits = value
            OnPropertyChanged("CADHits")
        End Set
    End Property
    Public Property MaxCadSearch As Double
        Get
            Return _MaxCadSearch
        End Get
        Set(value As Double)
            _MaxCadSearch = value
            OnPropertyChanged("MaxCadSearch")
        End Set
    End Property
    Public Property MaxDistanceESFToCAD As Double
        Get
            Return _MaxDistanceESFToCAD
        End Get
        Set(value As Double)
            _MaxDistanceESFToCAD = value
            ' Also copies the value to the shared TresholdCADUpdate, so code reading
            ' SharedSettingsView sees it. With several instances, the last one set wins.
            SharedSettingsView.TresholdCADUpdate = value
            OnPropertyChanged("MaxDistanceESFToCAD")
        End Set
    End Property
    ''' <summary>
    ''' Enumeration on how to use the CAD.
    ''' </summary>
    ''' <returns>Enum</returns>
    Public Property SelectedCADOperation As Enumerations.ENUM_CAD_OPERATION
        Get
            Return Me.CadAccessSettings.SelectedCADOperation
        End Get
        Set(ByVal value As Enumerations.ENUM_CAD_OPERATION)
            Me.CadAccessSettings.SelectedCADOperation = value
            ' Serializes the whole settings object on every change, which also saves any
            ' constructor overrides still held only in memory.
            Me.CadAccessSettings.XMLSerialize(SettingsReader.FilePath)
            OnPropertyChanged("SelectedCADOperation")
        End Set
    End Property
    ''' <summary>
    ''' Tolerance used in slicing
    ''' </summary>
    ''' <returns>Double</returns>
    Public Property CadSliceTolerance As Double
        Get
            Return Me.CadAccessSettings.CADSliceTolerance
        End Get
        Set(ByVal value As Double)
            Me.CadAccessSettings.CADSliceTolerance = value
            ' Same save-on-set pattern as SelectedCADOperation, so each edit rewrites the XML file
            ' at SettingsReader.FilePath.
            Me.CadAccessSettings.XMLSerialize(SettingsReader.FilePath)
            OnPropertyChanged("CadSliceTolerance")
        End Set
    End Property

#End Region

#Region "Notify property Changed Events"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name passed must match the property name exactly, or bound views will not refresh.
    ''' Subclasses can override this to react to changes.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region
End Class
End Namespace
