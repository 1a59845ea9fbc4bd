' Exposes a set of lazily created relay commands that a WPF view binds to, together with the
' fields they share. Each command property builds its RelayCommand on first access and caches it
' in a backing field, pairing an execute action with a can-execute check. The polyline-on-surface
' commands reset the bound list, write its polylines as nested groups into the PCDLRN part
' program, or delete that group, working on state held elsewhere in the class. Handlers set the
' wait cursor while working and restore the arrow on success or failure, reporting exceptions in a
' warning message box instead of letting them propagate.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.PCDWrapper
Imports Common.Localization.CSVConverterView.ViewModel

Namespace ViewModel

	''' <summary>
	''' This Part of CadAccessViewModel handles the PCD-Writing
	''' </summary>
	Partial Public Class CadAccessViewModel
		Implements INotifyPropertyChanged

#Region "Properties"

#Region "Commands"

		Private _Command_ShowSettings As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_ShowSettings() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				' Built only on the first get; later reads return the same instance, so every
				' binding shares one command object and one can-execute delegate.
				If _Command_ShowSettings Is Nothing Then
					_Command_ShowSettings =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub()
								ShowSettings()
							End Sub,
							Function()
								Return CanShowSettings()
							End Function)
				End If
				Return _Command_ShowSettings
			End Get
		End Property

		Private _Command_ReadFeature As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_ReadFeature() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_ReadFeature Is Nothing Then
					_Command_ReadFeature =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub()
								ReadFeature()
							End Sub,
							Function()
								Return CanReadPCDFeature() ' BEWARE! When this results always in True, you end in an endless loop...
							End Function)
				End If
				Return _Command_ReadFeature
			End Get
		End Property

		Private _Command_ReadESFFeatureFromBackgroundWorker As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_ReadESFFeatureFromBackgroundWorker() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_ReadESFFeatureFromBackgroundWorker Is Nothing Then
					_Command_ReadESFFeatureFromBackgroundWorker =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub(obj)

								Try
									' The command parameter is cast with TryCast, so a parameter
									' that is not a CadAccessViewModel arrives as Nothing rather
									' than throwing here.
									MatchESFWithCAD_FromBackgroundWorker(TryCast(obj, CadAccessViewModel), False)
								Catch ex As Exception
									' Any exception from the run is shown as a warning and
									' swallowed, so it never reaches the WPF command
									' infrastructure.
									MessageBox.Show(ex.Message, $"CADAccessViewModel - Command_ReadESFFeatureFromBackgroundWorker()", MessageBoxButton.OK, MessageBoxImage.Warning)
								End Try

							End Sub,
							Function()
								' The can-execute check always returns True, so a bound control
								' for this command is never disabled by it.
								Return True
							End Function)
				End If
				Return _Command_ReadESFFeatureFromBackgroundWorker
			End Get
		End Property
		Private _Command_ReadESFFeature As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_ReadESFFeature() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_ReadESFFeature Is Nothing Then
					' Method references replace lambdas here, so ReadESFFeature and
					' CanAbgleichPCDFeature must match the delegate signatures the RelayCommand
					' constructor accepts.
					_Command_ReadESFFeature =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							AddressOf ReadESFFeature,
							AddressOf CanAbgleichPCDFeature
							)
				End If
				Return _Command_ReadESFFeature
			End Get
		End Property

		Private _Command_ResetCadPolyLinesOnSurfaceListCollectionView As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_ResetCadPolyLinesOnSurfaceListCollectionView() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_ResetCadPolyLinesOnSurfaceListCollectionView Is Nothing Then
					_Command_ResetCadPolyLinesOnSurfaceListCollectionView =
					New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub(obj)
								' Used only as the message box caption if the reset fails.
								Dim methodName As String = $"{ConstClassName}.{NameOf(Command_ResetCadPolyLinesOnSurfaceListCollectionView)}"
								Try
									SwitchCursor(Cursors.Wait)
									' Resetting swaps in a view over a brand-new empty collection
									' instead of clearing the old one, so the previous items stay
									' in their old collection and are simply no longer shown.
									Dim CadPolyLinesOnSurface As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)
									CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPolyLinesOnSurface), ListCollectionView)
									SwitchCursor(Cursors.Arrow)
								Catch exc As Exception
									SwitchCursor(Cursors.Arrow)
									MessageBox.Show(exc.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
								End Try

							End Sub,
							Function()
								Return True
							End Function)
				End If
				Return _Command_ResetCadPolyLinesOnSurfaceListCollectionView
			End Get
		End Property

		Private _Command_WriteCadPolyLinesOnSurface As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_WriteCadPolyLinesOnSurface() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_WriteCadPolyLinesOnSurface Is Nothing Then
					_Command_WriteCadPolyLinesOnSurface =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
		Sub(obj)
			Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteCadPolyLinesOnSurface)}"
			Try
				SwitchCursor(Cursors.Wait)
				' The main group must exist before anything is written, and the cursor is placed
				' above its end-group command so every new command lands inside the group.
				AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()
				Dim LastCmd = WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt
				Dim WCmd = New ClsCommandWrapper(LastCmd, Nothing)
				' Schreibe alle ClsWrapperCADPolyLineOnSurface weg
				For Each ClsWrapperCADPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface In CadPolyLinesOnSurfaceListCollectionView
					Dim Uid = New ClsUID(LastCmd)
					Dim PolyLineOnSurfaceID As String = ClsWrapperCADPolyLineOnSurface.ID
					' The returned command replaces the anchor so the vector points that follow
					' are written inside the new subgroup.
					LastCmd = Uid.CreateAndWriteGroupToPCD(LastCmd, PolyLineOnSurfaceID)
					For Each WCadPoint In ClsWrapperCADPolyLineOnSurface.WCadPoints
						'Schreibe die Vektorpunkte weg
						WCadPoint.VP.SchreibeVektorpunkt(LastCmd, WCadPoint.ID)
					Next
					' Close Group
					LastCmd = Uid.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
				Next
				' Close Main Group
				WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()
				SwitchCursor(Cursors.Arrow)
			Catch exc As Exception
				' The arrow cursor is restored here as well because the exception skips the reset
				' in the try block; nothing here removes groups or points already written before
				' the failure.
				SwitchCursor(Cursors.Arrow)
				MessageBox.Show(exc.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub,
		Function()
			Return True
		End Function
	)
				End If
				Return _Command_WriteCadPolyLinesOnSurface
			End Get
		End Property

		Private _Command_PCDRemoveCadPolyLinesOnSurfaceGroup As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_PCDRemoveCadPolyLinesOnSurfaceGroup() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_PCDRemoveCadPolyLinesOnSurfaceGroup Is Nothing Then
					_Command_PCDRemoveCadPolyLinesOnSurfaceGroup =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub(obj)
								Dim methodName As String = $"{ConstClassName} - {NameOf(Command_PCDRemoveCadPolyLinesOnSurfaceGroup)}"
								Try
									SwitchCursor(Cursors.Wait)
									' The reference is cleared only after Delete returns; if
									' Delete throws, the catch runs and the reference is kept.
									uidGroupCADPolyLinesOnSurface.Group.Delete()
									uidGroupCADPolyLinesOnSurface = Nothing
									SwitchCursor(Cursors.Arrow)
								Catch exc As Exception
									SwitchCursor(Cursors.Arrow)
									MessageBox.Show(exc.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
								End Try
							End Sub,
							Function()
								' The remove command is enabled only while
								' IsGroupCadPolyLinesOnSurfacePresent returns True.
								Return IsGroupCadPolyLinesOnSurfacePresent()
							End Function)
				End If
				Return _Command_PCDRemoveCadPolyLinesOnSurfaceGroup
			End Get
		End Property

		Private _Command_CreateCADPolyLinesOnSurfaceGroup As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_CreateCADPolyLinesOnSurfaceGroup() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_CreateCADPolyLinesOnSurfaceGroup Is Nothing Then
					_Command_CreateCADPolyLinesOnSurfaceGroup =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub()
								CreateCadPolyLinesOnSurfaceGroup()
							End Sub,
							Function()
								Return CanCreateCadPolyLinesOnSurfaceGroup()
							End Function)
				End If
				Return _Command_CreateCADPolyLinesOnSurfaceGroup
			End Get
		End Property

		Private _Command_DeleteCADPolyLinesOnSurfaceGroup As Common.BasisKlassen.RelayCommand.RelayCommand
		Public ReadOnly Property Command_DeleteCADPolyLinesOnSurfaceGroup() As Common.BasisKlassen.RelayCommand.RelayCommand
			Get
				If _Command_DeleteCADPolyLinesOnSurfaceGroup Is Nothing Then
					_Command_DeleteCADPolyLinesOnSurfaceGroup =
						New Common.BasisKlassen.RelayCommand.RelayCommand(
							Sub()
								DeleteCadPolyLinesOnSurfaceGroup()
							End Sub,
							Function()
								Return CanDeleteCadPolyLinesOnSurfaceGroup()
							End Function)
				End If
				Return _Command_DeleteCADPolyLinesOnSurfaceGroup
			End Get
		End Property

#End Region

#Region "Properties without Beautifier"

#Region "IG-Test"

		''' <summary>
		''' NameOf keeps this in step with the class name and is used to build message box captions.
		''' </summary>
		Private Const ConstClassName As String = NameOf(CadAccessViewModel)
		''' <summary>
		''' Setting a cad-Filename to DWG-Files using an InsTest-Filename-Convention to the DWG-ComboBox
		''' <para>For Testing only. The ComboBox-Selection-Changed Event handles this. </para>
		''' </summary>
		Public IsIGTest As Boolean

#End Region

#End Region

#End Region

#Region "Variables"

		Private MyMainWindow As Window
		Private _GroupIDCadPolyLinesOnSurface As String
		''' <summary>
		''' Holds a PCDLRN command used as a group start within this class.
		''' </summary>
		Private CmdGroupStart As PCDLRN.Command
		Private _WCmds As ClsCommandsWrapper
		Private _WActivePP As ClsPPWrapper

#End Region

#Region "Properties"

		''' <summary>
		''' Use the View as a source for localizing
		''' </summary>
		Private _Localize As LocalizeCSV
		''' <summary>
		''' ReadOnly, so it can only be assigned in a constructor or initializer and then keeps
		''' pointing at the same commands collection.
		''' </summary>
		Private ReadOnly Cmds As PCDLRN.Commands

		''' <summary>
		''' Two separate presenters of the same type, one for D1 and one for D2, each held in its
		''' own field.
		''' </summary>
		Private _FilterByDistancePresenterD1 As ClsFilterByDistancePresenter
		Private _FilterByDistancePresenterD2 As ClsFilterByDistancePresenter
		''' <summary>
		''' ReadOnly, so the settings object itself cannot be replaced after construction, though
		''' its contents may still change.
		''' </summary>
		Private ReadOnly CadAccessSettings As ClsCADAccessSettings
		''' <summary>
		''' Die Settings-View
		''' </summary>
		''' <remarks>
		''' Guess, this is not for WPF, because it has a window.
		''' </remarks>
		Protected _CADSettingsView As CadAccessSettingsViewModel
#End Region

	End Class

End Namespace
