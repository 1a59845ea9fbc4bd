' Command handlers that link this view model to a PCDLRN part program and its CAD model. One group
' writes a block of contour point hit commands into the program and later removes them again. It
' finds them through the unique IDs kept in WrittenCommandsList, so a delete only affects commands
' written since the last delete. The other handlers share a fixed sequence: check PCDFeatureView,
' get the part program, store its CadModel in the shared Cad field and show the parameters in a
' modal box. They then call the CAD query and wrap its output in views for the UI to bind.
' Failures are caught in each handler and shown in a message box rather than rethrown.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.ComponentModel

Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Exports
Imports Common.CADAccessLibrary.ExtensionMethods
Imports Common.CADAccessLibrary.GeneralTools
Imports Common.CADAccessLibrary.Properties
Imports Common.CADAccessLibrary.ViewModel
Imports Common.PCDWrapper

Imports PCDLRN
Imports Common.Math.WAI
Imports Common.BasisKlassen.RelayCommand
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input


Namespace ViewModel

    Public Partial Class CadAccessPlungedHoleViewModel
        Implements INotifyPropertyChanged


        ''' <summary>
        ''' Writes a begin/end contour point hits pair directly after the current command, then
        ''' fills the pair with one vector point per CADPointView. Each inserted command is recorded
        ''' by unique ID so Command_DeleteCommandsExecute can find and remove it later.
        ''' </summary>
        Private Sub Command_WriteContourPointHitsExecute()
            Try

                ' Without CAD points or a part program the handler returns silently, writes
                ' nothing and leaves the recorded lists unchanged.
                If Me.CadPointsListCollectionView Is Nothing OrElse Me.CadPointsListCollectionView.Count = 0 Then
                    Return
                End If

                If Me.PP Is Nothing Then
                    Return
                End If

                Dim myCommands As Commands = Me.PP.Commands
                Dim currentCommand As Command = myCommands.CurrentCommand
                ' Moving the insertion point to the current command makes the new block follow the
                ' user's present position in the program rather than the end of the program.
                myCommands.InsertionPointAfter(currentCommand)

                currentCommand = myCommands.Add(OBTYPE.OB_BEGIN_CADCONTOURPOINT_HITS, True)
                ' Recording begins as soon as a command exists, so if a later step throws, the
                ' commands already added can still be deleted.
                Me.WrittenCommandsList.Add(New ClsUID(currentCommand))

                currentCommand = myCommands.Add(OBTYPE.OB_END_CADCONTOURPOINT_HITS, True)
                Me.WrittenCommandsList.Add(New ClsUID(currentCommand))

                ' Steps the Command object back from the end marker to the begin marker just
                ' added. The ID then goes on the begin marker, and the insertion point moves there
                ' so that every point lands between the two markers. For a contour point with ID
                ' "CP1" the block is named "CP1_HITS".
                currentCommand.Prev()
                currentCommand.ID = Me.VWContourPoint.ID & "_HITS"

                myCommands.InsertionPointAfter(currentCommand)

                For Each item As Object In Me.ContourPointsCollectionView

                    ' Items in the view that are not CADPointView are skipped without error.
                    Dim pointView As CADPointView = TryCast(item, CADPointView)
                    If pointView IsNot Nothing Then

                        ' CStr formats each coordinate with the current culture before it is
                        ' passed on. The returned command becomes the anchor for the next point,
                        ' so points keep the order of the collection view, including any sorting
                        ' or filtering applied to it.
                        currentCommand = Write.AddAVectorPointtoThePP(pointView.Name, CStr(pointView.X), CStr(pointView.Y), CStr(pointView.Z), CStr(pointView.I), CStr(pointView.J), CStr(pointView.K), currentCommand)
                        Me.WrittenCommandsList.Add(New ClsUID(currentCommand))

                    End If

                Next

                ' A new ObservableCollection is built from the whole list on every write. The
                ' bound view therefore shows everything written since the last delete, not just
                ' this run. The list and the collection are separate copies from here on.
                Me.WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(Me.WrittenCommandsList)
                Me.WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(Me.WrittenCommandsObservableCollection), ListCollectionView)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_WriteContourPointHits()", MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Removes every recorded command from the part program by looking it up through the two
        ''' halves of its unique ID. Entries whose command is no longer found are skipped, so
        ''' commands the user already removed by hand do not cause an error.
        ''' </summary>
        Private Sub Command_DeleteCommandsExecute()
            Try

                ' The collection view is only created by a write, so before the first write this
                ' handler does nothing.
                If Me.WrittenCommandsListCollectionView Is Nothing OrElse Me.WrittenCommandsListCollectionView.Count = 0 Then
                    Return
                End If

                If Me.PP Is Nothing Then
                    Return
                End If

                Dim myCommands As Commands = Me.PP.Commands
                Dim currentCommand As Command = Nothing

                ' The loop reads the observable collection, which holds the same entries as
                ' WrittenCommandsList after a write. Removing program commands does not change
                ' this collection, so enumeration is not disturbed.
                For Each uid As ClsUID In Me.WrittenCommandsObservableCollection
                    If uid Is Nothing Then
                        Continue For
                    End If

                    currentCommand = myCommands.FindByUniqueID(uid.Hi, uid.Lo)
                    If currentCommand IsNot Nothing Then myCommands.InsertionPointAfter(currentCommand)

                    If currentCommand IsNot Nothing Then currentCommand.Remove()
                Next

                ' Both must be cleared because the collection is a copy and does not follow the
                ' list. Clearing only one would make the next write or delete act on stale IDs.
                Me.WrittenCommandsObservableCollection.Clear()
                Me.WrittenCommandsList.Clear()

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_DeleteCommands()", MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the command selected in SelectedCadOperation. EventHandlerIDHasChanged is called
        ''' first with the feature name on every run. A missing PCDFeatureView therefore fails here
        ''' and ends up in the warning box before any operation starts.
        ''' </summary>
        Private Sub Command_ProcessSelectedCADOperationExecute()
            Try

                Me.EventHandlerIDHasChanged(Me.PCDFeatureView.Name)


                Select Case SelectedCadOperation
                    Case ENUM_CAD_OPERATION.CADProjectPoint
                        Me.Command_CADProjectPoint.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CADIntersectLine
                        Me.Command_CADIntersectLine.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CADSlice
                        Me.Command_CADSlice.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CADSliceEx
                        Me.Command_CADSliceEx.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CadCollectionSlice
                        Me.Command_CADCollectionSlice.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CadCollectionSliceEx
                        Me.Command_CADCollectionSliceEx.Execute(Nothing)
                    Case ENUM_CAD_OPERATION.CADModelFilename
                        Me.Command_CADModelFilename.Execute(Nothing)
                    Case Else
                        ' Operations without a branch raise an exception that the Catch below
                        ' turns into a warning, so nothing is run for them.
                        Throw New Exception($"Not yet supported: {Me.SelectedCadOperation.ToString()}")
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ProcessSelectedCADOperation()",
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Adapter for the command binding; the command parameter is ignored.
        ''' </summary>
        Private Sub Command_CADProjectPoint_Executed(sender As Object)
            Call Command_CADProjectPointExecute()
        End Sub

        ''' <summary>
        ''' Projects the feature's XYZ onto the CAD model with the chosen geometry filter, vector
        ''' option and surface boundary option. The point and vector come back into
        ''' ProjectedPointView.
        ''' </summary>
        Private Sub Command_CADProjectPointExecute()
            Try

                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception(message:="Me.PCDFeatureView Is Nothing")
                End If


                Dim tempPP As PartProgram = GetPartProgramm()
                ' With no part program the handler ends without a message and leaves all result
                ' views unchanged.
                If tempPP Is Nothing Then Return
                ' Cad is shared by all handlers and is refreshed from the current part program on
                ' each run, so a switch between programs is picked up.
                Cad = tempPP.CadModel


                ' The empty handle is passed to the CAD call, which fills it. CadHandleView is
                ' created once before the call and again afterwards, so the UI shows the handle as
                ' it is after the call.
                Dim myCadHandle As CadHandle = Cad.GetEmptyCadHandle()


                Me.CadHandleView = New CadHandleView(myCadHandle)

                ' The parameter box is modal, so the CAD call only starts once the user presses
                ' OK. There is no way to cancel here.
                MessageBox.Show("X = " & $"{Me.PCDFeatureView.X:F3}".PadLeft(12) &
                        vbCrLf & "Y = " & $"{Me.PCDFeatureView.Y:F3}".PadLeft(12) &
                        vbCrLf & "Z = " & $"{Me.PCDFeatureView.Z:F3}".PadLeft(12) &
                        vbCrLf &
                        vbCrLf & Me.SelectedGeometryFilter.ToString() &
                        vbCrLf & Me.SelectedCadVectorOption.ToString() &
                        vbCrLf & Me.SelectedCadSurfaceBoundaryOption.ToString() &
                        vbCrLf, "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Information)


                ' ProjectedPointView's coordinates and vector receive the result. Visual Basic
                ' copies a property passed to a ByRef parameter back into that property after the
                ' call returns. ProjectedPointView is not reset first, so any field the call does
                ' not set keeps its earlier value.
                Dim result As ENUM_CAD_RESULT = Cad.CADProjectPoint(Me.PCDFeatureView.X, Me.PCDFeatureView.Y,
                                                                    Me.PCDFeatureView.Z, Me.SelectedGeometryFilter,
                                                                    Me.SelectedCadVectorOption,
                                                                    Me.SelectedCadSurfaceBoundaryOption,
                                                                    ProjectedPointView.X,
                                                                    ProjectedPointView.Y,
                                                                    ProjectedPointView.Z,
                                                                    ProjectedPointView.I,
                                                                    ProjectedPointView.J,
                                                                    ProjectedPointView.K, myCadHandle)

                ProjectedPointView.Result = result.ToString()

                ' A feature named "PNT1" gives the name "PROJECTED_POINT_PNT1".
                ProjectedPointView.Name = $"PROJECTED_POINT_{Me.PCDFeatureView.Name}"

                Me.CadHandleView = New CadHandleView(myCadHandle)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADProjectPoint()", MessageBoxButton.OK,
                                MessageBoxImage.Error)
            End Try
        End Sub

        Private Sub Command_CADIntersectLine_Executed(sender As Object)
            CommandCADIntersectLineExecute()
        End Sub

        ''' <summary>
        ''' Intersects a line with the CAD model. The line starts at the feature's XYZ and runs
        ''' along its IJK, and the line intersect flag is used in addition to the projection
        ''' options. The hit point and vector go into a fresh ProjectedPointView.
        ''' </summary>
        Private Sub CommandCADIntersectLineExecute()
            Try

                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception(message:="Me.PCDFeatureView Is Nothing")
                End If


                Dim tempPP As PartProgram = GetPartProgramm()
                If tempPP Is Nothing Then Return
                Cad = tempPP.CadModel


                Dim myCadHandle As CadHandle = Cad.GetEmptyCadHandle()


                Me.CadHandleView = New CadHandleView(myCadHandle)

                ' A new instance is used so that values from an earlier projection or intersection
                ' cannot remain in fields the call leaves unset.
                Me.ProjectedPointView = New PCDFeatureView()

                MessageBox.Show("X = " & $"{Me.PCDFeatureView.X:F3}".PadLeft(12) &
                        vbCrLf & "Y = " & $"{Me.PCDFeatureView.Y:F3}".PadLeft(12) &
                        vbCrLf & "Z = " & $"{Me.PCDFeatureView.Z:F3}".PadLeft(12) &
                        vbCrLf &
                        vbCrLf & Me.SelectedGeometryFilter.ToString() &
                        vbCrLf & Me.SelectedCadVectorOption.ToString() &
                        vbCrLf & Me.SelectedCadSurfaceBoundaryOption.ToString() &
                        vbCrLf & Me.SelectedCadLineIntersectFlag.ToString() &
                        vbCrLf, "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Information)

                Dim result As ENUM_CAD_RESULT = Cad.CADIntersectLine(Me.PCDFeatureView.X, Me.PCDFeatureView.Y,
                                                                     Me.PCDFeatureView.Z, Me.PCDFeatureView.I,
                                                                     Me.PCDFeatureView.J, Me.PCDFeatureView.K,
                                                                     Me.SelectedGeometryFilter,
                                                                     Me.SelectedCadVectorOption,
                                                                     Me.SelectedCadSurfaceBoundaryOption,
                                                                     Me.SelectedCadLineIntersectFlag,
                                                                     ProjectedPointView.X,
                                                                     ProjectedPointView.Y,
                                                                     ProjectedPointView.Z,
                                                                     ProjectedPointView.I,
                                                                     ProjectedPointView.J,
                                                                     ProjectedPointView.K, myCadHandle)

                ProjectedPointView.Result = result.ToString()

                ' A feature named "PNT1" gives the name "INTERSECT_POINT_PNT1".
                ProjectedPointView.Name = $"INTERSECT_POINT_{Me.PCDFeatureView.Name}"

                Me.CadHandleView = New CadHandleView(myCadHandle)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADIntersectLine()", MessageBoxButton.OK,
                                MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Cuts the CAD model with a plane through the feature's XYZ whose normal is the section
        ''' cut vector. The tolerance comes from the current operation view. The resulting polylines
        ''' feed both the list view and the polyline detail view.
        ''' </summary>
        Private Sub Command_CADSliceExecute()

            Try

                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception(message:="Me.PCDFeatureView Is Nothing")
                End If

                Dim tempPP As PartProgram = GetPartProgramm()
                If tempPP Is Nothing Then Return
                Cad = tempPP.CadModel


                Dim myCadHandle As CadHandle = Cad.GetEmptyCadHandle()

                ' A slice produces no handle, so the handle view is cleared to avoid showing one
                ' from an earlier project or intersect call.
                Me.CadHandleView = Nothing

                Dim tempVektor As Vektor3 = Me.PCDFeatureView.GetSectionCutVector()

                ' TryCast returns Nothing when another operation view is active. Reading Tolerance
                ' then throws, and the Catch reports it, so the slice needs OperationCADSliceView
                ' to be the current view.
                Dim myOperationCADSliceView As OperationCADSliceView = TryCast(Me.CurrentView, OperationCADSliceView)

                MessageBox.Show("X = " & $"{Me.PCDFeatureView.X:F3}".PadLeft(12) &
                                vbCrLf & "Y = " & $"{Me.PCDFeatureView.Y:F3}".PadLeft(12) &
                                vbCrLf & "Z = " & $"{Me.PCDFeatureView.Z:F3}".PadLeft(12) &
                                vbCrLf & vbCrLf & "I = " & $"{tempVektor.I:F6}".PadLeft(12) &
                                vbCrLf & "J = " & $"{tempVektor.J:F6}".PadLeft(12) &
                                vbCrLf & "K = " & $"{tempVektor.K:F6}".PadLeft(12) &
                                vbCrLf &
                                vbCrLf & "Tolerance = " & $"{myOperationCADSliceView.Tolerance:F3}" &
                                vbCrLf, "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Warning)

                ' The wait cursor covers the CAD call and the wrapping. The arrow is set back
                ' after the list view has been assigned, or in the catch on failure.
                Me.SwitchCursor(Cursors.Wait)

                Dim myTempCadPolyLinesOnSurface As CadPolyLinesOnSurface = Cad.CADSlice(Me.PCDFeatureView.X, Me.PCDFeatureView.Y,
                        Me.PCDFeatureView.Z, tempVektor.I, tempVektor.J, tempVektor.K, myOperationCADSliceView.Tolerance)


                ' The wrapper is enumerated into an ObservableCollection of single polyline
                ' wrappers. That gives the list a default ListCollectionView for binding and
                ' selection.
                Dim myclsWrapperCADPolyLinesOnSurface As New ClsWrapperCADPolyLinesOnSurface(myTempCadPolyLinesOnSurface)
                Dim myObservableCollection As New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(
                    myclsWrapperCADPolyLinesOnSurface)

                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
                    CollectionViewSource.GetDefaultView(myObservableCollection), ListCollectionView)

                Me.SwitchCursor(Cursors.Arrow)

                ' The detail view gets the raw polyline result together with the CAD settings and
                ' the feature's command, not the wrapped collection.
                Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(myTempCadPolyLinesOnSurface, Me.CADSettingsView, Me.PCDFeatureView.Cmd)

            Catch ex As Exception
                Me.SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADSlice()", MessageBoxButton.OK,
                                MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Same flow as the plain slice, with the extra options of the Ex call: project points,
        ''' sort polylines, cutoff distance and tessellation factor. All of them are read from
        ''' OperationCADSliceExView. The header is built with NameOf, so it follows renames of the
        ''' view model type and the command.
        ''' </summary>
        Private Sub Command_CADSliceExExecute()
            Dim header As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_CADSliceEx)}"

            Try

                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception(message:="Me.PCDFeatureView Is Nothing")
                End If

                Dim tempPP As PartProgram = GetPartProgramm()
                If tempPP Is Nothing Then Return
                Cad = tempPP.CadModel


                Dim myCadHandle As CadHandle = Cad.GetEmptyCadHandle()

                Me.CadHandleView = Nothing

                Dim tempVektor As Vektor3 = Me.PCDFeatureView.GetSectionCutVector()

                ' The old detail view is cleared before the prompt. After a cancel or a failed
                ' call the UI therefore shows no result rather than the previous slice.
                Me.CadPolyLinesOnSurfaceView = Nothing

                Dim myOperationCADSliceExView As OperationCADSliceExView = TryCast(Me.CurrentView, OperationCADSliceExView)

                Dim result As MessageBoxResult = MessageBox.Show("X = " & $"{Me.PCDFeatureView.X:F3}".PadLeft(12) &
                    vbCrLf & "Y = " & $"{Me.PCDFeatureView.Y:F3}".PadLeft(12) &
                    vbCrLf & "Z = " & $"{Me.PCDFeatureView.Z:F3}".PadLeft(12) &
                    vbCrLf & vbCrLf & "I = " & $"{tempVektor.I:F6}".PadLeft(12) &
                    vbCrLf & "J = " & $"{tempVektor.J:F6}".PadLeft(12) &
                    vbCrLf & "K = " & $"{tempVektor.K:F6}".PadLeft(12) &
                    vbCrLf &
                    vbCrLf & "Tolerance = " & $"{myOperationCADSliceExView.CadSliceExTolerance:F3}" &
                    vbCrLf & "ProjectPoints = " & $"{myOperationCADSliceExView.ProjectPoints.ToString()}" &
                    vbCrLf & "SortPolylines = " & $"{myOperationCADSliceExView.SortPolylines.ToString()}" &
                    vbCrLf & "CutoffDistance = " & $"{myOperationCADSliceExView.CutoffDistance:F2}" &
                    vbCrLf & "TessellationFactor = " & $"{myOperationCADSliceExView.TessellationFactor:F3}",
                    "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Warning)

                ' Cancel ends the handler before the wait cursor is set, so no cursor needs to be
                ' restored on this path.
                If result = MessageBoxResult.Cancel Then
                    Return
                End If


                Me.SwitchCursor(Cursors.Wait)

                Dim myTempCadPolyLinesOnSurface As CadPolyLinesOnSurface = Cad.CADSliceEx(Me.PCDFeatureView.X, Me.PCDFeatureView.Y,
                Me.PCDFeatureView.Z, tempVektor.I, tempVektor.J, tempVektor.K, myOperationCADSliceExView.CadSliceExTolerance,
                myOperationCADSliceExView.ProjectPoints, myOperationCADSliceExView.SortPolylines,
                myOperationCADSliceExView.CutoffDistance, myOperationCADSliceExView.TessellationFactor)


                Dim myclsWrapperCADPolyLinesOnSurface As New ClsWrapperCADPolyLinesOnSurface(myTempCadPolyLinesOnSurface)
                Dim myObservableCollection As New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(
                    myclsWrapperCADPolyLinesOnSurface)

                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
                    CollectionViewSource.GetDefaultView(myObservableCollection), ListCollectionView)

                Me.SwitchCursor(Cursors.Arrow)

                Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(myTempCadPolyLinesOnSurface, Me.CADSettingsView, Me.PCDFeatureView.Cmd)

            Catch ex As Exception
                Me.SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, header, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Sub Command_CADCollectionSlice_Executed(sender As Object)
            Command_CADCollectionSliceExecute()
        End Sub

        ''' <summary>
        ''' Slices only the CAD entities of the type chosen in OperationCADCollectionSliceView. The
        ''' rest of the flow matches the plain slice, except that only the polyline list view is
        ''' updated and no CadPolyLinesOnSurfaceView is built.
        ''' </summary>
        Private Sub Command_CADCollectionSliceExecute()
            Dim header As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_CADCollectionSlice)}"

            Try

                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception(message:="Me.PCDFeatureView Is Nothing")
                End If

                Dim tempPP As PartProgram = GetPartProgramm()
                If tempPP Is Nothing Then Return
                Cad = tempPP.CadModel


                Dim myCadHandle As CadHandle = Cad.GetEmptyCadHandle()

                Me.CadHandleView = Nothing

                Dim tempVektor As Vektor3 = Me.PCDFeatureView.GetSectionCutVector()

                Dim myOperationCADCollectionSliceView As OperationCADCollectionSliceView =
                        TryCast(Me.CurrentView, OperationCADCollectionSliceView)


                ' The type name is included in the prompt so the user can check which entities
                ' will be sliced before confirming.
                Dim myStrCadTypes As String = myOperationCADCollectionSliceView.SelectedCADType.ToString()


                Dim result As MessageBoxResult = MessageBox.Show("CadType   = " & $"{myStrCadTypes}{vbCrLf}{vbCrLf}" &
                        "X = " & $"{Me.PCDFeatureView.X:F3}".PadLeft(12) &
                         vbCrLf & "Y = " & $"{Me.PCDFeatureView.Y:F3}".PadLeft(12) &
                         vbCrLf & "Z = " & $"{Me.PCDFeatureView.Z:F3}".PadLeft(12) &
                         vbCrLf & vbCrLf & "I = " & $"{tempVektor.I:F6}".PadLeft(12) &
                         vbCrLf & "J = " & $"{tempVektor.J:F6}".PadLeft(12) &
                         vbCrLf & "K = " & $"{tempVektor.K:F6}".PadLeft(12) &
                         vbCrLf &
                         vbCrLf & "Tolerance = " & $"{myOperationCADCollectionSliceView.Tolerance:F3}" &
                         vbCrLf,
                        "Current Parameter", MessageBoxButton.YesNo, MessageBoxImage.Information)

                ' Answering No ends the handler before the wait cursor is set, and the current
                ' list view is kept.
                If result = MessageBoxResult.No Then
                    Return
                End If

                Me.SwitchCursor(Cursors.Wait)

                Dim myTempCadPolyLinesOnSurface As CadPolyLinesOnSurface = Cad.CadCollectionSlice(myOperationCADCollectionSliceView.SelectedCADType, Me.PCDFeatureView.X, Me.PCDFeatureView.Y,
                Me.PCDFeatureView.Z, tempVektor.I, tempVektor.J, tempVektor.K, myOperationCADCollectionSliceView.Tolerance)


                ' A missing result is turned into an exception so that the Catch resets the cursor
                ' and reports it. The wrapper is never built from Nothing.
                If myTempCadPolyLinesOnSurface Is Nothing Then
                    Throw New ArgumentNullException(paramName:=NameOf(myTempCadPolyLinesOnSurface))
                End If

                Dim myclsWrapperCADPolyLinesOnSurface As New ClsWrapperCADPolyLinesOnSurface(myTempCadPolyLinesOnSurface)
                Dim myObservableCollection As New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(
                    myclsWrapperCADPolyLinesOnSurface)

                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(
                    CollectionViewSource.GetDefaultView(myObservableCollection), ListCollectionView)

                Me.SwitchCursor(Cursors.Arrow)

            Catch ex As Exception
                Me.SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, header, MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub


        ''' <summary>
        ''' Adapter for the command binding: the parameter is ignored and the call is forwarded to
        ''' Command_ExecuteCADCollectionSliceEx.
        ''' </summary>
        Private Sub Command_CADCollectionSliceEx_Executed(sender As Object)
            Command_ExecuteCADCollectionSliceEx()
        End Sub

    End Class

End Namespace
