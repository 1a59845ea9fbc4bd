' Exposes the settings of one distance-filter object as bindable properties. Each setter writes
' the value through to that object, has the CAD access view model reapply its combined filter, and
' saves the whole settings object to the settings reader's file path. Only after that does it
' raise PropertyChanged, so listeners see a value that is already applied and stored.
Imports System.ComponentModel
Imports System.Windows
Imports Common.CADAccessLibrary.ViewModel

Public Class ClsFilterByDistancePresenter
  Implements INotifyPropertyChanged


#Region "Fields & Properties"

  Private Const ConstClassName As String = "ClsFilterByDistancePresenter"

  Private ReadOnly CadAccessViewModel As CadAccessViewModel
  Private ReadOnly CadAccessSettingsViewModel As CadAccessSettingsViewModel
  Private ReadOnly CadAccessSettings As ClsCADAccessSettings

  ''' <summary>
  ''' Public and shared with the caller; the properties below read and write it directly rather than
  ''' keeping their own copies.
  ''' </summary>
  Public FilterByDistance As PCDWrapper.ClsFilterByDistance

#End Region ' Fields & Properties


#Region "Constructor"

  ''' <summary>
  ''' Leaves the view model, settings view model and settings unset, so the property setters need
  ''' the other constructor.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal _CadAccessViewModel As CadAccessViewModel, ByRef _FilterByDistance As PCDWrapper.ClsFilterByDistance)

    Dim mName As String = $"{ConstClassName} - Sub New()"

    ' A failure while following CADSettingsView and CadAccessSettings is shown as a warning
    ' instead of being thrown, and any field not yet assigned stays Nothing.
    Try

      Me.CadAccessViewModel = _CadAccessViewModel
      Me.CadAccessSettingsViewModel = Me.CadAccessViewModel.CADSettingsView
      Me.CadAccessSettings = Me.CadAccessSettingsViewModel.CadAccessSettings

      Me.FilterByDistance = _FilterByDistance

    Catch ex As Exception
      MessageBox.Show(ex.Message, mName, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

#End Region 'Constructor


#Region "Properties"

  ''' <summary>
  ''' The three properties share one pattern: write through, refilter, save, notify. Only the stored
  ''' member differs.
  ''' </summary>
  Public Property SelectedDistanceFilter As PCDWrapper.ENUM_DISTANCE_FILTER
    Get
      Return Me.FilterByDistance.SelectedDistanceFilter
    End Get
    Set(ByVal value As PCDWrapper.ENUM_DISTANCE_FILTER)
      Me.FilterByDistance.SelectedDistanceFilter = value
      Me.CadAccessViewModel.ApplyCombinedFilter()
      Me.CadAccessSettings.XMLSerialize(Me.CadAccessSettingsViewModel.SettingsReader.FilePath)
      OnPropertyChanged(NameOf(SelectedDistanceFilter))
    End Set
  End Property

  Public Property Pos As Double
    Get
      Return Me.FilterByDistance.Pos
    End Get
    Set(ByVal value As Double)
      Me.FilterByDistance.Pos = value
      Me.CadAccessViewModel.ApplyCombinedFilter()
      Me.CadAccessSettings.XMLSerialize(Me.CadAccessSettingsViewModel.SettingsReader.FilePath)
      OnPropertyChanged(NameOf(Pos))
    End Set
  End Property

  Public Property Neg As Double
    Get
      Return Me.FilterByDistance.Neg
    End Get
    Set(ByVal value As Double)
      Me.FilterByDistance.Neg = value
      Me.CadAccessViewModel.ApplyCombinedFilter()
      Me.CadAccessSettings.XMLSerialize(Me.CadAccessSettingsViewModel.SettingsReader.FilePath)
      OnPropertyChanged(NameOf(Neg))
    End Set
  End Property

#End Region ' Properties


#Region "Events"

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
  Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
  End Sub

#End Region ' Events

End Class
