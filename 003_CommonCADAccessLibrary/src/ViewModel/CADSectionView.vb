' Shows the polylines of a CAD model's surface as a list of slice views and writes them into the
' part program after a chosen start command, which is found by its unique ID. The constructor
' wraps each polyline and builds WPF collection views for the slices and for the commands written.
' The write command runs on a BackgroundWorker. For each slice, DoWork adds a free vector point,
' then a line point named after the slice, then one vector point per CAD point, reporting progress
' that is forwarded to the status bar as messenger messages. Completion moves the written UIDs
' into the observable collection, and the delete command removes exactly those commands and then
' clears it.
Option Strict Off
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports CommunityToolkit.Mvvm.Messaging
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Collections.ObjectModel

Namespace ViewModel

  Public Class CadPolyLinesOnSurfaceView
    Implements INotifyPropertyChanged

#Region "properties"

    ''' <summary>
    ''' Worker for the current write run; a new one is made on each run, and it is set back to
    ''' Nothing after a cancelled or successful run.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker


    ''' <summary>
    ''' property of the previous path or selected path
    ''' </summary>
    Private _Cmd As PCDLRN.Command
    ''' <summary>
    ''' Start command; its Parent is the command collection that both writing and deleting insert
    ''' into and search.
    ''' </summary>
    Public Property Cmd As PCDLRN.Command
      Get
        Return _Cmd
      End Get
      Set(ByVal value As PCDLRN.Command)
        _Cmd = value
      End Set
    End Property

    ''' <summary>
    ''' property of the CAD model
    ''' </summary>
    Private _CAD As PCDLRN.CadModel
    Public Property CAD As PCDLRN.CadModel
      Get
        Return _CAD
      End Get
      Set(ByVal value As PCDLRN.CadModel)
        _CAD = value
      End Set
    End Property

    ''' <summary>
    ''' UID of the previous path or the selected path in which the CAD points would be/are inserted
    ''' </summary>
    Private _UID As ClsUID
    ''' <summary>
    ''' Hi/Lo pair that both the write and delete paths use to find the start command again before
    ''' setting the insertion point.
    ''' </summary>
    Public Property UID As ClsUID
      Get
        Return _UID
      End Get
      Set(ByVal value As ClsUID)
        _UID = value
      End Set
    End Property

    ''' <summary>
    ''' List of UID of the written CAD points into the path
    ''' </summary>
    Private _WrittenCommandsList As List(Of ClsUID)
    ''' <summary>
    ''' Replaced by a new list at the start of each write run and filled from the worker thread; the
    ''' UI only sees its contents after completion copies them over.
    ''' </summary>
    Public Property WrittenCommandsList As List(Of ClsUID)
      Get
        Return _WrittenCommandsList
      End Get
      Set(ByVal value As List(Of ClsUID))
        _WrittenCommandsList = value
      End Set
    End Property

    ''' <summary>
    ''' ObservableCollection of UID of the written CAD points into the path
    ''' </summary>
    Private _WrittenCommandsObservableCollection As ObservableCollection(Of ClsUID)
    ''' <summary>
    ''' Built from a copy of the list's items, so later writes to WrittenCommandsList do not show up
    ''' here by themselves; it builds up over write runs until the delete command clears it.
    ''' </summary>
    Public Property WrittenCommandsObservableCollection As ObservableCollection(Of ClsUID)
      Get
        Return _WrittenCommandsObservableCollection
      End Get
      Set(ByVal value As ObservableCollection(Of ClsUID))
        _WrittenCommandsObservableCollection = value
      End Set
    End Property
    ''' <summary>
    ''' ListCollectionView of UID of the written CAD points into the path
    ''' </summary>
    Protected _WrittenCommandsListCollectionView As ListCollectionView
    Public Property WrittenCommandsListCollectionView As ListCollectionView
      Get
        Return _WrittenCommandsListCollectionView
      End Get
      Set(ByVal value As ListCollectionView)
        _WrittenCommandsListCollectionView = value
        ' The only setter in this class that raises PropertyChanged; the other properties are set
        ' once in the constructor.
        OnPropertyChanged("WrittenCommandsListCollectionView")
      End Set
    End Property

    ''' <summary>
    ''' ObservableCollection of the CAD poly lines on the surface
    ''' </summary>
    Private _CadPolyLinesOnSurfaceObservableCollection As ObservableCollection(Of CadPolyLineOnSurfaceView)
    Public Property CadPolyLinesOnSurfaceObservableCollection As ObservableCollection(Of CadPolyLineOnSurfaceView)
      Get
        Return _CadPolyLinesOnSurfaceObservableCollection
      End Get
      Set(ByVal value As ObservableCollection(Of CadPolyLineOnSurfaceView))
        _CadPolyLinesOnSurfaceObservableCollection = value
      End Set
    End Property
    ''' <summary>
    ''' ListCollectionView of the CAD poly lines on the surface
    ''' </summary>
    Private _CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
    Public Property CadPolyLinesOnSurfaceListCollectionView As ListCollectionView
      Get
        Return _CadPolyLinesOnSurfaceListCollectionView
      End Get
      Set(ByVal value As ListCollectionView)
        _CadPolyLinesOnSurfaceListCollectionView = value
      End Set
    End Property

    ''' <summary>
    ''' Polyline collection from the CAD model, indexed from 1 to Count as the constructor's loop
    ''' shows.
    ''' </summary>
    Private _CadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface
    Public Property CadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface
      Get
        Return _CadPolyLinesOnSurface
      End Get
      Set(ByVal value As PCDLRN.CadPolyLinesOnSurface)
        _CadPolyLinesOnSurface = value
      End Set
    End Property

    Private _CADSettingsView As CadAccessSettingsViewModel
    Public Property CADSettingsView As CadAccessSettingsViewModel
      Get
        Return _CADSettingsView
      End Get
      Set(ByVal value As CadAccessSettingsViewModel)
        _CADSettingsView = value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal _CadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface, ByVal _CADSettingsView As CadAccessSettingsViewModel, ByVal _Cmd As PCDLRN.Command)
      Try
        ' If anything here throws, the message box is shown and the object stays half built, with
        ' later collections left as Nothing.
        Me.CadPolyLinesOnSurface = _CadPolyLinesOnSurface
        Me.CADSettingsView = _CADSettingsView
        Me.Cmd = _Cmd
        UID = New ClsUID(Cmd)
        Dim _List As List(Of CadPolyLineOnSurfaceView) = New List(Of CadPolyLineOnSurfaceView)
        Dim _NumberOfPoints As Integer = CadPolyLinesOnSurface.Count
        ' Each polyline gets its 1-based position as its index, so the first slice view gets 1,
        ' not 0.
        For i As Integer = 1 To _NumberOfPoints
          Dim _CadPolyLineOnSurface As PCDLRN.CadPolyLineOnSurface = CadPolyLinesOnSurface.Item(i)
          _List.Add(New CadPolyLineOnSurfaceView(_CadPolyLineOnSurface, Cmd, i))
        Next
        CadPolyLinesOnSurfaceObservableCollection = New ObservableCollection(Of CadPolyLineOnSurfaceView)(_List)
        ' WPF gives a ListCollectionView as the default view of an ObservableCollection; any sort
        ' or filter set on this view decides which slices are written and in what order, because
        ' the write loop walks the view, not the collection.
        CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPolyLinesOnSurfaceObservableCollection), ListCollectionView)
        WrittenCommandsList = New List(Of ClsUID)
        WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
        ' Delete checks this view's Count, so an empty collection makes the delete command do
        ' nothing.
        WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

      Catch ex As Exception
        Windows.MessageBox.Show(ex.Message, "CadPolyLinesOnSurfaceView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

#Region "UICommands"

    Private _Command_WriteCadPoints As RelayCommand.RelayCommand
    Public ReadOnly Property Command_WriteCadPoints As RelayCommand.RelayCommand
      Get
        If _Command_WriteCadPoints Is Nothing Then
          ' CanExecute always returns True; a second click during a running write is stopped by
          ' the IsBusy check in Eval_Command_WriteCadPoints instead.
          _Command_WriteCadPoints = New RelayCommand.RelayCommand(AddressOf Me.Eval_Command_WriteCadPoints, Function() True)
        End If
        Return _Command_WriteCadPoints
      End Get
    End Property

    Private _Command_DeleteCommands As RelayCommand.RelayCommand
    Public ReadOnly Property Command_DeleteCommands As RelayCommand.RelayCommand
      Get
        If _Command_DeleteCommands Is Nothing Then
          ' CanExecute always returns True; the empty and missing-start cases are handled inside
          ' Eval_Command_DeleteCommands.
          _Command_DeleteCommands = New RelayCommand.RelayCommand(AddressOf Me.Eval_Command_DeleteCommands, Function() True)
        End If
        Return _Command_DeleteCommands
      End Get
    End Property

#Region "Eval Methods UICommands"
    Private Sub bwAsync_DoWork_SchreibeCADPunkte(ByVal sender As Object, ByVal e As DoWorkEventArgs)
      ' Keeps the first visibility so it can be restored both on success and in the Catch, even
      ' when an exception occurs before the write loop.
      Dim AppVisible As Boolean = False
      Try
        AppVisible = Cmd.Application.Visible
        If AppVisible = True Then
          Cmd.Application.Visible = False
        End If
        WrittenCommandsList = New List(Of ClsUID)
        ' One status object is reused for every progress report; the ProgressChanged handler puts
        ' the percentage into its Value before it is sent.
        Dim statusBarInfo As New ClsStatusBarInfo
        statusBarInfo.Message = "Writing CAD Points ..."
        statusBarInfo.IsIndeterminate = False
        statusBarInfo.PGBMaximum = 100
        statusBarInfo.Visibility = Visibility.Visible

        Dim myCmds As PCDLRN.Commands = Cmd.Parent
        Dim ostartPoint As PCDLRN.Command
        Dim _StepCounter As Integer
        Dim _NumberOfPoints As Integer
        For Each _Slice As CadPolyLineOnSurfaceView In CadPolyLinesOnSurfaceListCollectionView
          ' Each slice counts two steps, for the vector point and the line point, plus one per CAD
          ' point; slices with 3 and 5 points give (3+2)+(5+2)=12 steps.
          _NumberOfPoints += (_Slice.CadPointCount + 2)
        Next

        For Each _Slice As CadPolyLineOnSurfaceView In CadPolyLinesOnSurfaceListCollectionView
          ' Nothing entries in the view are skipped; they still count in the total only if they
          ' were counted above, so progress may stay under 100.
          If _Slice IsNot Nothing Then
            'at first set the insertion point after the start command
            ostartPoint = myCmds.FindByUniqueID(UID.Hi, UID.Lo)
            ' Each slice starts again from the start command found by UID, not from the last
            ' command written for the previous slice.
            myCmds.InsertionPointAfter(ostartPoint)

            _StepCounter += 1
            ' With 12 steps, the first step reports CInt(1/12*100)=CInt(8.33)=8 percent; CInt
            ' rounds half to even, so 62.5 becomes 62.
            Dim i_percentualProgress As Integer = (CInt(_StepCounter / _NumberOfPoints * 100))
            i_AsyncWorker.ReportProgress(i_percentualProgress, statusBarInfo)
            '------------------------------------------------------------------------------------------------------------------------------

            Dim cmdFree As PCDLRN.Command

            'create the orientation point as free vector point command
            cmdFree = myCmds.Add(PCDLRN.OBTYPE.OT_FREEVPOINT, True)

            'store the created written commad into the CommandCad list
            WrittenCommandsList.Add(New ClsUID(cmdFree))

            _StepCounter += 1
            i_percentualProgress = (CInt(_StepCounter / _NumberOfPoints * 100))
            i_AsyncWorker.ReportProgress(i_percentualProgress, statusBarInfo)
            '------------------------------------------------------------------------------------------------------------------------------

            'then create the line point command of the slice
            cmdFree = myCmds.Add(PCDLRN.OBTYPE.OT_FREELPOINT, True)

            'store the created written commad and thus the line point command into the CommandCad list
            WrittenCommandsList.Add(New ClsUID(cmdFree))

            'Set the slice ID into the created command
            cmdFree.Prev()
            ' The line point takes the slice name as its ID, so the written block can be matched
            ' to its slice.
            cmdFree.ID = _Slice.Name

            'insert the following commands after the inserted line point command
            myCmds.InsertionPointAfter(cmdFree)

            'add all CAD points of the slice as vector point commands
            For Each _CADPointView As CADPointView In _Slice.CadPointsListCollectionView
              If _CADPointView IsNot Nothing Then

                _StepCounter += 1
                i_percentualProgress = (CInt(_StepCounter / _NumberOfPoints * 100))
                i_AsyncWorker.ReportProgress(i_percentualProgress, statusBarInfo)
                ' The command just written goes back in as the reference for the next point, so
                ' each point follows the previous one, starting after the line point.
                cmdFree = Write.AddAVectorPointtoThePP(_CADPointView.Name, _CADPointView.X, _CADPointView.Y, _CADPointView.Z,
                                                            _CADPointView.I, _CADPointView.J, _CADPointView.K, cmdFree)
                ' Every created command is recorded at once, so a run that fails part way still
                ' leaves a UID for each command already made.
                WrittenCommandsList.Add(New ClsUID(cmdFree))
              End If
            Next
          End If
        Next

        If AppVisible = True Then
          Cmd.Application.Visible = True
        End If
        statusBarInfo.Message = "Ready"
        statusBarInfo.IsIndeterminate = False
        statusBarInfo.PGBMaximum = 100
        statusBarInfo.Visibility = Visibility.Hidden
        ' The last report with 0 percent and Hidden visibility clears the status bar; it is
        ' skipped when an exception leaves the loop.
        i_AsyncWorker.ReportProgress(0, statusBarInfo)

      Catch ex As Exception
        If AppVisible = True Then Cmd.Application.Visible = True
        ' Rethrowing after restoring visibility lets the BackgroundWorker pass the exception to
        ' the completion handler in e.Error.
        Throw
      End Try
    End Sub

    Private Sub bwAsync_RunWorkerCompleted_SchreibeCADPunkte(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
      Try
        ' Delete works from this collection, so it gets the UIDs written by this run, also by a
        ' run that failed part way.
        If WrittenCommandsList IsNot Nothing Then
          For Each _WrittenUID As ClsUID In WrittenCommandsList
            WrittenCommandsObservableCollection.Add(_WrittenUID)
          Next
        End If
        ' DoWork passes its exceptions on, so a failure there arrives here in e.Error.
        If e.Error IsNot Nothing Then
          Dim statusBarInfo As New ClsStatusBarInfo
          statusBarInfo.Message = "Ready"
          statusBarInfo.IsIndeterminate = False
          statusBarInfo.PGBMaximum = 100
          statusBarInfo.Value = 0
          statusBarInfo.Visibility = Visibility.Hidden
          ' On failure the final hiding report from DoWork never ran, so the status bar is reset
          ' here before the error is shown.
          WeakReferenceMessenger.Default.Send(New BasisKlassen.Messages.UpdateStatusBarMessage(statusBarInfo))
          Windows.MessageBox.Show(e.Error.Message)
        ElseIf e.Cancelled = True Then
          'wurde abgebrochen
          i_AsyncWorker = Nothing
        Else
          'erfolgreich.
          i_AsyncWorker = Nothing
        End If
      Catch ex As Exception
        Windows.MessageBox.Show(ex.Message, "bwAsync_RunWorkerCompleted_CADPunkte", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
    End Sub

    Private Sub bwAsync_ProgressChanged_SchreibeCADPunkte(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
      Try
        ' UserState is the shared ClsStatusBarInfo from DoWork; anything else gives Nothing here
        ' and the report is dropped.
        Dim statusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)
        If statusBarInfo IsNot Nothing Then
          statusBarInfo.PGBMaximum = 100
          ' ProgressChanged runs on the thread that started the worker, so the message is sent
          ' from the UI side and not from DoWork.
          statusBarInfo.Value = e.ProgressPercentage
          Dim msg As BasisKlassen.Messages.UpdateStatusBarMessage = New BasisKlassen.Messages.UpdateStatusBarMessage(statusBarInfo)
          WeakReferenceMessenger.Default.Send(msg)
        End If
      Catch ex As Exception
        Windows.MessageBox.Show(ex.Message, "bwAsync_ProgressChanged_CADPunkte", MessageBoxButton.OK, MessageBoxImage.Error)
      End Try
    End Sub

    Private Sub Eval_Command_WriteCadPoints()
      Try
        ' A run already in progress makes the command do nothing, so two runs never write into the
        ' same list at once.
        If i_AsyncWorker IsNot Nothing AndAlso i_AsyncWorker.IsBusy Then
          Exit Sub
        End If
        i_AsyncWorker = New BackgroundWorker
        AddHandler i_AsyncWorker.ProgressChanged, AddressOf bwAsync_ProgressChanged_SchreibeCADPunkte
        AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted_SchreibeCADPunkte
        ' Handlers are attached before RunWorkerAsync, and WorkerReportsProgress must be True or
        ' ReportProgress in DoWork throws.
        AddHandler i_AsyncWorker.DoWork, AddressOf bwAsync_DoWork_SchreibeCADPunkte
        i_AsyncWorker.WorkerReportsProgress = True

        If i_AsyncWorker.IsBusy = True Then
          i_AsyncWorker.CancelAsync()
        Else
          i_AsyncWorker.RunWorkerAsync()
        End If
      Catch ex As Exception
        Windows.MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Command_WriteCadPoints()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    Private Sub Eval_Command_DeleteCommands()
      Try
        If WrittenCommandsListCollectionView Is Nothing OrElse WrittenCommandsListCollectionView.Count = 0 Then
          Exit Sub
        End If
        ' Without the start command the command collection cannot be reached, so nothing is
        ' removed and the recorded UIDs are kept.
        If Cmd Is Nothing OrElse UID Is Nothing Then
          Exit Sub
        End If

        Dim myCmds As PCDLRN.Commands = Cmd.Parent
        Dim ostartPoint As PCDLRN.Command = myCmds.FindByUniqueID(UID.Hi, UID.Lo)
        ' The insertion point is put back after the start command before removing, as the write
        ' path does before adding.
        myCmds.InsertionPointAfter(ostartPoint)

        Dim _Command As PCDLRN.Command = Nothing
        For Each _UID As ClsUID In WrittenCommandsObservableCollection
          If _UID IsNot Nothing Then
            _Command = myCmds.FindByUniqueID(_UID.Hi, _UID.Lo)
            ' UIDs whose command can no longer be found are skipped, so commands already removed
            ' elsewhere do not stop the loop.
            If _Command IsNot Nothing Then _Command.Remove()
          End If
        Next
        ' Cleared only after the loop, so an exception while removing leaves every UID in place,
        ' including those of commands already removed; a later delete skips those that are no
        ' longer found.
        WrittenCommandsObservableCollection.Clear()
      Catch ex As Exception
        Windows.MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Command_DeleteCommands()", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

#End Region

#End Region

#Region "INotifyPropertyChanged - Interface"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with the given name; callers pass the property name as a literal
    ''' string.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region
  End Class


  ''' <summary>
  ''' Parent class for:
  ''' Slice
  ''' </summary>
  Public Class CadSliceView
    Inherits VectorPointView

#Region "Properties"

    ''' <summary>
    ''' R1 run out of a slice
    ''' </summary>
    Protected _R1 As RunoutView
    ''' <summary>
    ''' First run-out of the slice; the setter raises PropertyChanged so bound views refresh.
    ''' </summary>
    Public Property R1 As RunoutView
      Get
        Return _R1
      End Get
      Set(ByVal value As RunoutView)
        _R1 = value
        OnPropertyChanged("R1")
      End Set
    End Property

    ''' <summary>
    ''' R2 run out of a slice
    ''' </summary>
    Protected _R2 As RunoutView
    ''' <summary>
    ''' Second run-out of the slice, with the same change notification as R1.
    ''' </summary>
    Public Property R2 As RunoutView
      Get
        Return _R2
      End Get
      Set(ByVal value As RunoutView)
        _R2 = value
        OnPropertyChanged("R2")
      End Set
    End Property

    ''' <summary>
    ''' derived Plane view of the Slice
    ''' </summary>
    Protected _SliceCADPlaneView As PlaneView
    ''' <summary>
    ''' Set by the parameter constructor from the slice's own point and direction; the parameterless
    ''' constructor leaves it Nothing.
    ''' </summary>
    Public Property SliceCADPlaneView As PlaneView
      Get
        Return _SliceCADPlaneView
      End Get
      Set(ByVal value As PlaneView)
        _SliceCADPlaneView = value
        OnPropertyChanged("SliceCADPlaneView")
      End Set
    End Property

    ''' <summary>
    ''' Starts as UNKNOWN until a status is assigned through the property.
    ''' </summary>
    Protected _Status As Enumerations.ENUM_POINTSTATUS = Enumerations.ENUM_POINTSTATUS.UNKNOWN
    Public Property Status As Enumerations.ENUM_POINTSTATUS
      Get
        Return _Status
      End Get
      Set(ByVal value As Enumerations.ENUM_POINTSTATUS)
        _Status = value
        OnPropertyChanged("Status")
      End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
      ' Leaves the run-outs, plane view and command unset; callers must fill them through the
      ' properties.
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor with	parameters
    ''' </summary>
    ''' <param name="_cmd">CAD - Command</param>
    ''' <param name="ID">ID of the Slice</param>
    ''' <param name="dX">X position</param>
    ''' <param name="dY">Y position</param>
    ''' <param name="dZ">Z position</param>
    ''' <param name="dI">I coordinate of the direction vector</param>
    ''' <param name="dJ">J coordinate of the direction vector</param>
    ''' <param name="dK">K coordinate of the direction vector</param>
    Public Sub New(ByVal ID As String, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dI As Double, ByVal dJ As Double, ByVal dK As Double, ByRef _cmd As PCDLRN.Command)
      Try
        ' Sets the inherited fields directly, not through their property setters.
        _Name = ID
        _X = dX
        _Y = dY
        _Z = dZ
        _I = dI
        _J = dJ
        _K = dK
        ' The UID is taken from the given command before it is stored in Cmd; _cmd is passed ByRef
        ' but never reassigned here.
        UID = New ClsUID(_cmd)
        Me.Cmd = _cmd
        ' Built after the fields are set, so the plane gets the slice's name, position and IJK
        ' direction through the inherited properties.
        _SliceCADPlaneView = New PlaneView(Name, X, Y, Z, I, J, K)

      Catch ex As Exception
        ' A failure here leaves the slice partly set, for example with no plane view, and only
        ' shows a warning.
        Windows.MessageBox.Show(ex.Message, "VectorPointView - Sub New(2)", MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

#End Region

  End Class

End Namespace
