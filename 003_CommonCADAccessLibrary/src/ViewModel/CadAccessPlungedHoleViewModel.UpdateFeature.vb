' Pushes CAD point coordinates edited in the view into a feature's PCDLRN command and writes CAD
' points into the part program as new commands; it also resets the contour point views.
' UpdateFeature writes each accepted point's values to toolkit data keys and reads the theoretical
' values back. It then does the same for the slice view's runout points R1 and R2, runs Compute
' and ReDraw, and refreshes the runout views from the computed command. WriteCadPoints adds
' commands after the current one in PP and records each in WrittenCommandsList, which backs the
' bound written-commands view. Errors are shown as warning message boxes rather than passed to the
' caller.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Media3D

Imports Common.BasisKlassen

Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Events
Imports Common.CADAccessLibrary.Interfaces
Imports Common.CADAccessLibrary.UserControls
Imports Common.CADInterface.ACad
Imports Common.CMath
Imports Common.PCDLRNConnector
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel


    Partial Public Class CadAccessPlungedHoleViewModel
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Clears the contour point view; any exception is shown as a warning and not rethrown.
        ''' </summary>
        Private Sub ResetContourPointsList()

            Try

                ' ResetCADPointsListForAllFeaturePoints loops over this view, so after this reset
                ' its For Each over Nothing raises an exception, which its Catch shows as a
                ' warning.
                ContourPointsCollectionView = Nothing

            Catch ex As Exception

                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ResetContourPointsList()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Runs each contour point's own reset command; entries that are not CADPointView are
        ''' skipped silently.
        ''' </summary>
        Private Sub ResetCADPointsListForAllFeaturePoints()

            Try

                For Each item In ContourPointsCollectionView

                    Dim aCADPointView As CADPointView = TryCast(item, CADPointView)

                    If aCADPointView IsNot Nothing Then

                        aCADPointView.Command_ResetAllCADPointsList.Execute("Parameter")

                    End If

                Next

            Catch ex As Exception

                MessageBox.Show(ex.Message, "CADPointView - Command_ResetCADPointsListForAllFeaturePoints()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Works in two passes over the PCDLRN command. Point and runout values are first written
        ''' and read back, then Compute and ReDraw run, and the runout views are read again so they
        ''' show computed results.
        ''' </summary>
        Private Sub UpdateFeature()

            Dim PCDCmd As PCDLRN.Command

            Try

                ' The wait cursor is set first and set back to Arrow on both the success path and
                ' the Catch path, so any new exit path must restore it too.
                CursorView = System.Windows.Input.Cursors.Wait

                Dim aListPoints As New List(Of CADPointView)


                For Each item In CadPointsListCollectionView

                    Dim aCADPointView As CADPointView = TryCast(item, CADPointView)

                    ' Status is set before the MP filter below, so every entry in the list ends as
                    ' UPDATE_DONE, including those the filter skips.
                    aCADPointView.Status = ENUM_POINTSTATUS.UPDATE_DONE

                    If aCADPointView IsNot Nothing AndAlso aCADPointView.VWFeature IsNot Nothing Then

                        Dim aPlungedHoleINSData As ClsVWFeature = aCADPointView.VWFeature

                        ' A feature whose MP starts with "VWB" is skipped when it has no
                        ' DesiredPoint. Every other MP goes through, and with an empty
                        ' DesiredPoint it uses the bare key names. A text point has no MP
                        ' (Nothing) and is skipped as well.
                        If aPlungedHoleINSData.MP IsNot Nothing AndAlso (Not aPlungedHoleINSData.MP.StartsWith("VWB") OrElse Not String.IsNullOrEmpty(aCADPointView.DesiredPoint)) Then

                            ' Only the listed MP codes are accepted. Any other code that passes
                            ' the filter throws, which ends the loop and jumps to Catch, so the
                            ' remaining points, the runout blocks, Compute and ReDraw are all
                            ' skipped.
                            Select Case aPlungedHoleINSData.MP

                                Case "VWAA", "VWBA", "VWBD", "VWBF", "VWBH", "VWBK", "VWBM", "VWBN", "VWBP"

                                    ' PCDCmd is reassigned for each accepted point. After the loop
                                    ' it holds the command of the last accepted point, and the
                                    ' runout blocks, Compute and ReDraw all use that command. If
                                    ' no point is accepted it stays Nothing and those blocks are
                                    ' skipped.
                                    PCDCmd = aPlungedHoleINSData.PCDCmd

                                Case Else

                                    Throw New Exception($"Feature type not yet supported: {aPlungedHoleINSData.MP}")

                            End Select

                            ' DesiredPoint is a key prefix: "P1" gives "P1TheoCenter.X" and an
                            ' empty value gives "TheoCenter.X". Theo and Meas keys get the same
                            ' value, so after the update the measured center matches the nominal
                            ' one.
                            PCDCmd.PutToolkitData(aCADPointView.X, aCADPointView.DesiredPoint & "TheoCenter.X")
                            PCDCmd.PutToolkitData(aCADPointView.X, aCADPointView.DesiredPoint & "MeasCenter.X")
                            PCDCmd.PutToolkitData(aCADPointView.Y, aCADPointView.DesiredPoint & "TheoCenter.Y")
                            PCDCmd.PutToolkitData(aCADPointView.Y, aCADPointView.DesiredPoint & "MeasCenter.Y")
                            PCDCmd.PutToolkitData(aCADPointView.Z, aCADPointView.DesiredPoint & "TheoCenter.Z")
                            PCDCmd.PutToolkitData(aCADPointView.Z, aCADPointView.DesiredPoint & "MeasCenter.Z")

                            ' The direction I, J, K follows the same pattern on the vector keys,
                            ' again writing both Theo and Meas.
                            PCDCmd.PutToolkitData(aCADPointView.I, aCADPointView.DesiredPoint & "TheoVector.X")
                            PCDCmd.PutToolkitData(aCADPointView.I, aCADPointView.DesiredPoint & "MeasVector.X")
                            PCDCmd.PutToolkitData(aCADPointView.J, aCADPointView.DesiredPoint & "TheoVector.Y")
                            PCDCmd.PutToolkitData(aCADPointView.J, aCADPointView.DesiredPoint & "MeasVector.Y")
                            PCDCmd.PutToolkitData(aCADPointView.K, aCADPointView.DesiredPoint & "TheoVector.Z")
                            PCDCmd.PutToolkitData(aCADPointView.K, aCADPointView.DesiredPoint & "MeasVector.Z")

                            ' Values are read back after writing, so the view shows what the
                            ' command reports for the Theo keys rather than the typed input. CDbl
                            ' converts whatever GetToolkitData returns and throws into Catch if it
                            ' cannot be converted.
                            aCADPointView.X = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoCenter.X"))
                            aCADPointView.Y = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoCenter.Y"))
                            aCADPointView.Z = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoCenter.Z"))

                            aCADPointView.I = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoVector.X"))
                            aCADPointView.J = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoVector.Y"))
                            aCADPointView.K = CDbl(PCDCmd.GetToolkitData(aCADPointView.DesiredPoint & "TheoVector.Z"))

                        End If

                    End If

                Next

                ' Sends the R1 CAD runout point, its surface vector and its edge vector to the
                ' RUNOUTPNT1 keys. Slice values are also written, and the feature view is
                ' refreshed from the same keys before Compute.
                If CADSliceView IsNot Nothing AndAlso PCDCmd IsNot Nothing Then

                    If CADSliceView.R1.RunoutPointFromCADView IsNot Nothing Then

                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.X, "RUNOUTPNT1THEOCENTER.X")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.Y, "RUNOUTPNT1THEOCENTER.Y")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.Z, "RUNOUTPNT1THEOCENTER.Z")

                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.I, "RUNOUTPNT1THEOVECTOR.X")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.J, "RUNOUTPNT1THEOVECTOR.Y")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.K, "RUNOUTPNT1THEOVECTOR.Z")

                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.I, "RUNOUTPNT1THEOEDGEVECTOR.X")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.J, "RUNOUTPNT1THEOEDGEVECTOR.Y")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.K, "RUNOUTPNT1THEOEDGEVECTOR.Z")

                        ' The R1Valid key is set False in the same batch as the new theoretical
                        ' runout values.
                        PCDCmd.PutToolkitData(False, "R1Valid")

                        ' Only the R1 block writes the slice keys: UpdatePoint goes to
                        ' SliceCAD_Coord and the plane vector to SliceCAD_Vector. The R2 block
                        ' writes neither.
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.X, "SliceCAD_Coord.X")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.Y, "SliceCAD_Coord.Y")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.Z, "SliceCAD_Coord.Z")

                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.I, "SliceCAD_Vector.X")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.J, "SliceCAD_Vector.Y")
                        PCDCmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.K, "SliceCAD_Vector.Z")

                        ' This pre-Compute read-back is overwritten by the read after Compute
                        ' further down.
                        CADSliceView.R1.RunoutPointFromFeatureView.X = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.Y = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.Z = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Z"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Z"), Double)

                        Dim MSG As String = String.Format("RunoutPoint = {0} EdgeVector {1}", (CADSliceView.R1.RunoutPointFromFeatureView.ToString & vbNewLine), (CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.ToString & vbNewLine))

                        ' The plane vector is read back from the SliceCAD_Vector key, not from a
                        ' RUNOUTPNT1 key.
                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.I = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.J = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.K = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.Z"), Double)

                    End If

                End If

                ' R2 is optional and checked for Nothing. Apart from that it mirrors R1 with
                ' RUNOUTPNT2 keys and R2Valid, but writes no slice keys.
                If CADSliceView IsNot Nothing AndAlso PCDCmd IsNot Nothing Then

                    If CADSliceView.R2 IsNot Nothing Then

                        If CADSliceView.R2.RunoutPointFromCADView IsNot Nothing Then

                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.X, "RUNOUTPNT2THEOCENTER.X")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.Y, "RUNOUTPNT2THEOCENTER.Y")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.Z, "RUNOUTPNT2THEOCENTER.Z")

                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.I, "RUNOUTPNT2THEOVECTOR.X")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.J, "RUNOUTPNT2THEOVECTOR.Y")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.K, "RUNOUTPNT2THEOVECTOR.Z")

                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.I, "RUNOUTPNT2THEOEDGEVECTOR.X")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.J, "RUNOUTPNT2THEOEDGEVECTOR.Y")
                            PCDCmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.K, "RUNOUTPNT2THEOEDGEVECTOR.Z")

                            PCDCmd.PutToolkitData(False, "R2Valid")

                            CADSliceView.R2.RunoutPointFromFeatureView.X = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.Y = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.Z = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Z"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Z"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Z"), Double)

                            Dim MSG As String = String.Format("RunoutPoint = {0} EdgeVector {1}", (CADSliceView.R2.RunoutPointFromFeatureView.ToString & vbNewLine), (CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.ToString & vbNewLine))

                        End If

                    End If

                End If

                ' Compute and ReDraw run only after every toolkit write, so the computed state
                ' includes the point values and both runout points.
                If PCDCmd IsNot Nothing Then

                    PCDCmd.Compute()
                    PCDCmd.ReDraw()

                End If

                ' Reads R1 again after Compute so the feature view holds the computed values.
                If CADSliceView IsNot Nothing AndAlso PCDCmd IsNot Nothing Then

                    If CADSliceView.R1.RunoutPointFromCADView IsNot Nothing Then

                        CADSliceView.R1.RunoutPointFromFeatureView.X = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.Y = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.Z = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Z"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Z"), Double)

                        ' The trace text goes to the configured trace listeners and is built after
                        ' the center and edge vector are assigned.
                        System.Diagnostics.Trace.WriteLine(String.Format("RunoutPoint = {0} EdgeVector {1}", (CADSliceView.R1.RunoutPointFromFeatureView.ToString & vbNewLine), (CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.ToString & vbNewLine)))

                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.I = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.X"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.J = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.Y"), Double)
                        CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.K = CType(PCDCmd.GetToolkitData("SliceCAD_Vector.Z"), Double)

                        ' UpdateDeltaView is called only after all center, surface, edge and plane
                        ' fields are assigned, so the delta uses the post-Compute values.
                        CADSliceView.R1.UpdateDeltaView()

                    End If

                End If

                ' Reads R2 after Compute. Unlike R1, no plane vector is read here.
                If CADSliceView IsNot Nothing AndAlso PCDCmd IsNot Nothing Then

                    If CADSliceView.R2 IsNot Nothing Then

                        If CADSliceView.R2.RunoutPointFromCADView IsNot Nothing Then

                            CADSliceView.R2.RunoutPointFromFeatureView.X = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.Y = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.Z = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Z"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Z"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.I = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.X"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.J = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Y"), Double)
                            CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.K = CType(PCDCmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Z"), Double)

                            Dim aMSG = String.Format("RunoutPoint = {0} EdgeVector {1}", (CADSliceView.R2.RunoutPointFromFeatureView.ToString & vbNewLine), (CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.ToString & vbNewLine))

                            ' The delta is updated before the trace line is written. The trace
                            ' text was built from values already assigned above.
                            CADSliceView.R2.UpdateDeltaView()

                            System.Diagnostics.Trace.WriteLine(aMSG)

                        End If

                    End If

                End If

                ' The update button is hidden only when everything succeeds; if an exception
                ' occurs it stays visible.
                UpdateButtonVisibility = Visibility.Collapsed

                CursorView = System.Windows.Input.Cursors.Arrow

            Catch ex As Exception

                ' The cursor is restored before the modal message box, so the dialog is not shown
                ' with the wait cursor.
                CursorView = System.Windows.Input.Cursors.Arrow

                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_UpdateFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

        ''' <summary>
        ''' Adds two commands after the current command of PP, sets the ID "CAD_SLICE_POINTS" on
        ''' PCDCmd, then adds one vector point per CAD point after it. Each new command is recorded
        ''' in WrittenCommandsList.
        ''' </summary>
        Private Sub WriteCadPoints()

            Dim PCDCmd As PCDLRN.Command

            Try

                ' Returns silently, with no message, when there are no CAD points or no PP.
                If CadPointsListCollectionView Is Nothing OrElse CadPointsListCollectionView.Count = 0 Then Exit Sub

                If PP Is Nothing Then Exit Sub

                With PP.Commands

                    PCDCmd = .CurrentCommand

                    ' New commands go in right after the command that is current when the method
                    ' starts.
                    .InsertionPointAfter(PCDCmd)

                    'Bewegung Von
                    PCDCmd = .Add(CType(752, PCDLRN.OBTYPE), True)
                    ' WrittenCommandsList is not cleared here, so repeated calls add to the
                    ' entries from earlier calls.
                    WrittenCommandsList.Add(New ClsUID(PCDCmd))

                    'Bewegung Bis
                    PCDCmd = .Add(CType(753, PCDLRN.OBTYPE), True)
                    WrittenCommandsList.Add(New ClsUID(PCDCmd))

                    PCDCmd.Prev()

                    PCDCmd.ID = "CAD_SLICE_POINTS"

                    ' The insertion point moves after the command that got the ID, so the points
                    ' below follow it.
                    .InsertionPointAfter(PCDCmd)


                    For Each item In Me.CadPointsListCollectionView

                        Dim aCadPointView As CADPointView = TryCast(item, CADPointView)

                        If aCadPointView IsNot Nothing Then

                            ' CStr formats with the current culture, so 1.5 becomes "1,5" under a
                            ' culture that uses a decimal comma. The returned command replaces
                            ' PCDCmd, so each call receives the command written just before it.
                            PCDCmd = Write.AddAVectorPointtoThePP(aCadPointView.Name, CStr(aCadPointView.X), CStr(aCadPointView.Y), CStr(aCadPointView.Z), CStr(aCadPointView.I), CStr(aCadPointView.J), CStr(aCadPointView.K), PCDCmd)

                            ' Only CADPointView entries produce a command, and only they are
                            ' recorded; other entries add nothing.
                            WrittenCommandsList.Add(New ClsUID(PCDCmd))

                        End If

                    Next

                    ' A fresh ObservableCollection is built from the whole list on each call,
                    ' replacing the bound collection rather than adding to it.
                    WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)

                    ' For an ObservableCollection, WPF's default view is a ListCollectionView, so
                    ' the TryCast yields that view.
                    WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

                End With

            Catch ex As Exception

                ' Any failure while adding commands is shown as a warning. Commands added before
                ' the failure stay in the part program and in WrittenCommandsList, but the bound
                ' view is not rebuilt.
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_WriteCadPoints()", MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

        End Sub

    End Class

End Namespace
