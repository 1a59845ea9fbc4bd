' Holds the bindable state for matching a measured feature against CAD geometry in a PCDLRN part
' program. That state includes the settings view, the part program, feature views, list views for
' CAD, contour and runout points, and relay commands. The constructor wires these in order: it
' stores the settings view and part program, starts a dialog timer, and copies the hit count and
' search distance into SharedSettingsView. It then builds the feature view and the
' written-commands list, and derives a group key from the feature name. Rename events send control
' to EventHandlerIDHasChanged, which finds the matching group command in the part program again.
' Commands are built lazily and cached, and their errors are shown in message boxes instead of
' being thrown.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics

Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading

Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.Enumerations
Imports Common.ProcessINSFile.ProcessINSFile

Imports PCDLRN


Namespace ViewModel


    Partial Public Class CadAccessPlungedHoleViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' A field initializer sets this once, before either constructor body runs and outside its
        ''' Try, so building this object needs a running WPF Application. A later change of the
        ''' application's main window is not reflected here.
        ''' </summary>
        Private ReadOnly MyMainWindow As Window = System.Windows.Application.Current.MainWindow

        ''' <summary>
        ''' Key of the group command that holds CAD polylines on the surface, formed as the feature
        ''' name plus "_CadPolyLinesOnSurface"; a feature named CIR1 gives
        ''' "CIR1_CadPolyLinesOnSurface". The constructor sets it, and EventHandlerIDHasChanged
        ''' rebuilds it and uses it to look the command up in PP.Commands.
        ''' </summary>
        Private _GroupIDCadPolyLinesOnSurface As String
        Private ReadOnly _PropertyId As String


        Private _CSVFeature As ClsCSVFeature
        ''' <summary>
        ''' The setter does not call OnPropertyChanged, so replacing the feature raises no change
        ''' notification from here. The same holds for Cad, CmdESF, FeatureID, PP,
        ''' CadPolyLinesOnSurfaceView, CadPointObservableCollection and both written-command
        ''' collections.
        ''' </summary>
        Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Protected _CADSettingsView As CadAccessSettingsViewModel
        ''' <summary>
        ''' Must be set before SelectedCadOperation is read or written, since both dereference it
        ''' without a null check. The parameterless constructor leaves it Nothing.
        ''' </summary>
        Property CADSettingsView As CadAccessSettingsViewModel
            Get
                Return _CADSettingsView
            End Get
            Set(value As CadAccessSettingsViewModel)
                _CADSettingsView = value
                OnPropertyChanged()
            End Set
        End Property

        Private _Cad As PCDLRN.CadModel
        Property Cad As PCDLRN.CadModel
            Get
                Return _Cad
            End Get
            Set(value As PCDLRN.CadModel)
                _Cad = value
            End Set
        End Property

        Private _CmdESF As PCDLRN.Command
        Property CmdESF As PCDLRN.Command
            Get
                Return _CmdESF
            End Get
            Set(value As PCDLRN.Command)
                _CmdESF = value
            End Set
        End Property

        Private _FeatureID As String
        Property FeatureID As String
            Get
                Return _FeatureID
            End Get
            Set(value As String)
                _FeatureID = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor builds the observable collection from this list. The
        ''' ObservableCollection(List) constructor copies the items, so the two are separate
        ''' afterwards and adding to one does not change the other.
        ''' </summary>
        Private _WrittenCommandsObservableCollection As ObservableCollection(Of Common.PCDWrapper.ClsUID)
        Private _WrittenCommandsList As List(Of Common.PCDWrapper.ClsUID)

        ''' <summary>
        ''' Source of WrittenCommandsListCollectionView. The constructor takes that view over this
        ''' instance, so assigning a new collection here leaves the view on the old one.
        ''' </summary>
        Public Property WrittenCommandsObservableCollection() As ObservableCollection(Of Common.PCDWrapper.ClsUID)
            Get
                Return _WrittenCommandsObservableCollection
            End Get
            Set(ByVal Value As ObservableCollection(Of Common.PCDWrapper.ClsUID))
                _WrittenCommandsObservableCollection = Value
            End Set
        End Property

        Public Property WrittenCommandsList() As List(Of Common.PCDWrapper.ClsUID)
            Get
                Return _WrittenCommandsList
            End Get
            Set(ByVal Value As List(Of Common.PCDWrapper.ClsUID))
                _WrittenCommandsList = Value
            End Set
        End Property

        Private _uidGroupCADPolyLinesOnSurface As Common.PCDWrapper.ClsUID
        ''' <summary>
        ''' EventHandlerIDHasChanged clears this to Nothing first. It sets it again only when
        ''' PP.Commands holds a command under _GroupIDCadPolyLinesOnSurface, and then attaches a
        ''' ClsGroup built over the part program's commands.
        ''' </summary>
        Property UidGroupCADPolyLinesOnSurface As Common.PCDWrapper.ClsUID
            Get
                Return _uidGroupCADPolyLinesOnSurface
            End Get
            Set
                _uidGroupCADPolyLinesOnSurface = Value
                OnPropertyChanged()
            End Set
        End Property

        Private _PP As PCDLRN.PartProgram
        Property PP As PCDLRN.PartProgram
            Get
                Return _PP
            End Get
            Set(value As PCDLRN.PartProgram)
                _PP = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as UNKNOWN until something assigns a status.
        ''' </summary>
        Protected _UpdateStatus As Common.CADAccessLibrary.Enumerations.ENUM_UPDATE_STATUS = ENUM_UPDATE_STATUS.UNKNOWN
        Property UpdateStatus As ENUM_UPDATE_STATUS
            Get
                Return _UpdateStatus
            End Get

            Set(value As ENUM_UPDATE_STATUS)
                _UpdateStatus = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Has no backing field and reads and writes the runout status of CADSliceView.R1. If
        ''' CADSliceView or R1 is missing, the getter returns UNKNOWN and the setter drops the value
        ''' but still calls OnPropertyChanged. A control that re-reads afterwards therefore sees
        ''' UNKNOWN, not what it wrote.
        ''' </summary>
        Property R1RunoutPointStatus As ENUM_STATUS_RUNOUTPOINT
            Get
                If Not CADSliceView Is Nothing Then
                    If Not CADSliceView.R1 Is Nothing Then
                        Return CADSliceView.R1.RunoutPointStatus
                    Else
                        Return ENUM_STATUS_RUNOUTPOINT.UNKNOWN
                    End If
                Else
                    Return ENUM_STATUS_RUNOUTPOINT.UNKNOWN
                End If
            End Get
            Set(value As ENUM_STATUS_RUNOUTPOINT)

                If Not CADSliceView Is Nothing Then
                    If Not CADSliceView.R1 Is Nothing Then
                        CADSliceView.R1.RunoutPointStatus = value
                    End If
                End If
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as R1RunoutPointStatus but over CADSliceView.R2. R1 and R2 are checked
        ''' separately, so one can report a status while the other gives UNKNOWN.
        ''' </summary>
        Property R2RunoutPointStatus As ENUM_STATUS_RUNOUTPOINT
            Get
                If Not CADSliceView Is Nothing Then
                    If Not CADSliceView.R2 Is Nothing Then
                        Return CADSliceView.R2.RunoutPointStatus
                    Else
                        Return ENUM_STATUS_RUNOUTPOINT.UNKNOWN
                    End If
                Else
                    Return ENUM_STATUS_RUNOUTPOINT.UNKNOWN
                End If
            End Get
            Set(value As ENUM_STATUS_RUNOUTPOINT)
                If Not CADSliceView Is Nothing Then
                    If Not CADSliceView.R2 Is Nothing Then
                        CADSliceView.R2.RunoutPointStatus = value
                    End If
                End If
                OnPropertyChanged()
            End Set
        End Property

        Protected _MaxCadSearch As Double

        ''' <summary>
        ''' The setter mirrors every value into SharedSettingsView.MaxCadSearch. The constructor
        ''' assigns through this property, so that write also happens during construction.
        ''' </summary>
        Property MaxCadSearch As Double
            Get
                Return _MaxCadSearch
            End Get
            Set(value As Double)
                _MaxCadSearch = value
                SharedSettingsView.MaxCadSearch = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _MaxDistanceESFToCAD As Double
        ''' <summary>
        ''' Unlike MaxCadSearch, this value is kept only here and is not mirrored into
        ''' SharedSettingsView.
        ''' </summary>
        Property MaxDistanceESFToCAD As Double
            Get
                Return _MaxDistanceESFToCAD
            End Get
            Set(value As Double)
                _MaxDistanceESFToCAD = value
                OnPropertyChanged()
            End Set
        End Property


        Protected _CADHits As Integer

        ''' <summary>
        ''' Mirrored into SharedSettingsView.CadHits on every set, including the constructor's copy
        ''' from the settings view.
        ''' </summary>
        Property CADHits As Integer
            Get
                Return _CADHits
            End Get
            Set(value As Integer)
                _CADHits = value
                SharedSettingsView.CadHits = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Starts at 5 and is kept apart from CADHits; it is not mirrored into SharedSettingsView.
        ''' </summary>
        Protected _NewCADHits As Integer = 5
        Property NewCADHits As Integer
            Get
                Return _NewCADHits
            End Get
            Set(value As Integer)

                _NewCADHits = value
                OnPropertyChanged()
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CursorView As System.Windows.Input.Cursor
        Property CursorView As System.Windows.Input.Cursor
            Get
                Return _CursorView
            End Get
            Set(ByVal value As System.Windows.Input.Cursor)
                _CursorView = value
                OnPropertyChanged()
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _PCDFeatureView As PCDFeatureView
        ''' <summary>
        ''' The constructor builds the first instance and attaches EventHandlerIDHasChanged to its
        ''' NameHasChangedEvent. This code attaches no handler to an instance assigned later through
        ''' this setter, and the first instance keeps its handler.
        ''' </summary>
        Property PCDFeatureView() As PCDFeatureView
            ' Property for the View Wrapper of a 
            ' PCDFeature.
            Get
                Return _PCDFeatureView
            End Get
            Set(value As PCDFeatureView)
                _PCDFeatureView = value
                OnPropertyChanged()
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _UpdateButtonVisibility As Visibility = Visibility.Collapsed
        ''' <summary>
        ''' Starts Collapsed, so the update button stays hidden until something sets it to Visible.
        ''' </summary>
        Property UpdateButtonVisibility As Visibility
            Get
                Return _UpdateButtonVisibility
            End Get
            Set(value As Visibility)
                _UpdateButtonVisibility = value
                OnPropertyChanged()
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _ProjectedPointView As PCDFeatureView
        ''' <summary>
        ''' The constructor writes the backing field directly, so the first PCDFeatureView placed
        ''' here raises no change notification.
        ''' </summary>
        Property ProjectedPointView As PCDFeatureView
            Get
                Return _ProjectedPointView
            End Get
            Set(value As PCDFeatureView)
                _ProjectedPointView = value
                OnPropertyChanged()
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CadHandleView As CadHandleView
        Property CadHandleView As CadHandleView
            Get
                Return _CadHandleView
            End Get
            Set(value As CadHandleView)
                _CadHandleView = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _ContourPointsCollectionView As ListCollectionView
        Property ContourPointsCollectionView As ListCollectionView
            Get
                Return _ContourPointsCollectionView
            End Get
            Set(value As ListCollectionView)
                _ContourPointsCollectionView = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
        ''' <summary>
        ''' Command_ResetCadPolyLinesOnSurfaceListCollectionView replaces this with a view over a
        ''' new empty collection.
        ''' </summary>
        Property CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
            Get
                Return _CadPolyLinesOnSurfaceListCollectionView
            End Get
            Set(value As ListCollectionView)
                _CadPolyLinesOnSurfaceListCollectionView = value
                OnPropertyChanged()
            End Set
        End Property


        Private _CadPolyLinesOnSurfaceView As CadPolyLinesOnSurfaceView
        Property CadPolyLinesOnSurfaceView As CadPolyLinesOnSurfaceView
            Get
                Return _CadPolyLinesOnSurfaceView
            End Get
            Set(value As CadPolyLinesOnSurfaceView)
                _CadPolyLinesOnSurfaceView = value
            End Set
        End Property

        Private _CadPointObservableCollection As ObservableCollection(Of CADPointView)
        Property CadPointObservableCollection() As ObservableCollection(Of CADPointView)
            Get
                Return _CadPointObservableCollection
            End Get
            Set(ByVal Val As ObservableCollection(Of CADPointView))
                _CadPointObservableCollection = Val
            End Set
        End Property

        Protected _CadPointsListCollectionView As ListCollectionView

        Property CadPointsListCollectionView As ListCollectionView
            Get
                Return _CadPointsListCollectionView
            End Get
            Set(value As ListCollectionView)
                _CadPointsListCollectionView = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _RunoutPointsCollectionView As ListCollectionView
        Property RunoutPointsCollectionView As ListCollectionView
            Get
                Return _RunoutPointsCollectionView
            End Get
            Set(value As ListCollectionView)
                _RunoutPointsCollectionView = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _InternalContourPointsView As ListCollectionView
        Property InternalContourPointsView As ListCollectionView
            Get
                Return _InternalContourPointsView
            End Get
            Set(value As ListCollectionView)
                _InternalContourPointsView = value
                OnPropertyChanged()
            End Set
        End Property


        Protected _CADSliceView As CadSliceView
        ''' <summary>
        ''' R1RunoutPointStatus and R2RunoutPointStatus read through this object, so while it is
        ''' Nothing both report UNKNOWN.
        ''' </summary>
        Property CADSliceView() As CadSliceView
            Get
                Return _CADSliceView
            End Get
            Set(value As CadSliceView)
                _CADSliceView = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _VWContourPoint As VWContourPoint
        Property VWContourPoint() As VWContourPoint
            Get
                Return _VWContourPoint
            End Get
            Set(ByVal value As VWContourPoint)
                _VWContourPoint = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _VWMPType As String
        Property VWMPType() As String
            Get
                Return _VWMPType
            End Get
            Set(value As String)
                _VWMPType = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _WrittenCommandsListCollectionView As ListCollectionView
        Property WrittenCommandsListCollectionView As ListCollectionView
            Get
                Return _WrittenCommandsListCollectionView
            End Get
            Set(value As ListCollectionView)
                _WrittenCommandsListCollectionView = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' These are bit flags combined with Or, and the default asks for polylines, circles and
        ''' arcs together. A kind is added by Or-ing its flag in and removed by masking it out.
        ''' </summary>
        Protected _SelectedGeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS = ENUM_CAD_GEOMETRY_FILTER_FLAGS.cadGeometryFilterPolyLine Or ENUM_CAD_GEOMETRY_FILTER_FLAGS.cadGeometryFilterCircle Or ENUM_CAD_GEOMETRY_FILTER_FLAGS.cadGeometryFilterArc
        Property SelectedGeometryFilter As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS
            Get
                Return _SelectedGeometryFilter
            End Get
            Set(value As PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS)
                _SelectedGeometryFilter = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The default limits vectors to boundaries only.
        ''' </summary>
        Protected _SelectedCadVectorOption As PCDLRN.ENUM_CAD_VECTOR_OPTION = ENUM_CAD_VECTOR_OPTION.cadVectorBoundariesOnly
        Property SelectedCadVectorOption As PCDLRN.ENUM_CAD_VECTOR_OPTION
            Get
                Return _SelectedCadVectorOption
            End Get
            Set(value As PCDLRN.ENUM_CAD_VECTOR_OPTION)
                _SelectedCadVectorOption = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The default includes all surface boundaries.
        ''' </summary>
        Protected _SelectedCadSurfaceBoundaryOption As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION = ENUM_CAD_SURFACE_BOUNDARY_OPTION.cadAllBoundaries
        Property SelectedCadSurfaceBoundaryOption As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION
            Get
                Return _SelectedCadSurfaceBoundaryOption
            End Get
            Set(value As PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION)
                _SelectedCadSurfaceBoundaryOption = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Typed as Object because it holds whichever operation view the SelectedCadOperation
        ''' getter last built, or Nothing.
        ''' </summary>
        Protected _CurrentView As Object

        Property CurrentView As Object
            Get
                Return _CurrentView
            End Get
            Set(value As Object)
                _CurrentView = value
                OnPropertyChanged()
            End Set
        End Property

        Private _FirstCADCollection As PCDLRN.ENUM_CAD_COLLECTIONS

        Property FirstCADCollection As PCDLRN.ENUM_CAD_COLLECTIONS
            Get
                Return _FirstCADCollection
            End Get
            Set(value As PCDLRN.ENUM_CAD_COLLECTIONS)
                _FirstCADCollection = value
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The getter has a side effect: each read builds a new view for the operation stored in
        ''' CADSettingsView and assigns it to CurrentView. With CADSlice stored, a read sets
        ''' CurrentView to a new OperationCADSliceView and returns CADSlice. The setter only stores
        ''' the value in CADSettingsView, so CurrentView changes on the next read, not on the write.
        ''' </summary>
        Property SelectedCadOperation As ENUM_CAD_OPERATION
            Get
                Dim _SelectedOperation = CADSettingsView.SelectedCADOperation
                Select Case _SelectedOperation
                    Case ENUM_CAD_OPERATION.CADProjectPoint
                        ' Only the project-point view is built without the settings view.
                        CurrentView = New OperationProjectPointView
                    Case ENUM_CAD_OPERATION.CADSlice
                        CurrentView = New OperationCADSliceView(CADSettingsView)
                    Case ENUM_CAD_OPERATION.CadCollectionSlice
                        CurrentView = New OperationCADCollectionSliceView(CADSettingsView)
                    ' CADModelFilename has no view of its own and reuses the extended
                    ' collection-slice view.
                    Case ENUM_CAD_OPERATION.CadCollectionSliceEx, ENUM_CAD_OPERATION.CADModelFilename
                        CurrentView = New OperationCADCollectionSliceExView(CADSettingsView)
                    Case ENUM_CAD_OPERATION.CADSliceEx
                        CurrentView = New OperationCADSliceExView(CADSettingsView)
                    Case Else
                        ' Any other stored value clears CurrentView.
                        CurrentView = Nothing
                End Select
                ' Returns the setting read again from CADSettingsView after the view was built,
                ' not a cached copy.
                Return CADSettingsView.SelectedCADOperation
            End Get
            Set(value As ENUM_CAD_OPERATION)

                CADSettingsView.SelectedCADOperation = value
                OnPropertyChanged()

            End Set
        End Property

        ''' <summary>
        ''' The default intersection flag asks for the tangent point.
        ''' </summary>
        Protected _SelectedCadLineIntersectFlag As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS = ENUM_CAD_LINE_INTERSECT_FLAGS.CAD_LINE_INTERSECT_TANGENT_POINT
        Property SelectedCadLineIntersectFlag As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS
            Get
                Return _SelectedCadLineIntersectFlag
            End Get
            Set(value As PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS)
                _SelectedCadLineIntersectFlag = value
                OnPropertyChanged()
            End Set
        End Property

        Protected _DispatcherTimer_ESFDialog As System.Windows.Threading.DispatcherTimer

        ''' <summary>
        ''' The constructor calls Start_DispatcherTimer_ESFDialog with a 100 ms span.
        ''' </summary>
        Property DispatcherTimer_ESFDialog() As System.Windows.Threading.DispatcherTimer
            Get
                Return _DispatcherTimer_ESFDialog
            End Get
            Set(value As DispatcherTimer)
                _DispatcherTimer_ESFDialog = value
                OnPropertyChanged()
            End Set
        End Property


        Private _Command_ReadFeature As RelayCommand
        ''' <summary>
        ''' Built on first read and cached, so every binding gets the same RelayCommand instance.
        ''' The other command properties here follow the same pattern.
        ''' </summary>
        Public ReadOnly Property Command_ReadFeature() As RelayCommand
            Get
                If _Command_ReadFeature Is Nothing Then
                    ' Always executable. No state is checked before ReadFeature runs.
                    _Command_ReadFeature = New RelayCommand(AddressOf ReadFeature, Function() True)
                End If
                Return _Command_ReadFeature
            End Get
        End Property


        Private _Command_ReadESFFeatureFromBackgroundWorker As RelayCommand
        ''' <summary>
        ''' The command parameter goes to
        ''' AbgleichESFMitCADModule.MatchESFWithCAD_FromBackgroundWorker after TryCast to
        ''' CadAccessViewModel. A parameter of any other type therefore arrives there as Nothing.
        ''' </summary>
        Public ReadOnly Property Command_ReadESFFeatureFromBackgroundWorker() As RelayCommand
            Get
                If _Command_ReadESFFeatureFromBackgroundWorker Is Nothing Then
                    _Command_ReadESFFeatureFromBackgroundWorker = New RelayCommand(Sub(obj)
                                                                                       Try
                                                                                           'Here we call the Backgroundworkerroutine
                                                                                           AbgleichESFMitCADModule.MatchESFWithCAD_FromBackgroundWorker(TryCast(obj, CadAccessViewModel), False)
                                                                                       Catch ex As Exception
                                                                                           ' Errors are shown in a warning box and not
                                                                                           ' rethrown, so the command never fails toward the
                                                                                           ' caller.
                                                                                           MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ReadESFFeatureFromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                       End Try
                                                                                   End Sub, Function() True)
                End If
                Return _Command_ReadESFFeatureFromBackgroundWorker
            End Get
        End Property

        Private _Command_ReadESFFeature As RelayCommand
        ''' <summary>
        ''' Unlike the two commands above, CanExecute decides whether this one may run.
        ''' </summary>
        Public ReadOnly Property Command_ReadESFFeature() As RelayCommand
            Get
                If _Command_ReadESFFeature Is Nothing Then
                    _Command_ReadESFFeature = New RelayCommand(AddressOf ReadESFFeature, AddressOf CanExecute)
                End If
                Return _Command_ReadESFFeature
            End Get
        End Property

        ''' <summary>
        ''' Handles the feature view's NameHasChangedEvent and can also be called directly. It
        ''' rebuilds the group key from the new name, fetches the part program again and looks up
        ''' the group command. Renaming CIR1 to CIR2 makes it search for
        ''' "CIR2_CadPolyLinesOnSurface". Errors go to a message box, and if one occurs after the
        ''' reset below, UidGroupCADPolyLinesOnSurface stays Nothing.
        ''' </summary>
        Public Sub EventHandlerIDHasChanged(Optional ID As String = Nothing)
            Dim strFct As String = $"{NameOf(CadAccessViewModel)} - {NameOf(EventHandlerIDHasChanged)}"
            Try
                ' Execution carries on after the break (taken only under a debugger), so an empty
                ' ID still produces a name made of the suffix alone.
                If String.IsNullOrEmpty(ID) Then
                    If Debugger.IsAttached Then Debugger.Break()
                End If

                ' Stored in the field so that later lookups and group commands use the new name.
                _GroupIDCadPolyLinesOnSurface = $"{ID}_CadPolyLinesOnSurface"

                ' Cleared before the lookup so a group found under the old name never survives
                ' when the new name has no matching command.
                UidGroupCADPolyLinesOnSurface = Nothing
                ' Replaces the part program given to the constructor with whatever GetPartProgramm
                ' returns now.
                PP = GetPartProgramm()

                Dim Cmd As Command = PP.Commands.Item(_GroupIDCadPolyLinesOnSurface)
                ' Only a command that was found is wrapped; otherwise the UID stays Nothing.
                If Not Cmd Is Nothing Then
                    UidGroupCADPolyLinesOnSurface = New Common.PCDWrapper.ClsUID(Cmd)
                    UidGroupCADPolyLinesOnSurface.Group = New Common.PCDWrapper.ClsGroup(UidGroupCADPolyLinesOnSurface, PP.Commands) ' the remove command deletes through it
                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message, strFct, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Private _Command_ResetCadPolyLinesOnSurfaceListCollectionView As RelayCommand
        ''' <summary>
        ''' Replaces the polyline list view with the default view of a new empty
        ''' ObservableCollection. Only the displayed list changes, and no part-program command is
        ''' removed. The cursor is set back to Arrow on both the success path and the error path.
        ''' </summary>
        Public ReadOnly Property Command_ResetCadPolyLinesOnSurfaceListCollectionView() As RelayCommand
            Get
                If _Command_ResetCadPolyLinesOnSurfaceListCollectionView Is Nothing Then
                    _Command_ResetCadPolyLinesOnSurfaceListCollectionView = New RelayCommand(Sub(obj)
                                                                                                 Dim strFct As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_ResetCadPolyLinesOnSurfaceListCollectionView)}"
                                                                                                 Try
                                                                                                     SwitchCursor(Cursors.Wait)

                                                                                                     Dim _EmptyWrkPieceElements As New ObservableCollection(Of Common.PCDWrapper.ClsWrapperCADPolyLineOnSurface)
                                                                                                     ' WPF gives a ListCollectionView as the default view
                                                                                                     ' of an ObservableCollection, so this TryCast yields
                                                                                                     ' a view, not Nothing.
                                                                                                     CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(_EmptyWrkPieceElements), ListCollectionView)

                                                                                                     SwitchCursor(Cursors.Arrow)
                                                                                                 Catch ex As Exception
                                                                                                     SwitchCursor(Cursors.Arrow)
                                                                                                     MessageBox.Show(ex.Message, strFct, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                 End Try

                                                                                             End Sub, Function() True)

                End If
                Return _Command_ResetCadPolyLinesOnSurfaceListCollectionView
            End Get
        End Property

        ''' <summary>
        ''' Leaves every field at its default, with no settings view or part program. Reading
        ''' SelectedCadOperation on such an instance throws, because CADSettingsView is Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Order matters. The settings view and part program are stored first because the feature
        ''' view is built from them, and the group key needs the feature view's name. All steps
        ''' share one Try, so an exception stops the remaining steps and leaves later members unset.
        ''' The error is only shown in a message box, so the object can still be returned half
        ''' built.
        ''' </summary>
        Public Sub New(_CadSettingsView As CadAccessSettingsViewModel,
                 _CSVFeature As ClsCSVFeature,
                 _PartProgram As PartProgram)
            Try
                Me.CSVFeature = _CSVFeature
                Me.CADSettingsView = _CadSettingsView
                Me.PP = _PartProgram

                ' TimeSpan(days, hours, minutes, seconds, milliseconds) with 0, 0, 0, 0, 100 gives
                ' a 100 ms interval.
                Me.Start_DispatcherTimer_ESFDialog(New TimeSpan(0, 0, 0, 0, 100))

                ' Both assignments go through the setters, which also write the values into
                ' SharedSettingsView.
                Me.CADHits = _CadSettingsView.CADHits
                Me.MaxCadSearch = _CadSettingsView.MaxCadSearch
                Me._ProjectedPointView = New PCDFeatureView

                ' Built from the settings view's PCDFeature; its Name seeds the group key below.
                Me.PCDFeatureView = New PCDFeatureView(Me.CADSettingsView, Me.PP, Me.CADSettingsView.CadAccessSettings.PCDFeature)

                WrittenCommandsList = New List(Of Common.PCDWrapper.ClsUID)
                ' The list is empty at this point, so the observable collection also starts empty.
                WrittenCommandsObservableCollection = New ObservableCollection(Of Common.PCDWrapper.ClsUID)(WrittenCommandsList)
                ' WPF's default view for an ObservableCollection is a ListCollectionView, so the
                ' cast succeeds here.
                WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)
                '-------------------------------------------------
                'Events
                '-------------------------------------------------

                _GroupIDCadPolyLinesOnSurface = $"{Me.PCDFeatureView.Name}_CadPolyLinesOnSurface"

                ' Subscribed only after the group key exists, so each later rename reruns the
                ' lookup. The feature view's event now holds a reference to this view model.
                AddHandler Me.PCDFeatureView.NameHasChangedEvent, AddressOf Me.EventHandlerIDHasChanged

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Backing fields for further commands; each stays Nothing until something assigns it.
        ''' </summary>
        Private _Command_WriteCadPolyLinesOnSurface As RelayCommand

        Private _Command_PCDRemoveCadPolyLinesOnSurfaceGroup As RelayCommand

        Private _Command_FindCADSlicePointOnCAD As RelayCommand

        Private _Command_ResetCADPointList As RelayCommand

        Private _Command_ResetContourPointsList As RelayCommand

        Private _Command_ResetCADPointsListForAllFeaturePoints As RelayCommand

        Private _Command_ComputeHits As RelayCommand

        Private _Command_UpdateFeature As RelayCommand

        Private _Command_WriteCadPoints As RelayCommand

        Private _Command_WriteCountourPointHits As RelayCommand

        Private _Command_DeleteCommands As RelayCommand

        Private _Command_ProcessSelectedCADOperation As RelayCommand

        Private _Command_CADProjectPoint As RelayCommand

        Private _Command_CADIntersectPoint As RelayCommand

        Private _Command_CADSlice As RelayCommand
        Private _Command_CADSliceEx As RelayCommand
        Private _Command_CADCollectionSlice As RelayCommand
        Private _Command_CADCollectionSliceEx As RelayCommand


        Private _Command_CADModelFilename As RelayCommand

        Private _Command_CircleHitPattern As RelayCommand

#Region " Property Changed "

        ''' <summary>
        ''' WPF bindings subscribe to this event to refresh bound controls; INotifyPropertyChanged
        ''' requires it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region


    End Class

End Namespace
