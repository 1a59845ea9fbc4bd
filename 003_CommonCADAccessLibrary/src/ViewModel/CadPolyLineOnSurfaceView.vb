' Builds in-memory point views from a polyline of surface points, writes them as vector point
' commands into a part program after an anchor command, and tracks the written commands so they
' can be deleted again. The constructor starts point creation on a worker thread. The write
' command cancels that work if it is still running, recreates the points when none exist, then
' writes them on another worker thread while the host application is hidden. Both workers report
' progress through a Progress object that forwards to the status bar through the default weak
' reference messenger. UIDs of written commands accumulate in an observable collection, which the
' delete command walks to remove those commands before clearing it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports PCDLRN

Namespace ViewModel
Public Class CadPolyLineOnSurfaceView
		Implements INotifyPropertyChanged

#Region "Basic Properties"

		''' <summary>
		''' Shared by the constructor's point creation and every write; each write cancels the
		''' current source and replaces it, so only the latest operation keeps a live token.
		''' </summary>
		Private _cts As CancellationTokenSource

		''' <summary>
		''' Throttles status bar updates. Environment.TickCount wraps after 24.9 days of uptime; across
		''' the wrap the difference is negative and the updates pause for the rest of that run.
		''' </summary>
		Private Const ProgressReportIntervalMs As Long = 100
		Public Property Cmd As Command
		Public Property CAD As CadModel

		''' <summary>
		''' UID of the anchor command Cmd, taken once in the constructor; write and delete look the
		''' anchor up again through it rather than using Cmd directly.
		''' </summary>
		Public Property UID As ClsUID
		Public Property Name As String
		Public Property IndexInCadPolyLinesList As Integer
		Public Property WrittenCommandsObservableCollection As ObservableCollection(Of ClsUID)
		''' <summary>
		''' Only seeds the observable collection; the collection constructor copies its items, so
		''' later additions to the collection do not appear in this list.
		''' </summary>
		Public Property WrittenCommandsList As List(Of ClsUID)
		Protected _WrittenCommandsListCollectionView As ListCollectionView
		Public Property WrittenCommandsListCollectionView As ListCollectionView
			Get
				Return _WrittenCommandsListCollectionView
			End Get
			Set(value As ListCollectionView)
				_WrittenCommandsListCollectionView = value
				OnPropertyChanged(NameOf(WrittenCommandsListCollectionView))
			End Set
		End Property
		Public Property CadPointsObservableCollection As ObservableCollection(Of CADPointView)
		Protected _CadPointsListCollectionView As ListCollectionView
		Public Property CadPointsListCollectionView As ListCollectionView
			Get
				Return _CadPointsListCollectionView
			End Get
			Set(value As ListCollectionView)
				_CadPointsListCollectionView = value
				OnPropertyChanged(NameOf(CadPointsListCollectionView))
			End Set
		End Property
		Protected _CadPointCount As Integer
		Public Property CadPointCount As Integer
			Get
				Return _CadPointCount
			End Get
			Set(value As Integer)
				_CadPointCount = value
				OnPropertyChanged(NameOf(CadPointCount))
			End Set
		End Property
		Public Property CadPolyLineOnSurface As CadPolyLineOnSurface
		Private _Command_DeleteCommands As RelayCommand.RelayCommand
		Public ReadOnly Property Command_DeleteCommands As RelayCommand.RelayCommand
			Get
				If _Command_DeleteCommands Is Nothing Then
					' Moves the insertion point to the anchor, then removes each recorded command
					' that can still be found by UID, skipping null entries and UIDs with no
					' matching command. The collection is cleared only after the whole loop
					' succeeds, so an exception partway leaves all UIDs recorded, including those
					' already removed.
					_Command_DeleteCommands = New RelayCommand.RelayCommand(Sub(a)
																				Try
																					' The emptiness check uses the view, but the loop
																					' walks the underlying observable collection.
																					If WrittenCommandsListCollectionView Is Nothing OrElse WrittenCommandsListCollectionView.Count = 0 Then
																						Return
																					End If

																					' Ensure command and UID are valid before modification
																					If Cmd Is Nothing OrElse UID Is Nothing Then
																						Return
																					End If

																					Dim parent As Commands = Cmd.Parent
																					Dim Cmd1 As Command = parent.FindByUniqueID(UID.Hi, UID.Lo)
																					parent.InsertionPointAfter(Cmd1)

																					Dim cmdToRemove As Command = Nothing
																					For Each itm As ClsUID In WrittenCommandsObservableCollection
																						If itm Is Nothing Then
																							Continue For
																						End If
																						cmdToRemove = parent.FindByUniqueID(itm.Hi, itm.Lo)
																						If cmdToRemove Is Nothing Then
																							Continue For
																						End If
																						cmdToRemove.Remove()
																					Next

																					WrittenCommandsObservableCollection.Clear()
																				Catch ex As Exception
																					MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Command_DeleteCommands()", MessageBoxButton.OK, MessageBoxImage.Warning)
																				End Try
																			End Sub,
														Function() True)
				End If
				Return _Command_DeleteCommands
			End Get
		End Property

#End Region

#Region "Performance Parameters"

		''' <summary>
		''' Ignores a null info; otherwise any recipient registered for UpdateStatusBarMessage on
		''' the default messenger receives it.
		''' </summary>
		Private Sub ReportProgress(statusBarInfo As ClsStatusBarInfo)
			If statusBarInfo Is Nothing Then Return
			Dim message As New BasisKlassen.Messages.UpdateStatusBarMessage(statusBarInfo)
			WeakReferenceMessenger.Default.Send(message)
		End Sub

#End Region

#Region "Functions"


#Region "CAD Polyline (mit Punkten) zum Modell hinzufügen"
		Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
		Protected Overridable Sub OnPropertyChanged(propertyName As String)
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End Sub
		Private Async Function SchreibeCADPunkteAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
			Try

				' A missing view or an empty point set writes nothing and adds no UIDs.
				If CadPointsListCollectionView Is Nothing OrElse CadPointsListCollectionView.Count = 0 Then
					Return
				End If
				If Cmd Is Nothing OrElse UID Is Nothing Then
					Return
				End If
				' Snapshot of the view taken on the calling thread, so the worker does not
				' enumerate the bound view while it writes.
				Dim ListOfCADPointView As New List(Of CADPointView)
				For Each obj As Object In CadPointsListCollectionView
					Dim itm As CADPointView = TryCast(obj, CADPointView)
					If itm IsNot Nothing Then
						ListOfCADPointView.Add(itm)
					End If
				Next
				' Write the CAD points to the part program.
				'----------------------------------------------

				Dim listOfAddedItems As New List(Of ClsUID)
				' Created before Task.Run, so Report calls from the worker are marshalled to the
				' context captured here, which is the UI thread when the command starts the write.
				Dim progress As New Progress(Of ClsStatusBarInfo)(AddressOf Me.ReportProgress)
				' The UIDs are collected on the worker thread and published only after the Await.
				' On cancellation or error, the UIDs of the commands written so far are still
				' appended to WrittenCommandsObservableCollection.
				Try
				Await Task.Run(
						Sub()
							' The application's visibility is restored in the Finally below, so
							' cancellation or an error while writing does not leave it hidden.
							Dim wasVisible As Boolean = Cmd.Application.Visible
							If wasVisible = True Then
								Cmd.Application.Visible = False
							End If
							Try
							Dim parent As Commands = Cmd.Parent
							Dim cmd1 As Command = parent.FindByUniqueID(UID.Hi, UID.Lo)
							parent.InsertionPointAfter(cmd1)
							' The two setup commands are recorded first so that a later delete
							' removes them along with the points.
							cmd1 = parent.Add(OBTYPE.e_BeginCP, True)
							listOfAddedItems.Add(New ClsUID(cmd1))
							cmd1 = parent.Add(OBTYPE.e_Station, True)
							listOfAddedItems.Add(New ClsUID(cmd1))
							cmd1.Prev()
							cmd1.ID = Name
							' Later points are inserted after cmd1, so each new point is placed
							' after the one before it.
							parent.InsertionPointAfter(cmd1)

							' Starting from the current tick means the first report arrives only
							' after 100 ms; a short write shows no percentage, only the final
							' Ready.
							Dim lastReportTime As Long = Environment.TickCount
							For cadPointIndex = 0 To ListOfCADPointView.Count - 1
								cancellationToken.ThrowIfCancellationRequested()
								Dim cadPoint = ListOfCADPointView(cadPointIndex)
								Dim currentTimeMs As Long = Environment.TickCount
								If (currentTimeMs - lastReportTime) >= ProgressReportIntervalMs Then
									DirectCast(progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo() With {.Message = $"Writing CAD Points ...", .IsIndeterminate = False,
									 .PGBMaximum = 100, .Value = CInt((cadPointIndex + 1) / ListOfCADPointView.Count * 100), .Visibility = Windows.Visibility.Visible})
									lastReportTime = currentTimeMs
								End If

								' The returned command becomes the anchor for the next point, so
								' the points end up in list order.
								cmd1 = Write.AddAVectorPointtoThePP(cadPoint.Name, cadPoint.X, cadPoint.Y, cadPoint.Z, cadPoint.I, cadPoint.J, cadPoint.K, cmd1)
								listOfAddedItems.Add(New ClsUID(cmd1))

							Next
							Finally
							If wasVisible = True Then
								Cmd.Application.Visible = True
							End If
							End Try
							' Reached only when every point was written; cancellation or an error
							' skips this reset and leaves the last reported progress in place.
							DirectCast(progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo() With {.Message = "Ready", .IsIndeterminate = False, .PGBMaximum = 100, .Visibility = Windows.Visibility.Hidden, .Value = 0})

						End Sub, cancellationToken)
				Finally
					' The new UIDs are appended to the existing collection, so bindings update
					' through the collection and earlier UIDs are kept.
					For Each addedUID As ClsUID In listOfAddedItems
						WrittenCommandsObservableCollection.Add(addedUID)
					Next
				End Try

			Catch ex As OperationCanceledException

			Catch ex As Exception
				MessageBox.Show(ex.Message, "SchreibeCADPunkteAsync", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Function
		Private Async Function ErstelleCADPunkteAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
			Try
				' Get the number of CAD Points once before creating the CAD point views.
				'---------------------------------------------------------
				Dim cadPointsCount As Integer = CadPolyLineOnSurface.CadPoints.Count
				' Set before the worker starts, so the count is visible even if creation is later
				' cancelled.
				CadPointCount = cadPointsCount
				Dim progress As New Progress(Of ClsStatusBarInfo)(AddressOf Me.ReportProgress)
				Dim ListOfCADPointView As List(Of CADPointView)
				ListOfCADPointView = Await Task.Run(
						Function()
							Dim result As New List(Of CADPointView)
							Dim lastReportTime As Long = Environment.TickCount
							' The loop runs from Item(1) through Item(count), treating the point
							' collection as 1-based.
							For cadPointIndex As Integer = 1 To cadPointsCount
								cancellationToken.ThrowIfCancellationRequested()
								Dim currentTimeMs As Long = Environment.TickCount
								If (currentTimeMs - lastReportTime) >= ProgressReportIntervalMs Then
									DirectCast(progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo() With {.Message = "Creating CAD Points ...", .IsIndeterminate = False,
									 .PGBMaximum = 100, .Value = CInt(cadPointIndex / cadPointsCount * 100), .Visibility = Windows.Visibility.Visible})
									lastReportTime = currentTimeMs
								End If
								Dim cadPoint As CadPointOnSurface = CadPolyLineOnSurface.CadPoints.Item(cadPointIndex)
								' For example, polyline index 2 and point 5 give the name
								' "PL2_PNT5".
								Dim pointName As String = "PL" & IndexInCadPolyLinesList & "_PNT" & cadPointIndex
								result.Add(New CADPointView(pointName, cadPoint.X, cadPoint.Y, cadPoint.Z, cadPoint.I, cadPoint.J, cadPoint.K, Cmd))
							Next
							Return result
						End Function, cancellationToken)
				' Runs on the continuation after the Await, so the bound collection and its view
				' are created on the calling context. On cancellation or error neither is
				' assigned, and the view stays Nothing.
				CadPointsObservableCollection = New ObservableCollection(Of CADPointView)(ListOfCADPointView)
				' The default view of an IList source is a ListCollectionView; TryCast yields
				' Nothing if another view type is returned.
				CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointsObservableCollection), ListCollectionView)
				DirectCast(progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo() With {.Message = "Ready", .IsIndeterminate = False, .PGBMaximum = 100, .Visibility = Windows.Visibility.Hidden, .Value = 0})

			Catch ex As OperationCanceledException

			Catch ex As Exception
				MessageBox.Show(ex.Message, "ErstelleCADPunkteAsync", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try

		End Function
		Private _Command_WriteCadPoints As RelayCommand.AsyncRelayCommand
		Public ReadOnly Property Command_WriteCadPoints As RelayCommand.AsyncRelayCommand
			Get
				If _Command_WriteCadPoints Is Nothing Then
					_Command_WriteCadPoints = New RelayCommand.AsyncRelayCommand(Async Function() As Task
																					 Try
																						 ' Starting a write cancels whatever uses the current
																						 ' token. That includes point creation started by the
																						 ' constructor, in which case the points are created
																						 ' again before the write if none exist yet.
																						 _cts?.Cancel() ' Cancel previous task if running
																						 _cts = New CancellationTokenSource()
																						 If CadPointsListCollectionView Is Nothing Then Await ErstelleCADPunkteAsync(_cts.Token)
																						 ' Writing goes ahead even when creation was
																						 ' cancelled or failed, because the write returns at
																						 ' once if the view is still Nothing.
																						 Await SchreibeCADPunkteAsync(_cts.Token)

																					 Catch ex As Exception
																						 MessageBox.Show(ex.Message, "CadPolyLineOnSurfaceView - Command_WriteCadPoints()", MessageBoxButton.OK, MessageBoxImage.Warning)
																					 End Try
																				 End Function,
														Function() True)
				End If
				Return _Command_WriteCadPoints
			End Get
		End Property
#End Region

#Region "CAD Line / Polyline erzeugen und die CAD Punkte schreiben"
#Region "Konstruktor"

		''' <summary>
		''' Cmd and UID are assigned before point creation starts because the point views receive
		''' Cmd. Creation is not awaited: it returns at its first Await, the constructor carries on,
		''' and its own Catch handles any failure.
		''' </summary>
		Public Sub New(_CadPolyLineOnSurface As CadPolyLineOnSurface, _Cmd As Command, _IndexInCadPolyLinesList As Integer)
			Try
				Me.CadPolyLineOnSurface = _CadPolyLineOnSurface
				Me.IndexInCadPolyLinesList = _IndexInCadPolyLinesList

				Me.Cmd = _Cmd
				UID = New ClsUID(Me.Cmd)
				' For example, list index 3 gives "CadPolyline__3", which the write assigns as the
				' ID of one of its setup commands.
				Name = "CadPolyline__" & IndexInCadPolyLinesList


				' Create CAD Points in memory first
				_cts = New CancellationTokenSource()
				ErstelleCADPunkteAsync(_cts.Token)


				WrittenCommandsList = New List(Of ClsUID)
				WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
				' Exposed through the property setter so bindings are notified; the delete command
				' reads its Count to decide whether anything is to be removed.
				WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)
			Catch ex As Exception
				MessageBox.Show(ex.Message, "CadPolyLineOnSurfaceView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

#End Region
#End Region

#End Region

	End Class

End Namespace
