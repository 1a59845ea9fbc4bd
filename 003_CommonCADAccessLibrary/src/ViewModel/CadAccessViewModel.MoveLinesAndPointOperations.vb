' The code finds where CAD points lie relative to an automatic move line and derives final moves
' from them. It also writes contour point hit commands into the PCD program, deletes those
' commands again, and dispatches the selected CAD operation. ComputeDistanceToPointOnLine sets D1
' to D4 and the IsPointOnLine and IsPointOnLineOfInterest flags on each CAD point, and
' ComputeFinalMoves then reads only the flagged points. Command_WriteContourPointHits records the
' unique ID of each command it inserts, and DeleteCommands looks those IDs up to remove the
' commands, so writing must come before deleting. Each routine catches its own exceptions and
' shows them in a message box.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Xml.Linq
Imports Common.BasisKlassen
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.DataClasses
Imports Common.CADAccessLibrary.Enumerations
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports PCDLRN.AxPCDLRNLib
Imports Microsoft.Win32
Imports MessageBox = System.Windows.MessageBox
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage
Imports MessageBoxResult = System.Windows.MessageBoxResult

Namespace ViewModel
Partial Public Class CadAccessViewModel
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Takes one of two paths. A feature set presenter is packed into a ClsSectionCutPlane and
    ''' handed to CADPointsPresenter.ComputeAutoMoveDistances. A plain PCDFeatureView is processed
    ''' here, building a move line and a diagonal prehit/retract line from its center, D, L and edge
    ''' vector.
    ''' </summary>
    Private Sub ComputeDistanceToPointOnLine()
        Dim Method = $"{ConstClassName} - {NameOf(Command_ComputeDistanceToPointOnLine)}"
        Try
            ' The arrow cursor is set again in Finally, so an exception does not leave the wait
            ' cursor showing.
            SwitchCursor(Cursors.Wait)
            Trace.WriteLine($"{Method} : {DateHelper.GetFormattedTime()}")

            Dim mlvektorUp As New Vektor3
            Dim mlvektorFinal As New Vektor3
            Dim MoveLineOrigin As New Point
            Dim MoveLineCenterPoint As New Point
            Dim FinalMoveAutoLinePoint As New Point
            Dim MoveAutoLine As New Line
            Dim PreHitRetractLine As New Line

            Dim mlUPP As PCDFeatureView = Nothing
            Dim mlFinalP As PCDFeatureView
            Dim PFRetractCFPrehitLinePresenter As PCDFeatureView

            If TypeOf CurrentPCDFeatureView Is ClsPCDFeatureSetPresenter Then
                Dim CFSp As ClsPCDFeatureSetPresenter = TryCast(CurrentPCDFeatureView, ClsPCDFeatureSetPresenter)
                mlUPP = CFSp.MoveLineUpPresenter
                mlFinalP = CFSp.FinalMoveLinePresenter
                PFRetractCFPrehitLinePresenter = CFSp.PFRetractCFPrehitLinePresenter

                mlvektorUp = mlUPP.VektorPunkt.Vector
                mlvektorFinal = mlFinalP.Vector

                ' Moves from the line's center back by half its length to reach its start.
                ' Example: center (10,0,0), vector (1,0,0), L = 4 gives origin (8,0,0).
                MoveLineOrigin = mlFinalP.VektorPunkt.Point - mlvektorFinal * (mlFinalP.L / 2)

                MoveAutoLine = New Line(MoveLineOrigin, mlvektorFinal, mlFinalP.L, "")

                ' The same half-length shift is applied here, so MoveLineCenterPoint holds the
                ' start of the prehit/retract line, not its center.
                MoveLineCenterPoint = PFRetractCFPrehitLinePresenter.Center - PFRetractCFPrehitLinePresenter.Vector * (PFRetractCFPrehitLinePresenter.L / 2)
                PreHitRetractLine = New Line(MoveLineCenterPoint, PFRetractCFPrehitLinePresenter.Vector, PFRetractCFPrehitLinePresenter.L, "")

                ' Wraps the current PCD command only to read its prehit value for the section cut
                ' plane.
                Dim WCommand As New ClsCommandWrapper(PP.Commands.CurrentCommand, Nothing)

                Dim SectionCutPlane As New ClsSectionCutPlane With {
                        .MoveLineUpVector = mlvektorUp,
                        .AutoMoveLine = MoveAutoLine,
                        .PFRetractCFPrehitLine = PreHitRetractLine,
                        .Prehit = WCommand.GetCurrentPrehit
                    }

                CADPointsPresenter.ComputeAutoMoveDistances(SectionCutPlane, Cad)

            ElseIf TypeOf CurrentPCDFeatureView Is PCDFeatureView Then

                Dim IsGood As Boolean = True
                ' The up direction is the cross product of the edge vector and the feature vector.
                ' It has zero length when the two are parallel, and then nothing below is
                ' computed, though the property change at the end still fires.
                mlvektorUp = Common.Math.WAI.Structures.Vektor3.Cross(PCDFeatureView.EdgevectorView.Vector, PCDFeatureView.Vector)
                If mlvektorUp.Lenght = 0 Then
                    IsGood = False
                End If

                ' If either D or L is NaN, both are reset to 0. The lines then collapse onto
                ' Center instead of carrying NaN coordinates, and only points that project exactly
                ' onto the origin give D1 = 0.
                If Double.IsNaN(PCDFeatureView.D) OrElse Double.IsNaN(PCDFeatureView.L) Then
                    PCDFeatureView.D = 0
                    PCDFeatureView.L = 0
                End If

                If IsGood Then

                    mlvektorFinal = PCDFeatureView.EdgevectorView.Vector

                    ' Shifts the start up by half of D and back along the edge by half of L.
                    ' Example: center (0,0,0), up (0,0,1), edge (1,0,0), D = 2, L = 10 gives
                    ' origin (-5,0,1).
                    MoveLineOrigin = PCDFeatureView.Center + mlvektorUp * (PCDFeatureView.D / 2) - mlvektorFinal * (PCDFeatureView.L / 2)

                    MoveAutoLine = New Line(MoveLineOrigin, mlvektorFinal, PCDFeatureView.L, "")

                    ' This is the opposite corner, (5,0,-1) in the same example, so
                    ' PreHitRetractLine runs diagonally across the D by L rectangle.
                    Dim MoveFinalPoint As Point = PCDFeatureView.Center - mlvektorUp * (PCDFeatureView.D / 2) + mlvektorFinal * (PCDFeatureView.L / 2)

                    PreHitRetractLine = New Line(MoveLineOrigin, MoveFinalPoint)

                    MoveLineCenterPoint = PreHitRetractLine.Point

                    Dim newlistOnAutomoveLine As New List(Of ClsWrapperCadPointOnSurface)

                    ' Every point's flags are reset first, so results from an earlier run do not
                    ' carry over.
                    For Each wCADPoint As ClsWrapperCadPointOnSurface In LCV_AllCADPoints

                        wCADPoint.IsPointOnLine = False
                        wCADPoint.IsPointOnLineOfInterest = False

                        wCADPoint.OnAutoLine.ID = $"{wCADPoint.ID}_AL"

                        wCADPoint.OnAutoLine.Vector = mlvektorUp
                        ' D1 is the distance from the origin to the point's projection on the move
                        ' line. Its sign is flipped when that offset runs against the line
                        ' direction.
                        wCADPoint.OnAutoLine.Point = wCADPoint.Point.ProjectToLine(MoveAutoLine)

                        Dim LP As Point = wCADPoint.OnAutoLine.Point - MoveLineOrigin
                        wCADPoint.D1 = LP.Lenght

                        Dim LV As Vektor3 = LP.ToVector
                        If LV.IstGegenläufig(mlvektorFinal) Then
                            wCADPoint.D1 *= (-1)
                        End If

                        ' With Length 10, a projection 3 units along the line gives D1 = 3, which
                        ' is on the line. A projection 2 units behind the origin gives D1 = -2,
                        ' which is off it.
                        If wCADPoint.D1 >= 0 AndAlso wCADPoint.D1 <= MoveAutoLine.Length Then
                            wCADPoint.IsPointOnLine = True
                        End If

                        If wCADPoint.IsPointOnLine Then

                            ' The segment from the CAD point to its projection is intersected with
                            ' the diagonal prehit/retract line to find the point's position on
                            ' that line.
                            Dim LineCADPointToPointOnAutoLine As New Line(wCADPoint.Point, wCADPoint.OnAutoLine.Point)

                            wCADPoint.LineCADPointToPointOnAutoLine = LineCADPointToPointOnAutoLine

                            wCADPoint.OnRetractPrehitLine.ID = $"{wCADPoint.ID}_PRL"
                            wCADPoint.OnRetractPrehitLine.Vector = mlvektorUp
                            wCADPoint.OnRetractPrehitLine.Point = Point3.IntersectLineLine(LineCADPointToPointOnAutoLine, PreHitRetractLine)

                            ' D2 is the gap between the point on the move line and the
                            ' intersection on the retract line.
                            Dim LP2 As Point = wCADPoint.OnAutoLine.Point - wCADPoint.OnRetractPrehitLine.Point

                            wCADPoint.D2 = LP2.Lenght

                            ' A point counts as of interest only if three things hold: this
                            ' direction test passes, the CAD point is no farther from the move
                            ' line than D2, and its vector projected on the up direction is not
                            ' reported as opposite to it. Otherwise, when the direction test
                            ' fails, D2 is negated.
                            If LP2.ToNormalizedVector.IstGegenläufig(-mlvektorUp) Then
                                If LineCADPointToPointOnAutoLine.Length <= wCADPoint.D2 AndAlso Not wCADPoint.Vector.ProjectedToVector(mlvektorUp).IstGegenläufig(mlvektorUp) Then
                                    wCADPoint.IsPointOnLineOfInterest = True
                                    newlistOnAutomoveLine.Add(wCADPoint)
                                End If
                            Else
                                wCADPoint.D2 *= (-1)
                            End If

                            ' D3 is the straight distance from the CAD point to its projection,
                            ' the same length as LineCADPointToPointOnAutoLine.
                            wCADPoint.D3 = (wCADPoint.Point - wCADPoint.OnAutoLine.Point).Lenght

                        End If

                    Next

                    ' Only changes the display order of the full point list, leaving its contents
                    ' unchanged.
                    LCV_AllCADPoints.SortDescriptions.Clear()
                    LCV_AllCADPoints.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

                    ' A separate view holds only the points of interest in D1 order, so D4
                    ' measures the spacing between consecutive ones.
                    Dim lCV As New ListCollectionView(newlistOnAutomoveLine)
                    lCV.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

                    Dim jj As Integer = 0
                    For Each wCADPoint As ClsWrapperCadPointOnSurface In lCV
                        If jj = 0 Then
                            ' The first point of interest is measured from the line origin and
                            ' each later one from its predecessor. D1 values 2, 5 and 9 give D4
                            ' values 2, 3 and 4.
                            wCADPoint.D4 = (wCADPoint.OnAutoLine.Point - MoveLineOrigin).Lenght
                        Else
                            ' GetItemAt uses the sorted order, which matches the enumeration order
                            ' of lCV, so jj - 1 is the previous point along the line.
                            Dim wCADPrev As ClsWrapperCadPointOnSurface = lCV.GetItemAt(jj - 1)
                            wCADPoint.D4 = (wCADPoint.OnAutoLine.Point - wCADPrev.OnAutoLine.Point).Lenght
                        End If
                        jj += 1
                    Next

                End If
            End If

            ' Raised on every successful path so bindings on SelectedCADPointsGroup refresh.
            Me.OnPropertyChanged(NameOf(SelectedCADPointsGroup))
            Trace.WriteLine($"{Method} Done at : {DateHelper.GetFormattedTime()}")
            SwitchCursor(Cursors.Arrow)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            SwitchCursor(Cursors.Arrow)
        End Try
    End Sub
    ''' <summary>
    ''' Expects CurrentPCDFeatureView to be a feature set presenter, which CanComputeFinalMoves
    ''' checks. The prehit comes from the command behind the prehit/retract line presenter.
    ''' </summary>
    Private Sub ComputeFinalMoves()
        Dim Method = $"{ConstClassName} - {NameOf(Command_ComputeFinalMoves)}"
        Try

            Dim ClsFS As ClsPCDFeatureSetPresenter
            ClsFS = TryCast(CurrentPCDFeatureView, ClsPCDFeatureSetPresenter)

            Dim freeprehit As Double

            Dim mlUPP As PCDFeatureView = ClsFS.MoveLineUpPresenter
            Dim mlFinalP As PCDFeatureView = ClsFS.PFRetractCFPrehitLinePresenter
            freeprehit = mlFinalP.WCommand.GetCurrentPrehit

            ' The two ends of the prehit/retract line, center minus and plus half its length along
            ' its vector.
            Dim LineOrigin As Point = mlFinalP.Center - mlFinalP.Vector * (mlFinalP.L / 2)
            Dim LineFinalPoint As Point = mlFinalP.Center + mlFinalP.Vector * (mlFinalP.L / 2)

            ' Takes an array snapshot of the points flagged by the distance computation, so later
            ' flag changes do not alter this list.
            Dim lCVIn As New ListCollectionView((From x As ClsWrapperCadPointOnSurface In CADPointsPresenter Where x.IsPointOnLineOfInterest = True Select x).ToArray)
            lCVIn.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

            ' The first pass walks points in ascending D1 from the line start with True. The
            ' second pass re-sorts descending and walks from the line end with False, so each pass
            ' depends on its sort order.
            CADPointsPresenter.FindFinalMoveOnAutoMoveLine(lCVIn, LineOrigin, freeprehit, True)


            lCVIn.SortDescriptions.Clear()
            lCVIn.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Descending))

            CADPointsPresenter.FindFinalMoveOnAutoMoveLine(lCVIn, LineFinalPoint, freeprehit, False)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Enables final move computation only for a feature set presenter.
    ''' </summary>
    Private Function CanComputeFinalMoves() As Boolean
        If TypeOf CurrentPCDFeatureView Is ClsPCDFeatureSetPresenter Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub Command_WriteContourPointHits()
        Try

            ' Nothing is written when there are no CAD points or no PCD application.
            If CadPointsListCollectionView Is Nothing OrElse CadPointsListCollectionView.Count = 0 Then Return
            If PP Is Nothing Then Return

            Dim lCommandAxPP As Command
            Dim CommandsAxPP As Commands = PP.Commands
            lCommandAxPP = CommandsAxPP.CurrentCommand
            ' New commands go directly after the command that is current now.
            CommandsAxPP.InsertionPointAfter(lCommandAxPP)

            lCommandAxPP = CommandsAxPP.Add(CType(752, OBTYPE), True)
            ' The unique ID of each inserted command is stored so DeleteCommands can find it
            ' later.
            WrittenCommandsList.Add(New ClsUID(lCommandAxPP))

            lCommandAxPP = CommandsAxPP.Add(CType(753, OBTYPE), True)
            WrittenCommandsList.Add(New ClsUID(lCommandAxPP))

            lCommandAxPP.Prev()
            ' The ID is built from the contour point's ID plus "_HITS" and set on the command
            ' reached after Prev().
            lCommandAxPP.ID = $"{VWContourPoint.ID}_HITS"

            CommandsAxPP.InsertionPointAfter(lCommandAxPP)

            For Each Item As Object In ContourPointsCollectionView
                Dim ContourPointView As CADPointView = TryCast(Item, CADPointView)
                If ContourPointView Is Nothing Then Continue For
                ' Each added point command is returned and used as the anchor for the next one,
                ' keeping the points in the view's order. Items that are not CADPointView are
                ' skipped.
                lCommandAxPP = Write.AddAVectorPointtoThePP(ContourPointView.Name, ContourPointView.X, ContourPointView.Y, ContourPointView.Z, ContourPointView.I, ContourPointView.J, ContourPointView.K, lCommandAxPP)
                WrittenCommandsList.Add(New ClsUID(lCommandAxPP))
            Next

            ' This is a new copy of WrittenCommandsList. DeleteCommands reads this copy and clears
            ' both lists.
            WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)

            ' DeleteCommands checks this view for emptiness before it removes anything.
            WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_WriteContourPointHits()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Each recorded ID is looked up again in the program. IDs whose command is no longer found are
    ''' skipped, and both lists are cleared after the loop.
    ''' </summary>
    Private Sub DeleteCommands()
        Try

            Dim lCommandAxPP As Command
            If WrittenCommandsListCollectionView Is Nothing OrElse WrittenCommandsListCollectionView.Count = 0 Then Return

            If PP Is Nothing Then Return

            Dim CommandsAxPP As Commands = PP.Commands
            lCommandAxPP = Nothing

            For Each ClsUID As ClsUID In WrittenCommandsObservableCollection
                If ClsUID Is Nothing Then Continue For
                lCommandAxPP = CommandsAxPP.FindByUniqueID(ClsUID.Hi, ClsUID.Lo)
                If lCommandAxPP IsNot Nothing Then
                    ' The insertion point is moved onto the command before it is removed.
                    CommandsAxPP.InsertionPointAfter(lCommandAxPP)
                    lCommandAxPP.Remove()
                End If
            Next


            WrittenCommandsObservableCollection.Clear()
            WrittenCommandsList.Clear()


        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_DeleteCommands()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Private Sub ProcessSelectedCADOperation()
        Try
            ' IsIGTest is reset on every run, so only a Yes answer for CADSliceEx skips the
            ' combined filter afterwards.
            EventHandlerIDHasChanged(Me.PCDFeatureView.Name)
            IsIGTest = False
            Select Case SelectedCadOperation
                Case ENUM_CAD_OPERATION.CADProjectPoint
                    Command_CADProjectPoint.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CADIntersectLine
                    Command_CADIntersectLine.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CADSlice
                    Command_CADSlice.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CADSliceEx
                    Dim result = CustomMessageBox.Show("Is this a test for IG?", "IsIGTest?", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    If result = MessageBoxResult.Yes Then
                        IsIGTest = True
                    End If
                    Command_CADSliceEx.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CadCollectionSlice
                    Command_CADCollectionSlice.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CadCollectionSliceEx
                    Command_CADCollectionSliceEx.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CADModelFilename
                    Command_CADModelFilename.Execute(Nothing)
                Case ENUM_CAD_OPERATION.CADIntersectPlane
                    Command_CADIntersectPlane.Execute(Nothing)
                Case Else
                    ' The thrown exception lands in the Catch below, so an unsupported operation
                    ' shows a message and the filter is not applied.
                    Throw New Exception($"Not yet supported: {SelectedCadOperation.ToString}")
            End Select

            If IsIGTest = False Then
                ApplyCombinedFilter()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ProcessSelectedCADOperation()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Projects the feature's X, Y and Z onto the CAD model with the selected filter and options.
    ''' The ProjectedPointView coordinate and vector properties are passed as the result arguments.
    ''' </summary>
    Private Sub CADProjectPoint()
        Try


            If Me.PCDFeatureView Is Nothing Then
                Throw New Exception("Me.PCDFeatureView Is Nothing")
            End If

            If PP Is Nothing Then Return

            Cad = PP.CadModel

            ' An empty CAD handle is passed to the call, and CadHandleView is rebuilt before and
            ' after so the view shows the handle's state after the projection.
            Dim ch = Cad.GetEmptyCadHandle

            Me.CadHandleView = New CadHandleView(ch)

            If IsShowMessage = True Then
                ' Shown only when IsShowMessage is set, listing coordinates with three decimals
                ' padded to 12 characters, followed by the selected options.
                MessageBox.Show("X = " & String.Format("{0:F3}", PCDFeatureView.X).PadLeft(12) & vbCrLf & "Y = " & String.Format("{0:F3}", PCDFeatureView.Y).PadLeft(12) & vbCrLf & "Z = " &
                                String.Format("{0:F3}", PCDFeatureView.Z).PadLeft(12) &
                                vbCrLf & vbCrLf & SelectedGeometryFilter.ToString & vbCrLf &
                                SelectedCadVectorOption.ToString & vbCrLf &
                                SelectedCadSurfaceBoundaryOption.ToString & vbCrLf, "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            Dim FT = Cad.CADProjectPoint(PCDFeatureView.X, PCDFeatureView.Y, PCDFeatureView.Z, SelectedGeometryFilter, SelectedCadVectorOption, SelectedCadSurfaceBoundaryOption, ProjectedPointView.X, ProjectedPointView.Y, ProjectedPointView.Z, ProjectedPointView.I, ProjectedPointView.J, ProjectedPointView.K, ch)

            ' Both the raw result and its text are stored, and the name is prefixed so projected
            ' points can be told apart.
            ProjectedPointView.CADResult = FT
            ProjectedPointView.Result = FT.ToString()
            ProjectedPointView.Name = "PROJECTED_POINT_" & PCDFeatureView.Name

            Me.CadHandleView = New CadHandleView(ch)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADProjectPoint()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing line returns quietly. Unlike CADProjectPoint, a fresh ProjectedPointView is
    ''' created before each intersection.
    ''' </summary>
    Private Sub CADIntersectLine(pLine As Line)

        Try
            If pLine Is Nothing Then Return

            If Me.PCDFeatureView Is Nothing Then
                Throw New Exception("Me.PCDFeatureView Is Nothing")
            End If

            If PP Is Nothing Then Return

            Cad = PP.CadModel

            Dim ch = Cad.GetEmptyCadHandle

            Me.CadHandleView = New CadHandleView(ch)

            ProjectedPointView = New PCDFeatureView

            If IsShowMessage = True Then
                Dim C As Point = pLine.Point
                Dim V As Vektor3 = pLine.Vector
                MessageBox.Show("X = " & String.Format("{0:F3}", C.X).PadLeft(12) & vbCrLf & "Y = " & String.Format("{0:F3}", C.Y).PadLeft(12) & vbCrLf & "Z = " &
                                String.Format("{0:F3}", C.Z).PadLeft(12) & vbCrLf & vbCrLf & "I = " & String.Format("{0:F6}", V.I).PadLeft(12) & vbCrLf & "J = " & String.Format("{0:F6}", V.J).PadLeft(12) & vbCrLf &
                                "K = " & String.Format("{0:F6}", V.K).PadLeft(12) &
                                vbCrLf & vbCrLf & SelectedGeometryFilter.ToString & vbCrLf &
                                SelectedCadVectorOption.ToString & vbCrLf &
                                SelectedCadSurfaceBoundaryOption.ToString & vbCrLf &
                                SelectedCadLineIntersectFlag.ToString, "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            ' The line direction is reversed before the call, so a line vector of (0,0,1) is sent
            ' as (0,0,-1).
            Dim Vr As Vektor3 = -pLine.Vector

            Dim FT = Cad.CADIntersectLine(pLine.Point.X, pLine.Point.Y, pLine.Point.Z, Vr.I, Vr.J, Vr.K, SelectedGeometryFilter, SelectedCadVectorOption, SelectedCadSurfaceBoundaryOption, SelectedCadLineIntersectFlag, ProjectedPointView.X, ProjectedPointView.Y, ProjectedPointView.Z, ProjectedPointView.I, ProjectedPointView.J, ProjectedPointView.K, ch)

            ProjectedPointView.CADResult = FT
            ProjectedPointView.Result = FT.ToString()
            ' The name prefix marks this as an intersection result, unlike the projection prefix.
            ProjectedPointView.Name = "CADINTERSECT_POINT_" & PCDFeatureView.Name

            Me.CadHandleView = New CadHandleView(ch)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADIntersectLine()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
End Class
End Namespace
