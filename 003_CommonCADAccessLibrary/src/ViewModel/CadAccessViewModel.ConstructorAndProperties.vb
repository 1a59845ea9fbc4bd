' Sets up and holds the state of the CAD access view model. The constructor takes a settings view
' model and a part program, then wires up the feature view, the optional feature-set presenter,
' two distance filter presenters, the written-commands collections and a disabled ESF dialog
' timer. It picks the current feature view from the stored feature type. Most properties wrap a
' backing field and raise PropertyChanged for bindings; a few pass through to CadAccessSettings,
' CADSliceView or SharedSettingsView, and save or mirror values there.
' IsGroupCadPolyLinesOnSurfacePresentAlready finds the group command named after the feature and
' leaves it in CmdGroupStart; AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready then wraps that
' command, or creates a new group when none exists.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Model
Imports Common.Helper
Imports Common.PCDConnect
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports CADPointView = Common.CADAccessLibrary.ViewModel.CADPointView
Imports Point3D = System.Windows.Media.Media3D.Point3D

Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged


#Region "Private Fields and Objects"
        Protected _SelectedCollectionViewGroup As CollectionViewGroup
        Private _Cad As PCDLRN.CadModel
        Private _cmdESF As PCDLRN.Command
        Private _FeatureID As String
        ''' <summary>
        ''' There are two collections for written commands. The constructor fills the observable
        ''' collection from this list, and WrittenCommandsListCollectionView is the default view
        ''' over the observable collection.
        ''' </summary>
        Private _WrittenCommandsObservableCollection As ObservableCollection(Of ClsUID)
        Private _WrittenCommandsList As List(Of ClsUID)
        Private _WGroupCadPolyLinesOnSurface As ClsGroup
        ''' <summary>
        ''' Created here, so SelectedItems is non-null from construction until a caller assigns
        ''' another collection.
        ''' </summary>
        Private _SelectedItems As New System.Collections.ObjectModel.ObservableCollection(Of ClsWrapperCadPointOnSurface)
        ''' <summary>
        ''' Start UID of the group that holds the CAD polylines on surface.
        ''' AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready sets it together with
        ''' WGroupCadPolyLinesOnSurface.
        ''' </summary>
        Private _uidGroupCADPolyLinesOnSurface As ClsUID
        Private _PP As PCDLRN.PartProgram
        ''' <summary>
        ''' Stays UNKNOWN until an update status is first assigned.
        ''' </summary>
        Protected _UpdateStatus As ENUM_UPDATE_STATUS = ENUM_UPDATE_STATUS.UNKNOWN
        ''' <summary>
        ''' The constructor seeds _MaxCadSearch and _CADHits from the settings view model, and their
        ''' setters mirror them into SharedSettingsView; _MaxDistanceESFToCAD stays local.
        ''' </summary>
        Protected _MaxCadSearch As Double
        Protected _MaxDistanceESFToCAD As Double
        Protected _CADHits As Integer

        Protected _CursorView As Input.Cursor
        Protected _PCDFeatureView As PCDFeatureView
        Protected _PCDFeatureSetPresenter As ClsPCDFeatureSetPresenter
        Protected _ProjectedPointView As PCDFeatureView
        Protected _CadHandleView As CadHandleView
        Protected _ContourPointsCollectionView As ListCollectionView
        Private _ListOfCadPolyLinesOnSurfaceListCollectionView As List(Of ListCollectionView)
        Private _CADPointsPresenter As ClsCADPointsPresenter
        Private _LCV_AllCADPoints As ListCollectionView
        Private _WCADPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface
        Protected _CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
        Private _CadPolyLinesOnSurfaceView As CadPolyLinesOnSurfaceView
        Private _CadPointObservableCollection As ObservableCollection(Of CADPointView)
        Protected _CadPointsListCollectionView As ListCollectionView
        Protected _RunoutPointsCollectionView As ListCollectionView
        Protected _InternalContourPointsView As ListCollectionView
        Protected _CADSliceView As CadSliceView
        Protected _VWContourPoint As Common.ProcessINSFile.ProcessINSFile.VWContourPoint
        Protected _VWMPType As String
        Protected _WrittenCommandsListCollectionView As ListCollectionView
        ''' <summary>
        ''' Default selections are stored as positions in the array of enum names, not as enum
        ''' values. IndexOf finds the default name among the names from GetNames, which are ordered
        ''' by underlying value. Example: if the names were A, B, CAD_ALL_GEOMETRY in that order,
        ''' the index would be 2.
        ''' </summary>
        Private _SelectedGeometryFilterIndex As Integer =
            Array.IndexOf([Enum].GetNames(GetType(PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS)), NameOf(PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_ALL_GEOMETRY))


        ''' <summary>
        ''' Same index scheme for the vector option, defaulting to CAD_RETURN_NORMAL_TO_CURVES. This
        ''' index is separate from SelectedCadVectorOption, and neither setter updates the other.
        ''' </summary>
        Private _SelectedCadVectorOptionIndex As Integer =
            Array.IndexOf([Enum].GetNames(GetType(PCDLRN.ENUM_CAD_VECTOR_OPTION)), NameOf(PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_RETURN_NORMAL_TO_CURVES))


        ''' <summary>
        ''' Same index scheme for the surface boundary option, defaulting to CAD_SURFACE_DEFAULT.
        ''' </summary>
        Private _SelectedCadSurfaceBoundaryOptionIndex As Integer =
            Array.IndexOf([Enum].GetNames(GetType(PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION)), NameOf(PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_SURFACE_DEFAULT))
        ''' <summary>
        ''' Typed as Object so it can hold whichever operation view SelectedCadOperation builds, or
        ''' Nothing.
        ''' </summary>
        Protected _CurrentView As Object
        ''' <summary>
        ''' Holds either PCDFeatureView or PCDFeatureSetPresenter; the constructor chooses between
        ''' them from the stored feature type.
        ''' </summary>
        Protected _CurrentPCDFeatureView As Object
        Private _FirstCADCollection As PCDLRN.ENUM_CAD_COLLECTIONS


        ''' <summary>
        ''' Same index scheme for the line intersect flag, defaulting to
        ''' CAD_INTERSECT_CLOSEST_ORIGIN.
        ''' </summary>
        Private _SelectedCadLineIntersectFlagIndex As Integer =
            Array.IndexOf([Enum].GetNames(GetType(PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS)), NameOf(PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_INTERSECT_CLOSEST_ORIGIN))


        ''' <summary>
        ''' True by default. Its property setter raises no change notification.
        ''' </summary>
        Private _IsShowMessage As Boolean = True
        ''' <summary>
        ''' Start_DispatcherTimer_ESFDialog creates this timer disabled, and its Tick handler
        ''' switches it off again, so each enable yields at most one tick.
        ''' </summary>
        Protected _DispatcherTimer_ESFDialog As DispatcherTimer
#End Region

#Region "Constructor"

        ' Held here, because the messenger keeps its recipients only weakly.
        Private _MessageListener As ClsMessageListener

        ''' <summary>
        ''' Every step runs inside one Try. The first failure shows a message box and skips all
        ''' later steps, which leaves the fields set after it at their defaults.
        ''' </summary>
        Public Sub New(_SettingsView As CadAccessSettingsViewModel, _PartProgram As PCDLRN.PartProgram)
            Dim strMethodeName As String = $"{ConstClassName} - Sub New()"
            Try
                Try
                    ' A failure to read the main window is ignored, so construction goes on
                    ' without one.
                    MyMainWindow = System.Windows.Application.Current.MainWindow
                Catch ex As System.Exception
                End Try
                ' PP must be set before Cmds is read from the program. Its setter creates the
                ' WActivePP wrapper only when none exists yet.
                PP = _PartProgram
                Cmds = _PartProgram.Commands
                _MessageListener = New ClsMessageListener
                ' CADSettingsView must be assigned before CadAccessSettings, which the next line
                ' reads from it.
                CADSettingsView = _SettingsView
                CadAccessSettings = CADSettingsView.CadAccessSettings
                ' If the AppLocalize resource is missing or of another type, TryCast leaves
                ' _Localize as Nothing instead of throwing.
                _Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
                ' Creates the ESF dialog timer with a 100 ms interval; it stays disabled until
                ' something enables it.
                Start_DispatcherTimer_ESFDialog(New TimeSpan(0, 0, 0, 0, 100))
                ' The CADHits and MaxCadSearch setters also write into SharedSettingsView, so
                ' these two lines copy the settings values into the shared view as well.
                CADHits = _SettingsView.CADHits
                MaxCadSearch = _SettingsView.MaxCadSearch
                ' ProjectedPointView gets a feature of its own (as in the plunged-hole view model): the projection
                ' writes its result into it, which must not move or rename the stored feature.
                _ProjectedPointView = New PCDFeatureView()
                ' The main feature view is built on the feature stored in the settings, unlike
                ' ProjectedPointView above.
                PCDFeatureView = New PCDFeatureView(CADSettingsView, PP, CADSettingsView.CadAccessSettings.PCDFeature)
                ' The set presenter is created only when the settings hold a feature set;
                ' otherwise PCDFeatureSetPresenter stays Nothing.
                If CADSettingsView.CadAccessSettings.PCDFeatureSet IsNot Nothing Then
                    PCDFeatureSetPresenter = New ClsPCDFeatureSetPresenter(CADSettingsView, PP, CADSettingsView.CadAccessSettings.PCDFeatureSet)
                End If
                ' Two separate distance filter presenters, each given this view model and its own
                ' filter settings entry.
                FilterByDistancePresenterD1 = New ClsFilterByDistancePresenter(Me, CadAccessSettings.FilterByDistanceD1)
                FilterByDistancePresenterD2 = New ClsFilterByDistancePresenter(Me, CadAccessSettings.FilterByDistanceD2)
                If Not CADSettingsView.CadAccessSettings Is Nothing Then
                    ' The stored type name chooses CurrentPCDFeatureView. If "ClsPCDFeatureSet" is
                    ' stored but no set presenter was created, CurrentPCDFeatureView becomes
                    ' Nothing.
                    Select Case CADSettingsView.CadAccessSettings.LastSelectedFeatureType
                        Case "ClsPCDFeature"
                            CurrentPCDFeatureView = PCDFeatureView
                        Case "ClsPCDFeatureSet"
                            CurrentPCDFeatureView = PCDFeatureSetPresenter
                        Case Else
                            ' Any other stored name throws here. The outer Catch reports it, and
                            ' the written-commands setup, group ID and name subscription below are
                            ' then skipped.
                            Throw New Exception("Not supported feature type")
                    End Select
                End If


                ' The ObservableCollection constructor copies the items of the empty list. Later
                ' changes to WrittenCommandsList therefore do not reach the observable collection
                ' or its view.
                WrittenCommandsList = New List(Of ClsUID)()
                WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
                ' For an ObservableCollection the default view is a ListCollectionView, so the
                ' TryCast returns the single view shared by every binding to this collection.
                WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)
                ' The group ID is fixed from the feature name at this moment; a feature named F1
                ' gives F1_CadPolyLinesOnSurface. IsGroupCadPolyLinesOnSurfacePresentAlready
                ' searches the commands by this ID.
                _GroupIDCadPolyLinesOnSurface = $"{PCDFeatureView.Name}_CadPolyLinesOnSurface"
                ' Subscribes to name changes of the feature view, so EventHandlerIDHasChanged runs
                ' once the name used in the line above is changed.
                AddHandler PCDFeatureView.NameHasChangedEvent, AddressOf EventHandlerIDHasChanged
            Catch ex As System.Exception
                ' Errors are shown to the user and not rethrown, so the caller still receives an
                ' instance.
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub


#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Its setter notifies. The constructor reads CadAccessSettings from it, and the CAD point
        ''' group and filter setters save to its SettingsReader.FilePath.
        ''' </summary>
        Public Property CADSettingsView As CadAccessSettingsViewModel
            Get
                Return _CADSettingsView
            End Get

            Set(value As CadAccessSettingsViewModel)
                _CADSettingsView = value
                OnPropertyChanged(NameOf(CADSettingsView))
            End Set
        End Property

        ''' <summary>
        ''' Looks up the group command by _GroupIDCadPolyLinesOnSurface and, as a side effect,
        ''' stores it in CmdGroupStart, so every read refreshes that field. A missing part program,
        ''' a missing command or any exception all give False.
        ''' </summary>
        Public ReadOnly Property IsGroupCadPolyLinesOnSurfacePresentAlready As Boolean
            Get
                Try
                    If PP Is Nothing Then Return False
                    CmdGroupStart = PP.Commands?.Item(_GroupIDCadPolyLinesOnSurface)
                    Return Not CmdGroupStart Is Nothing
                Catch ex As System.Exception
                End Try
                Return False
            End Get
        End Property

        Public Property SelectedCollectionViewGroup As CollectionViewGroup
            Get
                Return _SelectedCollectionViewGroup
            End Get
            Set(value As CollectionViewGroup)
                _SelectedCollectionViewGroup = value
                OnPropertyChanged(NameOf(SelectedCollectionViewGroup))
            End Set
        End Property

        ''' <summary>
        ''' Cad, cmdESF, FeatureID, the written-command collections, WGroupCadPolyLinesOnSurface and
        ''' SelectedItems raise no change notification, so bindings do not see replacements made
        ''' through them.
        ''' </summary>
        Public Property Cad As PCDLRN.CadModel
            Get
                Return _Cad
            End Get
            Set(value As PCDLRN.CadModel)
                _Cad = value
            End Set
        End Property


        Public Property cmdESF As PCDLRN.Command
            Get
                Return _cmdESF
            End Get
            Set(value As PCDLRN.Command)
                _cmdESF = value
            End Set
        End Property


        Public Property FeatureID As String
            Get
                Return _FeatureID
            End Get
            Set(value As String)
                _FeatureID = value
            End Set
        End Property


        Public Property WrittenCommandsObservableCollection As System.Collections.ObjectModel.ObservableCollection(Of ClsUID)
            Get
                Return _WrittenCommandsObservableCollection
            End Get
            Set(value As System.Collections.ObjectModel.ObservableCollection(Of ClsUID))
                _WrittenCommandsObservableCollection = value
            End Set
        End Property


        Public Property WrittenCommandsList As List(Of ClsUID)
            Get
                Return _WrittenCommandsList
            End Get
            Set(value As List(Of ClsUID))
                _WrittenCommandsList = value
            End Set
        End Property


        Public Property WGroupCadPolyLinesOnSurface As ClsGroup
            Get
                Return _WGroupCadPolyLinesOnSurface
            End Get
            Set(value As ClsGroup)
                _WGroupCadPolyLinesOnSurface = value
            End Set
        End Property


        Public Property SelectedItems As System.Collections.ObjectModel.ObservableCollection(Of ClsWrapperCadPointOnSurface)
            Get
                Return _SelectedItems
            End Get
            Set(value As System.Collections.ObjectModel.ObservableCollection(Of ClsWrapperCadPointOnSurface))
                _SelectedItems = value
            End Set
        End Property

        Public Property uidGroupCADPolyLinesOnSurface As ClsUID
            Get
                Return _uidGroupCADPolyLinesOnSurface
            End Get

            Set(value As ClsUID)
                _uidGroupCADPolyLinesOnSurface = value
                OnPropertyChanged(NameOf(uidGroupCADPolyLinesOnSurface))
            End Set
        End Property

        ''' <summary>
        ''' Only the first program assigned creates WActivePP; assigning a later PP leaves the
        ''' existing wrapper in place.
        ''' </summary>
        Public Property PP As PCDLRN.PartProgram
            Get
                Return _PP
            End Get

            Set(value As PCDLRN.PartProgram)
                _PP = value
                If WActivePP Is Nothing Then
                    WActivePP = New ClsPPWrapper(PP)
                End If
                OnPropertyChanged(NameOf(PP))
            End Set
        End Property

        Public Property UpdateStatus As ENUM_UPDATE_STATUS
            Get
                Return _UpdateStatus
            End Get

            Set(value As ENUM_UPDATE_STATUS)
                _UpdateStatus = value
                OnPropertyChanged(NameOf(UpdateStatus))
            End Set
        End Property

        ''' <summary>
        ''' Passes through to CADSliceView.R1. It returns UNKNOWN while the slice view or R1 is
        ''' missing, and in that case the setter drops the value but still raises the notification.
        ''' </summary>
        Public Property R1RunoutPointStatus As Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT
            Get
                If Not CADSliceView Is Nothing AndAlso Not CADSliceView.R1 Is Nothing Then
                    Return CADSliceView.R1.RunoutPointStatus
                End If

                Return Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT.UNKNOWN
            End Get

            Set(value As Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT)
                If Not CADSliceView Is Nothing AndAlso Not CADSliceView.R1 Is Nothing Then
                    CADSliceView.R1.RunoutPointStatus = value
                End If
                OnPropertyChanged(NameOf(R1RunoutPointStatus))
            End Set
        End Property

        ''' <summary>
        ''' Same pass-through as R1RunoutPointStatus, applied to R2.
        ''' </summary>
        Public Property R2RunoutPointStatus As Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT
            Get
                If Not CADSliceView Is Nothing AndAlso Not CADSliceView.R2 Is Nothing Then
                    Return CADSliceView.R2.RunoutPointStatus
                End If

                Return Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT.UNKNOWN
            End Get

            Set(value As Common.CADAccessLibrary.Enumerations.ENUM_STATUS_RUNOUTPOINT)
                If Not CADSliceView Is Nothing AndAlso Not CADSliceView.R2 Is Nothing Then
                    CADSliceView.R2.RunoutPointStatus = value
                End If
                OnPropertyChanged(NameOf(R2RunoutPointStatus))
            End Set
        End Property

        ''' <summary>
        ''' Stores the value locally and mirrors it into SharedSettingsView.MaxCadSearch, so the
        ''' shared settings hold the last value set here.
        ''' </summary>
        Public Property MaxCadSearch As Double
            Get
                Return _MaxCadSearch
            End Get

            Set(value As Double)
                _MaxCadSearch = value
                SharedSettingsView.MaxCadSearch = value
                OnPropertyChanged(NameOf(MaxCadSearch))
            End Set
        End Property

        ''' <summary>
        ''' Local only; unlike MaxCadSearch, it is not mirrored into SharedSettingsView.
        ''' </summary>
        Public Property MaxDistanceESFToCAD As Double
            Get
                Return _MaxDistanceESFToCAD
            End Get

            Set(value As Double)
                _MaxDistanceESFToCAD = value
                OnPropertyChanged(NameOf(MaxDistanceESFToCAD))
            End Set
        End Property

        ''' <summary>
        ''' Mirrored into SharedSettingsView.CadHits on each set, like MaxCadSearch.
        ''' </summary>
        Public Property CADHits As Integer
            Get
                Return _CADHits
            End Get

            Set(value As Integer)
                _CADHits = value
                SharedSettingsView.CadHits = value
                OnPropertyChanged(NameOf(CADHits))
            End Set
        End Property

        ''' <summary>
        ''' Local only; unlike CADHits, it is not mirrored into SharedSettingsView.
        ''' </summary>
        Public Property NewCADHits As Integer
            Get
                Return _NewCADHits
            End Get

            Set(value As Integer)
                _NewCADHits = value
                OnPropertyChanged(NameOf(NewCADHits))
            End Set
        End Property

        Public Property CursorView As Input.Cursor
            Get
                Return _CursorView
            End Get

            Set(value As Input.Cursor)
                _CursorView = value
                OnPropertyChanged(NameOf(CursorView))
            End Set
        End Property

        Public Property PCDFeatureView As PCDFeatureView
            Get
                Return _PCDFeatureView
            End Get

            Set(value As PCDFeatureView)
                _PCDFeatureView = value
                OnPropertyChanged(NameOf(PCDFeatureView))
            End Set
        End Property

        Public Property PCDFeatureSetPresenter As ClsPCDFeatureSetPresenter
            Get
                Return _PCDFeatureSetPresenter
            End Get

            Set(value As ClsPCDFeatureSetPresenter)
                _PCDFeatureSetPresenter = value
                OnPropertyChanged(NameOf(PCDFeatureSetPresenter))
            End Set
        End Property

        Public Property UpdateButtonVisibility As Visibility
            Get
                Return _UpdateButtonVisibility
            End Get

            Set(value As Visibility)
                _UpdateButtonVisibility = value
                OnPropertyChanged(NameOf(UpdateButtonVisibility))
            End Set
        End Property

        Public Property ProjectedPointView As PCDFeatureView
            Get
                Return _ProjectedPointView
            End Get
            Set(value As PCDFeatureView)
                _ProjectedPointView = value
                OnPropertyChanged(NameOf(ProjectedPointView))

            End Set
        End Property

        Public Property CadHandleView As CadHandleView
            Get
                Return _CadHandleView
            End Get
            Set(value As CadHandleView)
                _CadHandleView = value
                OnPropertyChanged(NameOf(CadHandleView))
            End Set
        End Property

        Public Property ContourPointsCollectionView As ListCollectionView
            Get
                Return _ContourPointsCollectionView
            End Get
            Set(value As ListCollectionView)
                _ContourPointsCollectionView = value
                OnPropertyChanged(NameOf(ContourPointsCollectionView))
            End Set
        End Property

        ''' <summary>
        ''' Replacing the list raises no change notification.
        ''' </summary>
        Public Property ListOfCadPolyLinesOnSurfaceListCollectionView As List(Of ListCollectionView)
            Get
                Return _ListOfCadPolyLinesOnSurfaceListCollectionView
            End Get
            Set(value As List(Of ListCollectionView))
                _ListOfCadPolyLinesOnSurfaceListCollectionView = value
            End Set
        End Property

        Public Property CADPointsPresenter As ClsCADPointsPresenter
            Get
                Return _CADPointsPresenter
            End Get

            Set(value As ClsCADPointsPresenter)
                _CADPointsPresenter = value
                OnPropertyChanged(NameOf(CADPointsPresenter))
            End Set
        End Property

        Public Property LCV_AllCADPoints As ListCollectionView
            Get
                Return _LCV_AllCADPoints
            End Get

            Set(value As ListCollectionView)
                _LCV_AllCADPoints = value
                OnPropertyChanged(NameOf(LCV_AllCADPoints))
            End Set
        End Property

        Public Property WCADPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface
            Get
                Return _WCADPolyLinesOnSurface
            End Get

            Set(value As ClsWrapperCADPolyLinesOnSurface)
                _WCADPolyLinesOnSurface = value
                OnPropertyChanged(NameOf(WCADPolyLinesOnSurface))
            End Set
        End Property

        Public Property IsDefiniertInDurchzugsrichtung As Boolean?
            Get
                Return _IsDefiniertInDurchzugsrichtung
            End Get

            Set(value As Boolean?)
                _IsDefiniertInDurchzugsrichtung = value
                OnPropertyChanged(NameOf(IsDefiniertInDurchzugsrichtung))
            End Set
        End Property

        Public Property CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
            Get
                Return _CadPolyLinesOnSurfaceListCollectionView
            End Get
            Set(value As ListCollectionView)
                _CadPolyLinesOnSurfaceListCollectionView = value
                OnPropertyChanged(NameOf(CadPolyLinesOnSurfaceListCollectionView))
            End Set
        End Property

        Public Property CadPolyLinesOnSurfaceView As CadPolyLinesOnSurfaceView
            Get
                Return _CadPolyLinesOnSurfaceView
            End Get
            Set(value As CadPolyLinesOnSurfaceView)
                _CadPolyLinesOnSurfaceView = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing this collection raises no change notification.
        ''' </summary>
        Public Property CadPointObservableCollection As ObservableCollection(Of CADPointView)
            Get
                Return _CadPointObservableCollection
            End Get
            Set(value As ObservableCollection(Of CADPointView))
                _CadPointObservableCollection = value
            End Set
        End Property

        Public Property CadPointsListCollectionView As ListCollectionView
            Get
                Return _CadPointsListCollectionView
            End Get
            Set(value As ListCollectionView)
                _CadPointsListCollectionView = value
                OnPropertyChanged(NameOf(CadPointsListCollectionView))
            End Set
        End Property

        Public Property RunoutPointsCollectionView As ListCollectionView
            Get
                Return _RunoutPointsCollectionView
            End Get
            Set(value As ListCollectionView)
                _RunoutPointsCollectionView = value
                OnPropertyChanged(NameOf(RunoutPointsCollectionView))
            End Set
        End Property

        Public Property InternalContourPointsView As ListCollectionView
            Get
                Return _InternalContourPointsView
            End Get
            Set(value As ListCollectionView)
                _InternalContourPointsView = value
                OnPropertyChanged(NameOf(InternalContourPointsView))
            End Set
        End Property

        Public Property CADSliceView As CadSliceView
            Get
                Return _CADSliceView
            End Get

            Set(value As CadSliceView)
                _CADSliceView = value
                OnPropertyChanged(NameOf(CADSliceView))
            End Set
        End Property

        Public Property VWContourPoint As Common.ProcessINSFile.ProcessINSFile.VWContourPoint
            Get
                Return _VWContourPoint
            End Get

            Set(value As Common.ProcessINSFile.ProcessINSFile.VWContourPoint)
                _VWContourPoint = value
                OnPropertyChanged(NameOf(VWContourPoint))
            End Set
        End Property

        Public Property VWMPType As String
            Get
                Return _VWMPType
            End Get

            Set(value As String)
                _VWMPType = value
                OnPropertyChanged(NameOf(VWMPType))
            End Set
        End Property

        Public Property WrittenCommandsListCollectionView As ListCollectionView
            Get
                Return _WrittenCommandsListCollectionView
            End Get

            Set(value As ListCollectionView)
                _WrittenCommandsListCollectionView = value
                OnPropertyChanged(NameOf(WrittenCommandsListCollectionView))
            End Set
        End Property

        ''' <summary>
        ''' Each index and enum-value pair is independent: setting SelectedGeometryFilterIndex does
        ''' not change SelectedGeometryFilter, and the reverse holds too. The same applies to the
        ''' vector, surface boundary and line intersect pairs below.
        ''' </summary>
        Public Property SelectedGeometryFilterIndex As Integer
            Get
                Return _SelectedGeometryFilterIndex
            End Get
            Set(value As Integer)
                _SelectedGeometryFilterIndex = value
                OnPropertyChanged(NameOf(SelectedGeometryFilterIndex))

            End Set
        End Property

        Public Property SelectedGeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS
            Get
                Return _SelectedGeometryFilter
            End Get
            Set(value As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS)
                _SelectedGeometryFilter = value
                OnPropertyChanged(NameOf(SelectedGeometryFilter))
            End Set
        End Property

        Public Property SelectedCadVectorOptionIndex As Integer
            Get
                Return _SelectedCadVectorOptionIndex
            End Get
            Set(value As Integer)
                _SelectedCadVectorOptionIndex = value
                OnPropertyChanged(NameOf(SelectedCadVectorOptionIndex))

            End Set
        End Property

        Public Property SelectedCadVectorOption As PCDLRN.ENUM_CAD_VECTOR_OPTION
            Get
                Return _SelectedCadVectorOption
            End Get
            Set(value As PCDLRN.ENUM_CAD_VECTOR_OPTION)
                _SelectedCadVectorOption = value
                OnPropertyChanged(NameOf(SelectedCadVectorOption))
            End Set
        End Property

        Public Property SelectedCadSurfaceBoundaryOptionIndex As Integer
            Get
                Return _SelectedCadSurfaceBoundaryOptionIndex
            End Get
            Set(value As Integer)
                _SelectedCadSurfaceBoundaryOptionIndex = value
                OnPropertyChanged(NameOf(SelectedCadSurfaceBoundaryOptionIndex))

            End Set
        End Property

        Public Property SelectedCadSurfaceBoundaryOption As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION
            Get
                Return _SelectedCadSurfaceBoundaryOption
            End Get
            Set(value As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION)
                _SelectedCadSurfaceBoundaryOption = value
                OnPropertyChanged(NameOf(SelectedCadSurfaceBoundaryOption))
            End Set
        End Property

        ''' <summary>
        ''' Reads through to CadAccessSettings and falls back to OFF when there are no settings.
        ''' </summary>
        Public Property SelectedCADPointsGroup As ENUM_GROUP_CADPOINTS
            Get
                If CadAccessSettings IsNot Nothing Then
                    Return CadAccessSettings.SelectedCADPointsGroup
                End If
                Return ENUM_GROUP_CADPOINTS.OFF

            End Get
            Set(value As ENUM_GROUP_CADPOINTS)
                ' Setting the same value returns at once, with no save, no regrouping and no
                ' notification. A new value is saved to the settings XML file before
                ' ApplySelectedGroup runs. Without settings the value is not kept, but
                ' ApplySelectedGroup and the notification still run.
                If CadAccessSettings IsNot Nothing Then
                    If (CadAccessSettings.SelectedCADPointsGroup = value) Then
                        Return
                    Else
                        CadAccessSettings.SelectedCADPointsGroup = value
                        CadAccessSettings.XMLSerialize(CADSettingsView.SettingsReader.FilePath)
                    End If
                End If

                ApplySelectedGroup()
                OnPropertyChanged(NameOf(SelectedCADPointsGroup))
            End Set
        End Property

        ''' <summary>
        ''' Reads through to CadAccessSettings and falls back to ALL when there are no settings.
        ''' </summary>
        Public Property SelectedCADPointsFilter As ENUM_CADPOINTS_FILTER
            Get
                If Not CadAccessSettings Is Nothing Then Return CadAccessSettings.SelectedCADPointsFilter
                Return ENUM_CADPOINTS_FILTER.ALL
            End Get
            Set(value As ENUM_CADPOINTS_FILTER)
                ' Same rule as SelectedCADPointsGroup: an equal value returns early, and a new
                ' value is saved before ApplyCombinedFilter is called.
                If Not CadAccessSettings Is Nothing Then
                    If (CadAccessSettings.SelectedCADPointsFilter = value) Then
                        Return
                    Else
                        CadAccessSettings.SelectedCADPointsFilter = value
                        CadAccessSettings.XMLSerialize(CADSettingsView.SettingsReader.FilePath)
                    End If
                End If
                ApplyCombinedFilter()
                OnPropertyChanged(NameOf(SelectedCADPointsFilter))
            End Set
        End Property

        Public Property CurrentView As Object
            Get
                Return _CurrentView
            End Get

            Set(value As Object)
                _CurrentView = value
                OnPropertyChanged(NameOf(CurrentView))
            End Set
        End Property

        Public Property CurrentPCDFeatureView As Object
            Get
                Return _CurrentPCDFeatureView
            End Get

            Set(value As Object)
                _CurrentPCDFeatureView = value
                OnPropertyChanged(NameOf(CurrentPCDFeatureView))
            End Set
        End Property

        Public Property FirstCADCollection As PCDLRN.ENUM_CAD_COLLECTIONS
            Get
                Return _FirstCADCollection
            End Get

            Set(value As PCDLRN.ENUM_CAD_COLLECTIONS)
                _FirstCADCollection = value
                OnPropertyChanged(NameOf(FirstCADCollection))
            End Set
        End Property

        ''' <summary>
        ''' The getter has a side effect. Each read builds a new operation view for the operation
        ''' stored in CADSettingsView and assigns it to CurrentView, which raises CurrentView's
        ''' notification. CadCollectionSliceEx and CADModelFilename share one view type, and
        ''' unlisted operations give Nothing.
        ''' </summary>
        Public Property SelectedCadOperation As ENUM_CAD_OPERATION
            Get
                Select Case CADSettingsView.SelectedCADOperation
                    Case ENUM_CAD_OPERATION.CADProjectPoint
                        CurrentView = New OperationProjectPointView()
                    Case ENUM_CAD_OPERATION.CADSlice
                        CurrentView = New OperationCADSliceView(CADSettingsView)
                    Case ENUM_CAD_OPERATION.CadCollectionSlice
                        CurrentView = New OperationCADCollectionSliceView(CADSettingsView)
                    Case ENUM_CAD_OPERATION.CadCollectionSliceEx, ENUM_CAD_OPERATION.CADModelFilename
                        CurrentView = New OperationCADCollectionSliceExView(CADSettingsView)
                    Case ENUM_CAD_OPERATION.CADSliceEx
                        CurrentView = New OperationCADSliceExView(CADSettingsView)
                    Case Else
                        CurrentView = Nothing
                End Select
                Return CADSettingsView.SelectedCADOperation
            End Get
            Set(value As ENUM_CAD_OPERATION)
                ' The setter only stores the value and notifies; CurrentView changes only when the
                ' getter is next read.
                CADSettingsView.SelectedCADOperation = value
                OnPropertyChanged(NameOf(SelectedCadOperation))
            End Set
        End Property

        Public Property SelectedCadLineIntersectFlagIndex As Integer
            Get
                Return _SelectedCadLineIntersectFlagIndex
            End Get
            Set(value As Integer)
                _SelectedCadLineIntersectFlagIndex = value
                OnPropertyChanged(NameOf(SelectedCadLineIntersectFlagIndex))

            End Set
        End Property

        Public Property SelectedCadLineIntersectFlag As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS
            Get
                Return _SelectedCadLineIntersectFlag
            End Get
            Set(value As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS)
                _SelectedCadLineIntersectFlag = value
                OnPropertyChanged(NameOf(SelectedCadLineIntersectFlag))
            End Set
        End Property

        ''' <summary>
        ''' No change notification is raised on set.
        ''' </summary>
        Public Property IsShowMessage As Boolean
            Get
                Return _IsShowMessage
            End Get
            Set(value As Boolean)
                _IsShowMessage = value
            End Set
        End Property

        Public Property DispatcherTimer_ESFDialog As DispatcherTimer
            Get
                Return _DispatcherTimer_ESFDialog
            End Get
            Set(value As DispatcherTimer)
                _DispatcherTimer_ESFDialog = value
                OnPropertyChanged(NameOf(DispatcherTimer_ESFDialog))
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Returns True whenever it finishes without an exception, whether the group was found or
        ''' created. When an exception is caught, it returns the value last assigned.
        ''' </summary>
        Public Function AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready() As Boolean
            AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready = False
            Dim strMethodeName As String = $"{ConstClassName} - {NameOf(AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready)}"
            Try


                ' Each read of IsGroupCadPolyLinesOnSurfacePresentAlready repeats the command
                ' lookup. The read on the next line sets the CmdGroupStart that is wrapped below.
                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready = IsGroupCadPolyLinesOnSurfacePresentAlready
                If IsGroupCadPolyLinesOnSurfacePresentAlready Then
                    ' An existing group is wrapped from its start command instead of being created
                    ' again, so repeated calls do not add duplicate groups.
                    Dim uid = New ClsUID(CmdGroupStart, Cmds)
                    WGroupCadPolyLinesOnSurface = New ClsGroup(uid, Cmds)
                    uidGroupCADPolyLinesOnSurface = WGroupCadPolyLinesOnSurface.StartGroupUid
                    uidGroupCADPolyLinesOnSurface.Group = WGroupCadPolyLinesOnSurface ' the remove command deletes through it
                    AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready = True
                    Exit Function
                End If

                ' Finds the feature's command among the wrapped commands by PCDFeatureView.Name.
                ' CType throws if the item has another type, and that exception lands in the
                ' Catch.
                Dim CmdZP As ClsCommandWrapper =
                    CType(WActivePP.WrappedCommandsPCD.ItemInPP(PCDFeatureView.Name), ClsCommandWrapper)
                ' The anchor for the new group is the program's last command by default. When the
                ' feature's command exists, the anchor is that command, with the cursor placed
                ' behind it.
                Dim FindCommand As PCDLRN.Command = PP.Commands.LastCommand
                If Not CmdZP Is Nothing Then FindCommand = CmdZP.Uid.FindCommandAndPositionCursorBehindIt
                ' Creates the group under _GroupIDCadPolyLinesOnSurface, the same ID the presence
                ' check searches for on the next call.
                WGroupCadPolyLinesOnSurface = New ClsGroup(FindCommand, Cmds, _GroupIDCadPolyLinesOnSurface)
                uidGroupCADPolyLinesOnSurface = WGroupCadPolyLinesOnSurface.StartGroupUid
                uidGroupCADPolyLinesOnSurface.Group = WGroupCadPolyLinesOnSurface ' the remove command deletes through it

                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready = True

            Catch ex As System.Exception
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Returns the point's own IsPointOnLine flag; passing Nothing throws.
        ''' </summary>
        Public Function GetCADPointsOnAutoMoveLine(CadPoint As ClsWrapperCadPointOnSurface) As Boolean
            Return CadPoint.IsPointOnLine
        End Function

        ''' <summary>
        ''' Returns the point's own IsPointOnLineOfInterest flag; passing Nothing throws.
        ''' </summary>
        Public Function GetCADPointsOnAutoMoveLineOfInterest(CadPoint As ClsWrapperCadPointOnSurface) As Boolean
            Return CadPoint.IsPointOnLineOfInterest
        End Function

        ''' <summary>
        ''' Builds a new disabled timer with the given interval and attaches the tick handler. Each
        ''' call replaces DispatcherTimer_ESFDialog with a fresh timer.
        ''' </summary>
        Public Sub Start_DispatcherTimer_ESFDialog(_TimeSpan As TimeSpan)
            DispatcherTimer_ESFDialog = New DispatcherTimer With {
                .Interval = _TimeSpan,
                .IsEnabled = False
            }

            AddHandler DispatcherTimer_ESFDialog.Tick, AddressOf DispatcherTimer_ESFDialog_Tick
        End Sub

        ''' <summary>
        ''' Turns the timer off on its first tick, so each enable produces one tick. Any exception
        ''' while disabling it is swallowed.
        ''' </summary>
        Private Sub DispatcherTimer_ESFDialog_Tick(sender As Object, e As EventArgs)
            Try
                DispatcherTimer_ESFDialog.IsEnabled = False
            Catch ex As Exception
            End Try

        End Sub
    End Class
End Namespace
