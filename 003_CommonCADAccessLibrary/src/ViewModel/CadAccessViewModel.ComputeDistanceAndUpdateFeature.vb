' Two command handlers of the CAD access view model. The first stores in D1 the distance from each
' surface CAD point to the center of the selected feature, then sorts the point list by that
' value. The second exists only when CAD_AVAILABLE is defined. It writes each listed point's
' coordinates and vectors into its feature's PCDLRN command as toolkit data, reads the theoretical
' values back into the point, and passes slice runout points R1 and R2 to the last command used.
' It then runs Compute and ReDraw on that command and copies the results into the slice views.
' Both handlers show a wait cursor while working, restore it on success and on failure, and report
' any exception in a warning message box.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen.DateTimeEx
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Interfaces
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDConnect.IO.NetwClient
Imports Common.PCDConnect.IO.NetwMessage
Imports Common.PCDConnect.IO.NetwMessage.ExtensionsNetwMessage
Imports Common.PCDConnect.NetwClient
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ExtensionsClsVWFeatureBase
Imports Common.WpfCustomControlLib.ComboBoxMeas
Imports PCDLRN
Imports Common.Math.ClsPoint3D
Imports Common.Math.ClsVector3D
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Media.Media3D
Imports Common.Math
Imports Common.Localization
#If CAD_AVAILABLE Then
Imports Common.CADAccessLibrary.CADWrapper
#End If


Namespace ViewModel


Partial Public Class CadAccessViewModel
    Implements INotifyPropertyChanged


#Region "Functions"

    ''' <summary>
    ''' Works only on LCV_AllCADPoints and PCDFeatureView. It writes D1 on every point, then
    ''' re-sorts the collection view so the largest D1 comes first. For example, D1 values 2, 5 and
    ''' 3 are listed as 5, 3, 2.
    ''' </summary>
    Private Sub ExecuteComputeDistance()
        ' The caption names the command rather than this method, so the warning box matches the
        ' command the user triggered.
        Dim strMethodeName As String = $"{ConstClassName} - {NameOf(Command_ComputeDistance)}"

        Try
            ' Every exit path below sets the cursor back to Arrow, so an exception cannot leave
            ' the wait cursor showing.
            SwitchCursor(Cursors.Wait)

            'distance (D1) to the center of the feature contained in the selected PCDFeatureView for all WrapperCadPoints
            'in LCV_AllCADPoints
            For Each wPt In LCV_AllCADPoints
                ' DirectCast throws if an item is not a ClsWrapperCadPointOnSurface. The Catch
                ' block turns that into a warning, and D1 is left unchanged on any point not yet
                ' reached.
                Dim pt = DirectCast(wPt, ClsWrapperCadPointOnSurface)
                ' D1 is the Lenght of the vector from the point's VP.Point to the feature center.
                ' The feature center is read on every pass, so PCDFeatureView must be set before
                ' this command runs.
                pt.D1 = (PCDFeatureView.Center - pt.VP.Point).Lenght
            Next

            ' Existing sort keys are cleared first so that D1 is the only key and an earlier key
            ' cannot take precedence. Adding the SortDescription makes the view re-sort right
            ' away.
            LCV_AllCADPoints.SortDescriptions.Clear()
            LCV_AllCADPoints.SortDescriptions.Add(New SortDescription(NameOf(ClsWrapperCadPointOnSurface.D1), ListSortDirection.Descending))

            SwitchCursor(Cursors.Arrow)

        Catch ex As Exception
            SwitchCursor(Cursors.Arrow)
            ' The exception text is shown as a warning under the command name, and no rethrow
            ' follows, so the application keeps running.
            MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless CAD_AVAILABLE is defined. Otherwise it pushes point data into feature
    ''' commands and reads the results back, and the slice results are read twice: before Compute
    ''' and again after it.
    ''' </summary>
    Private Sub ExecuteUpdateFeature()

#If CAD_AVAILABLE Then
        Try
            ' Uses the bound CursorView property, not SwitchCursor as in ExecuteComputeDistance.
            ' Both the success and Catch paths reset it to Arrow.
            CursorView = Cursors.Wait

            Dim listPointsToUpdate As New List(Of CADPointView)

            ' Declared outside the loop, so after the loop it holds the command of the last
            ' feature that passed the MP check. The slice block and Compute use only that command,
            ' and stay skipped while it is Nothing.
            Dim cmd As PCDLRN.Command = Nothing
            For Each item As Object In CadPointsListCollectionView
                ' TryCast yields Nothing for items that are not a CADPointView. The Status
                ' assignment that follows also runs for points whose feature is skipped below.
                Dim value As CADPointView = TryCast(item, CADPointView)

                'Set Status to UPDATE_DONE
                value.Status = ENUM_POINTSTATUS.UPDATE_DONE

                'Update Feature if exists
                If value?.VWFeature IsNot Nothing Then
                    ' The condition below skips text points, which have no MP. Features whose MP
                    ' starts with "VWB" are updated only when DesiredPoint is set; any other MP is
                    ' always updated.
                    With (value.VWFeature)
                        'Texte Points have no mp -> point.Mp = Nothing
                        If .MP IsNot Nothing AndAlso ((Not .MP.StartsWith("VWB")) OrElse (Not String.IsNullOrEmpty(value.DesiredPoint))) Then
                            ' The Select acts as a whitelist. Listed codes fall through without
                            ' action, and any other code throws. That aborts the whole update,
                            ' including the remaining points and the slice block.
                            Select Case .MP
                                Case "VWAA"
                                Case "VWBA"         'Sphere
                                Case "VWBD"
                                Case "VWBF"         'Cylinder
                                Case "VWBH"         'Cone
                                Case "VWBK"         'Slice
                                Case "VWBM"         'Torus
                                Case "VWBN"         'Sphere outside
                                Case "VWBP"         'Dome
                                Case Else
                                    Dim strMsg As String = $"Feature type not yet supported: {.MP}"
                                    Debug.WriteLine(strMsg)
                                    Throw New Exception(strMsg)
                            End Select

                            ' The same command object receives both the writes and the reads
                            ' below, so the reads return what this command now holds.
                            cmd = .PCDCmd

                            ' Each key is DesiredPoint followed by a field name. With DesiredPoint
                            ' "P1" the key is "P1TheoCenter.X", and with an empty DesiredPoint it
                            ' is just "TheoCenter.X". Each coordinate is written to both the Theo
                            ' and the Meas field.
                            cmd.PutToolkitData(value.X, value.DesiredPoint & "TheoCenter.X")
                            cmd.PutToolkitData(value.X, value.DesiredPoint & "MeasCenter.X")
                            cmd.PutToolkitData(value.Y, value.DesiredPoint & "TheoCenter.Y")
                            cmd.PutToolkitData(value.Y, value.DesiredPoint & "MeasCenter.Y")
                            cmd.PutToolkitData(value.Z, value.DesiredPoint & "TheoCenter.Z")
                            cmd.PutToolkitData(value.Z, value.DesiredPoint & "MeasCenter.Z")

                            ' The point's I, J and K are mapped to the X, Y and Z components of
                            ' the Theo and Meas vectors.
                            cmd.PutToolkitData(value.I, value.DesiredPoint & "TheoVector.X")
                            cmd.PutToolkitData(value.I, value.DesiredPoint & "MeasVector.X")
                            cmd.PutToolkitData(value.J, value.DesiredPoint & "TheoVector.Y")
                            cmd.PutToolkitData(value.J, value.DesiredPoint & "MeasVector.Y")
                            cmd.PutToolkitData(value.K, value.DesiredPoint & "TheoVector.Z")
                            cmd.PutToolkitData(value.K, value.DesiredPoint & "MeasVector.Z")

                            ' The Theo values are read back from the command instead of keeping
                            ' the local numbers, so the point shows what the command stores. CType
                            ' throws if a returned value cannot convert to Double.
                            value.X = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoCenter.X"), Double)
                            value.Y = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoCenter.Y"), Double)
                            value.Z = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoCenter.Z"), Double)

                            value.I = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoVector.X"), Double)
                            value.J = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoVector.Y"), Double)
                            value.K = CType(cmd.GetToolkitData(value.DesiredPoint & "TheoVector.Z"), Double)
                        End If
                    End With
                End If
            Next

            'Slice
            If CADSliceView IsNot Nothing AndAlso cmd IsNot Nothing Then
                ' R1 is read without a Nothing check, unlike R2. Nothing is written for R1 unless
                ' its CAD-side runout point exists.
                If CADSliceView.R1.RunoutPointFromCADView IsNot Nothing Then
                    ' The fixed key names carry no DesiredPoint prefix, so they address the last
                    ' feature's command directly.
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.X, "RUNOUTPNT1THEOCENTER.X")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.Y, "RUNOUTPNT1THEOCENTER.Y")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.Point.Z, "RUNOUTPNT1THEOCENTER.Z")

                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.I, "RUNOUTPNT1THEOVECTOR.X")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.J, "RUNOUTPNT1THEOVECTOR.Y")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.K, "RUNOUTPNT1THEOVECTOR.Z")

                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.I, "RUNOUTPNT1THEOEDGEVECTOR.X")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.J, "RUNOUTPNT1THEOEDGEVECTOR.Y")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.EdgeVectorView.K, "RUNOUTPNT1THEOEDGEVECTOR.Z")

                    ' The R1Valid flag is set to False after the CAD position, surface vector and
                    ' edge vector for R1 are written.
                    cmd.PutToolkitData(False, "R1Valid")

                    ' The slice plane is passed as the runout point's UpdatePoint plus its
                    ' PlaneVectorView. It is later read back into the feature-side
                    ' PlaneVectorView.
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.X, "SliceCAD_Coord.X")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.Y, "SliceCAD_Coord.Y")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.UpdatePoint.Z, "SliceCAD_Coord.Z")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.I, "SliceCAD_Vector.X")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.J, "SliceCAD_Vector.Y")
                    cmd.PutToolkitData(CADSliceView.R1.RunoutPointFromCADView.PlaneVectorView.K, "SliceCAD_Vector.Z")
                    ' This pre-Compute read fills the feature-side runout point from the command.
                    ' The same fields are read again after Compute.
                    CADSliceView.R1.RunoutPointFromFeatureView.X = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.Y = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.Z = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z"), Double)

                    CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.X"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Y"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Z"), Double)

                    CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.X"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Y"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Z"), Double)

                    Dim str As String = $"RunoutPoint = {CADSliceView.R1.RunoutPointFromFeatureView.ToString() & vbCrLf} EdgeVector {CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.ToString() & vbCrLf}"

                    CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.I = CType(cmd.GetToolkitData("SliceCAD_Vector.X"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.J = CType(cmd.GetToolkitData("SliceCAD_Vector.Y"), Double)
                    CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.K = CType(cmd.GetToolkitData("SliceCAD_Vector.Z"), Double)
                End If
                ' R2 is optional: it is checked for Nothing before its runout point is used, and
                ' it follows the same pattern as R1 with "RUNOUTPNT2" keys.
                If CADSliceView IsNot Nothing AndAlso CADSliceView.R2 IsNot Nothing Then
                    If CADSliceView.R2.RunoutPointFromCADView IsNot Nothing Then
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.X, "RUNOUTPNT2THEOCENTER.X")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.Y, "RUNOUTPNT2THEOCENTER.Y")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.Point.Z, "RUNOUTPNT2THEOCENTER.Z")

                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.I, "RUNOUTPNT2THEOVECTOR.X")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.J, "RUNOUTPNT2THEOVECTOR.Y")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.K, "RUNOUTPNT2THEOVECTOR.Z")

                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.I, "RUNOUTPNT2THEOEDGEVECTOR.X")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.J, "RUNOUTPNT2THEOEDGEVECTOR.Y")
                        cmd.PutToolkitData(CADSliceView.R2.RunoutPointFromCADView.EdgeVectorView.K, "RUNOUTPNT2THEOEDGEVECTOR.Z")

                        ' As with R1, the R2Valid flag is set to False after the R2 point and
                        ' vectors are written.
                        cmd.PutToolkitData(False, "R2Valid")
                        CADSliceView.R2.RunoutPointFromFeatureView.X = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.X"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.Y = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Y"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.Z = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Z"), Double)

                        CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.X"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Y"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Z"), Double)

                        CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.X"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Y"), Double)
                        CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Z"), Double)

                        Dim str As String =
                            $"RunoutPoint = {CADSliceView.R2.RunoutPointFromFeatureView.ToString() & vbCrLf} EdgeVector {CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.ToString() & vbCrLf}"

                    End If
                End If
            End If

            'Update Grid View
            If cmd IsNot Nothing Then
                ' Compute and then ReDraw run only on the last command. Commands of earlier points
                ' got their toolkit data but are not computed here.
                cmd.Compute()
                cmd.ReDraw()
            End If

            ' The read after Compute repeats the R1 transfer, so the feature view holds the
            ' computed values. It is guarded again because cmd or R1's CAD point may be Nothing.
            If cmd IsNot Nothing AndAlso CADSliceView IsNot Nothing AndAlso CADSliceView.R1.RunoutPointFromCADView IsNot Nothing Then
                CADSliceView.R1.RunoutPointFromFeatureView.X = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.X"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.Y = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Y"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.Z = CType(cmd.GetToolkitData("RUNOUTPNT1THEOCENTER.Z"), Double)

                CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.X"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Y"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT1THEOVECTOR.Z"), Double)

                CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.X"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Y"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT1THEOEDGEVECTOR.Z"), Double)

                Dim str As String =
                        $"RunoutPoint = {CADSliceView.R1.RunoutPointFromFeatureView.ToString() & vbCrLf} EdgeVector {CADSliceView.R1.RunoutPointFromFeatureView.EdgeVectorView.ToString() & vbCrLf}"
                ' The R1 runout point and edge vector go to the trace listeners for diagnostics.
                Trace.WriteLine(str)

                ' The slice plane vector is read back here as well, before UpdateDeltaView uses
                ' the refreshed feature-side values.
                CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.I = CType(cmd.GetToolkitData("SliceCAD_Vector.X"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.J = CType(cmd.GetToolkitData("SliceCAD_Vector.Y"), Double)
                CADSliceView.R1.RunoutPointFromFeatureView.PlaneVectorView.K = CType(cmd.GetToolkitData("SliceCAD_Vector.Z"), Double)

                ' UpdateDeltaView is called only after every feature-side field for R1 is
                ' refreshed, so it works from the post-Compute data.
                CADSliceView.R1.UpdateDeltaView()
            End If
            ' The same post-Compute refresh runs for R2, with the added check that R2 itself
            ' exists. Unlike R1, R2's plane vector is not read back here.
            If cmd IsNot Nothing AndAlso CADSliceView IsNot Nothing AndAlso CADSliceView.R2 IsNot Nothing AndAlso CADSliceView.R2.RunoutPointFromCADView IsNot Nothing Then
                CADSliceView.R2.RunoutPointFromFeatureView.X = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.X"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.Y = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Y"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.Z = CType(cmd.GetToolkitData("RUNOUTPNT2THEOCENTER.Z"), Double)

                CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.X"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Y"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.SurfaceVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT2THEOVECTOR.Z"), Double)

                CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.I = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.X"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.J = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Y"), Double)
                CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.K = CType(cmd.GetToolkitData("RUNOUTPNT2THEOEDGEVECTOR.Z"), Double)

                Dim str As String =
                        $"RunoutPoint = {CADSliceView.R2.RunoutPointFromFeatureView.ToString() & vbCrLf} EdgeVector {CADSliceView.R2.RunoutPointFromFeatureView.EdgeVectorView.ToString() & vbCrLf}"

                ' The R2 delta is updated before the trace output. Tracing happens only when R2's
                ' CAD runout point exists.
                CADSliceView.R2.UpdateDeltaView()

                Trace.WriteLine(str)
            End If

            ' The update button is hidden only on success. After an exception it stays visible, so
            ' the user can try the update again.
            UpdateButtonVisibility = Visibility.Collapsed
            CursorView = Cursors.Arrow
        Catch ex As Exception
            CursorView = Cursors.Arrow
            ' The caption is fixed text rather than one built from ConstClassName, and the
            ' exception is not rethrown.
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_UpdateFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
#End If
    End Sub

#End Region 'Functions

End Class

End Namespace
