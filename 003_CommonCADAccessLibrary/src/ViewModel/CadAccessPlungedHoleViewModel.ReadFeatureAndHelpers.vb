' Reads the current or a named measurement command from the active PCDLRN part program into view
' objects of this view model, and holds the helpers those reads and later analysis steps share.
' ReadFeature copies position, vectors and diameter of a plain feature into a new PCDFeatureView.
' ReadESFFeature reads a command whose "VWMP" toolkit string starts with "VW", builds point views
' for it and hands them on to other commands of the view model. The part program is cached in PP
' and reused once set, and the ESF command is kept in CmdESF, which MessprinzipReadFromCommand
' reads again later. Cursor changes, key sending and closing the ESF dialog travel as messages
' through WeakReferenceMessenger.Default to whatever recipients are registered. Errors are caught
' per method and shown in a message box rather than passed on, so callers see Nothing or partly
' updated state instead of an exception.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.Commands
Imports Common.CADAccessLibrary.Enumerations
Imports Common.CADAccessLibrary.Helper
Imports Common.CADAccessLibrary.Messages
Imports Common.CADAccessLibrary.Views
Imports Common.Math
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures.Vektor3
Imports Common.Math.WAI.Structures.Point3
Imports Common.PCDConnect.PCDConnect
Imports Common.Presentation
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox

Namespace ViewModel
    ''' <summary>
    ''' Dieser Teil des ViewModel enthält die Command-Create_Read-Methoden für die Analyse des ProgrammlaufCheck
    ''' </summary>
    Partial Public Class CadAccessPlungedHoleViewModel
        Implements INotifyPropertyChanged

#Region "Command Methods"

#Region "Read_FeatureMethods"

        ''' <summary>
        ''' Builds a fresh PCDFeatureView from the part program's current command, which must be a
        ''' feature. If a check fails before the view is created, the previous PCDFeatureView is
        ''' kept and only the message box appears.
        ''' </summary>
        Private Sub ReadFeature()
            Try
                ' PP is cached and only fetched while empty, so a part program switched in the
                ' host after the first read is not picked up here.
                If PP Is Nothing Then
                    PP = GetPartProgramm()
                End If
                ' The wait cursor is set before the reads; the Finally block restores the arrow on
                ' success and on error alike.
                SwitchCursor(Cursors.Wait)

                Dim cmds As PCDLRN.Commands = PP.Commands
                If cmds Is Nothing Then Throw New Exception("cmds Is Nothing")

                Dim cmdList As New List(Of PCDLRN.Command)
                For i As Integer = 1 To cmds.Count
                    cmdList.Add(cmds.Item(i))
                Next

                ' The feature read here is whatever the host marks as current command, not a named
                ' one; ReadESFFeature can take a name instead.
                Dim cmd As PCDLRN.Command = cmds.CurrentCommand
                If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")
                If Not cmd.IsFeature Then Throw New Exception("Not a Feature command")

                ' A new view is created on each call from the settings view and its stored
                ' PCDFeature settings, so values from a previous read do not carry over.
                PCDFeatureView = New PCDFeatureView(CADSettingsView, PP, CADSettingsView.CadAccessSettings.PCDFeature)

                If cmd.IsFeature Then
                    PCDFeatureView.Name = cmd.ID
                    ' Each value is read with a numeric field code and index 0 and converted with
                    ' CDbl; a value that cannot be converted throws and ends the read in the
                    ' Catch.
                    PCDFeatureView.X = CDbl(cmd.GetFieldValue(CType(7, PCDLRN.ENUM_FIELD_TYPES), 0))
                    PCDFeatureView.Y = CDbl(cmd.GetFieldValue(CType(8, PCDLRN.ENUM_FIELD_TYPES), 0))
                    PCDFeatureView.Z = CDbl(cmd.GetFieldValue(CType(9, PCDLRN.ENUM_FIELD_TYPES), 0))
                    ' Command types 277 and 614 take I, J, K from field codes 112 to 114, every
                    ' other type from 16 to 18. Example: type 270 reads 16, 17 and 18.
                    Select Case CInt(cmd.Type)
                        Case 277, 614
                            PCDFeatureView.I = CDbl(cmd.GetFieldValue(CType(112, PCDLRN.ENUM_FIELD_TYPES), 0))
                            PCDFeatureView.J = CDbl(cmd.GetFieldValue(CType(113, PCDLRN.ENUM_FIELD_TYPES), 0))
                            PCDFeatureView.K = CDbl(cmd.GetFieldValue(CType(114, PCDLRN.ENUM_FIELD_TYPES), 0))
                        Case Else
                            PCDFeatureView.I = CDbl(cmd.GetFieldValue(CType(16, PCDLRN.ENUM_FIELD_TYPES), 0))
                            PCDFeatureView.J = CDbl(cmd.GetFieldValue(CType(17, PCDLRN.ENUM_FIELD_TYPES), 0))
                            PCDFeatureView.K = CDbl(cmd.GetFieldValue(CType(18, PCDLRN.ENUM_FIELD_TYPES), 0))
                    End Select
                Else
                    Throw New Exception("Current Cmd is not supported :" & cmd.Type.ToString())
                End If

                ' Extra values by type: 276 and 604 get an edge vector from codes 112 to 114, 277
                ' and 614 one from 337 to 339, and 270 and 612 the diameter D from code 34. Other
                ' types get none of these.
                Select Case CInt(cmd.Type)
                    Case 276, 604
                        PCDFeatureView.EdgevectorView = New VectorView(New Vektor3()) With {
                            .I = CDbl(cmd.GetFieldValue(CType(112, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .J = CDbl(cmd.GetFieldValue(CType(113, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .K = CDbl(cmd.GetFieldValue(CType(114, PCDLRN.ENUM_FIELD_TYPES), 0))}
                    Case 277, 614
                        PCDFeatureView.EdgevectorView = New VectorView(New Vektor3()) With {
                            .I = CDbl(cmd.GetFieldValue(CType(337, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .J = CDbl(cmd.GetFieldValue(CType(338, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .K = CDbl(cmd.GetFieldValue(CType(339, PCDLRN.ENUM_FIELD_TYPES), 0))}
                    Case 270, 612
                        PCDFeatureView.D = CDbl(cmd.GetFieldValue(CType(34, PCDLRN.ENUM_FIELD_TYPES), 0))
                End Select

                ' For 277 and 614 the surface vector comes from codes 16 to 18, the same codes
                ' that other types use for I, J, K above.
                Select Case CInt(cmd.Type)
                    Case 277, 614
                        PCDFeatureView.SurfacevectorView = New VectorView(New Vektor3()) With {
                            .I = CDbl(cmd.GetFieldValue(CType(16, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .J = CDbl(cmd.GetFieldValue(CType(17, PCDLRN.ENUM_FIELD_TYPES), 0)),
                            .K = CDbl(cmd.GetFieldValue(CType(18, PCDLRN.ENUM_FIELD_TYPES), 0))}
                End Select

                ' Cmd is set last, so it only refers to the command once every field above was
                ' read without error.
                PCDFeatureView.Cmd = cmd
            Catch ex As Exception
                MessageBox.Show(ex.Message, "PCDFeatureView - Command_ReadFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                SwitchCursor(Cursors.Arrow)
            End Try
        End Sub

        ''' <summary>
        ''' obj, when given, is taken as a feature name. Both R1 and R2 runout data and the internal
        ''' contour points end up in ContourPointsCollectionView, in that order.
        ''' </summary>
        Private Sub ReadESFFeature(obj As Object)
            Dim myMethodeName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_ReadESFFeature)}"
            ' esfDialogCmd stays Nothing unless the ESF dialog was opened; the Catch uses this to
            ' decide whether a close message must be sent.
            Dim esfDialogCmd As PCDLRN.Command = Nothing
            Try
                SwitchCursor(Cursors.Wait)
                ' Previous contour points and runout results are cleared first, so a failed read
                ' leaves no results of an older feature behind.
                Command_ResetContourPointsList.Execute("parameter")
                RunoutPointsCollectionView = Nothing

                ' Unlike ReadFeature, the part program is resolved inline here, and a failure
                ' throws straight into this method's Catch instead of showing a separate message.
                If PP Is Nothing Then
                    Dim mPcd As PCDLRN.Application = TryCast(Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                    If mPcd Is Nothing Then Throw New Exception("PCD is nothing")
                    PP = mPcd.ActivePartProgram
                    If PP Is Nothing Then Throw New Exception("PP is nothing")
                End If

                Dim cmds As PCDLRN.Commands = PP.Commands
                Dim cmd As PCDLRN.Command = Nothing
                If obj IsNot Nothing Then
                    Dim featureName As String = CStr(obj)
                    If featureName IsNot Nothing Then
                        ' When the named feature exists, the program's insertion point is set
                        ' after it.
                        cmd = cmds.Item(featureName)
                        If cmd IsNot Nothing Then
                            cmds.InsertionPointAfter(cmd)
                        End If
                    End If
                End If
                ' Falls back to the current command when obj is Nothing or the name was not found.
                If cmd Is Nothing Then
                    cmd = cmds.CurrentCommand
                End If
                If cmd Is Nothing Then Throw New Exception("cmd is nothing")

                Dim esfDialog As PCDLRN.DmisDialog = Nothing
                ' With OpenESFDialog set, the timer is enabled before Dialog2 opens the command's
                ' dialog, with esfDialog passed as Nothing.
                If CADSettingsView.OpenESFDialog Then
                    DispatcherTimer_ESFDialog.IsEnabled = True
                    esfDialogCmd = cmd
                    cmd.Dialog2(esfDialog)
                End If

                ' The "VWMP" toolkit string decides support: only values starting with "VW"
                ' proceed, and CmdESF and FeatureID are only set in that case. Compute runs on the
                ' command before its data are read below.
                VWMPType = CStr(cmd.GetToolkitData("VWMP"))
                If VWMPType.StartsWith("VW") Then
                    CmdESF = cmd
                    CmdESF.Compute()
                    FeatureID = cmd.ID
                Else
                    Throw New Exception("Current command is not of a ESF")
                End If

                Dim r1CadPointView As CADPointView = Nothing
                Dim r2CadPointView As CADPointView = Nothing
                Dim cadPointViewList As New List(Of CADPointView)
                Dim cadPointCollection As ObservableCollection(Of CADPointView)

                ' "VWAA" yields one point view from the VW_Point feature; the eight listed "VWB"
                ' types build a slice through the R1 runout point; any other "VW" value throws.
                Select Case VWMPType
                    Case "VWAA"
                        Dim vwPoint As New VW_Point()
                        vwPoint.Read_FromCommand_VWPointFeature(cmd, Nothing)
                        Dim pointView As New CADPointView(vwPoint.Feature)
                        cadPointViewList.Add(pointView)
                        cadPointCollection = New ObservableCollection(Of CADPointView)(cadPointViewList)
                        ' The default view of the new one-item collection becomes
                        ' ContourPointsCollectionView before Command_ComputeHits runs.
                        ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(cadPointCollection), ListCollectionView)
                        AddHandler ContourPointsCollectionView.CurrentChanged, Sub(sender As Object, e As EventArgs)
                                                                               End Sub
                        Command_ComputeHits.Execute("parameter")

                    Case "VWBA", "VWBD", "VWBF", "VWBH", "VWBK", "VWBM", "VWBN", "VWBP"
                        VWContourPoint = New VWContourPoint(VWMPType, Nothing)
                        VWContourPoint.Read_VWContourPoint_FromCommand(cmd, False)
                        ' The slice view is placed at the R1 runout point and oriented by its
                        ' plane vector, with the ESF command attached.
                        CADSliceView = New CadSliceView("SliceCADPoint",
                                                        VWContourPoint.R1RunoutPoint.Point.X, VWContourPoint.R1RunoutPoint.Point.Y, VWContourPoint.R1RunoutPoint.Point.Z,
                                                        VWContourPoint.R1RunoutPoint.PlaneVector.I, VWContourPoint.R1RunoutPoint.PlaneVector.J, VWContourPoint.R1RunoutPoint.PlaneVector.K,
                                                        cmd)

                        ' R1 is added to the list first and marked SLICECUT_POINT; its
                        ' RunoutPointView ties together the runout point, CmdESF and the new point
                        ' view.
                        If VWContourPoint.R1RunoutPoint IsNot Nothing Then
                            CADSliceView.R1 = New RunoutView()
                            r1CadPointView = New CADPointView("R1RunoutPoint",
                                                              VWContourPoint.R1RunoutPoint.Point.X, VWContourPoint.R1RunoutPoint.Point.Y, VWContourPoint.R1RunoutPoint.Point.Z,
                                                              VWContourPoint.R1RunoutPoint.PlaneVector.I, VWContourPoint.R1RunoutPoint.PlaneVector.J, VWContourPoint.R1RunoutPoint.PlaneVector.K,
                                                              cmd) With {.Status = ENUM_POINTSTATUS.SLICECUT_POINT}
                            cadPointViewList.Add(r1CadPointView)
                            CADSliceView.R1.RunoutPointFromFeatureView = New RunoutPointView(VWContourPoint.R1RunoutPoint, CmdESF, r1CadPointView)
                        End If

                        Select Case VWMPType
                            ' Only five of the eight types carry an R2; for "VWBF", "VWBH" and
                            ' "VWBK" the new slice view gets no R2.
                            Case "VWBA", "VWBD", "VWBM", "VWBN", "VWBP"
                                If VWContourPoint.R2RunoutPoint IsNot Nothing Then
                                    CADSliceView.R2 = New RunoutView()
                                    r2CadPointView = New CADPointView("R2RunoutPoint",
                                                                      VWContourPoint.R2RunoutPoint.Point.X, VWContourPoint.R2RunoutPoint.Point.Y, VWContourPoint.R2RunoutPoint.Point.Z,
                                                                      VWContourPoint.R2RunoutPoint.PlaneVector.I, VWContourPoint.R2RunoutPoint.PlaneVector.J, VWContourPoint.R2RunoutPoint.PlaneVector.K,
                                                                      cmd) With {.Status = ENUM_POINTSTATUS.SLICECUT_POINT}
                                    cadPointViewList.Add(r2CadPointView)
                                    CADSliceView.R2.RunoutPointFromFeatureView = New RunoutPointView(VWContourPoint.R2RunoutPoint, CmdESF, r2CadPointView)
                                End If
                        End Select

                        InternalContourPointsView = VWContourPoint.InternalPointsView
                        ' Internal points are appended after R1 and R2, so the list order is R1,
                        ' R2, then internal points. Items that are not ClsVWFeature or have Skip
                        ' set are left out.
                        For Each item As Object In InternalContourPointsView
                            Dim vwFeature As ClsVWFeature = TryCast(item, ClsVWFeature)
                            If vwFeature IsNot Nothing AndAlso Not vwFeature.Skip Then
                                cadPointViewList.Add(New CADPointView(vwFeature))
                            End If
                        Next

                        cadPointCollection = New ObservableCollection(Of CADPointView)(cadPointViewList)
                        ContourPointsCollectionView = TryCast(CollectionViewSource.GetDefaultView(cadPointCollection), ListCollectionView)
                        AddHandler ContourPointsCollectionView.CurrentChanged, Sub(sender As Object, e As EventArgs)
                                                                               End Sub
                        ' The slice view, now holding R1 and possibly R2, is passed as parameter
                        ' to Command_FindCADSlicePointOnCAD.
                        Command_FindCADSlicePointOnCAD.Execute(CADSliceView)

                    Case Else
                        Throw New Exception("Selected ESF is not supported : " & VWMPType)
                End Select

                ' On success the dialog opened above is closed by a message carrying CmdESF and
                ' the PCD process handle.
                If CADSettingsView.OpenESFDialog Then
                    Dim myMessage As New CloseESFDialog(CmdESF, Get_PCDProcessHandle())
                    WeakReferenceMessenger.Default.Send(Of CloseESFDialog)(myMessage)
                End If
                SwitchCursor(Cursors.Arrow)
            Catch ex As Exception
                SwitchCursor(Cursors.Arrow)
                ' Only when the dialog was opened: the timer is switched off and the close message
                ' uses the command saved before the failure, since CmdESF may not have been set
                ' yet.
                If esfDialogCmd IsNot Nothing Then
                    DispatcherTimer_ESFDialog.IsEnabled = False
                    WeakReferenceMessenger.Default.Send(Of CloseESFDialog)(New CloseESFDialog(esfDialogCmd, Get_PCDProcessHandle()))
                End If
                MessageBox.Show(ex.Message, myMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' ReadESFFeature fetches the part program itself but reads the settings view first.
        ''' </summary>
        Private Function CanExecute() As Boolean
            ' True once a settings view exists; ReadFeature and ReadESFFeature both access
            ' CADSettingsView without their own check.
            Return CADSettingsView IsNot Nothing
        End Function

#End Region


#Region "Command Methods Compute(PDCMV)"

        ''' <summary>
        ''' True as soon as UidGroupCADPolyLinesOnSurface holds any value, whatever its content.
        ''' </summary>
        Private Function HasCadPolyLinesOnSurface() As Boolean
            If UidGroupCADPolyLinesOnSurface IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Runs Command_DeleteCommands first, then empties the CAD point collection and reassigns
        ''' its default view. When the collection is Nothing, only the delete runs.
        ''' </summary>
        Private Sub ResetCADPointList()
            Try
                Command_DeleteCommands.Execute("parameter")
                If CadPointObservableCollection IsNot Nothing Then
                    CadPointObservableCollection.Clear()
                    CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointObservableCollection), ListCollectionView)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ResetCADPointList()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#End Region

#Region "Methods"


        ''' <summary>
        ''' Findet den Runout-Punkt, der am dichtesten zur Schnittebene des zu untersuchenden Features liegt.
        ''' Es wird die Entfernung, mit der die Schnittebene verlängert wird (MaxCadSearch in Richtung Oberflächenvektor)
        ''' benötigt.
        ''' </summary>
        ''' <param name="_RunoutPointFromFeatureToAnalyze"></param>
        ''' <param name="_RunoutPointViewList"></param>
        ''' <returns></returns>
        Private Function FindRunoutPointClosestToPlane(_RunoutPointFromFeatureToAnalyze As oRunoutPoint, _RunoutPointViewList As List(Of RunoutPointView)) As RunoutPointView
            ' The result stays Nothing when the list is empty, no candidate passes the angle test,
            ' or an error occurs.
            Dim myRunoutPointView As RunoutPointView = Nothing
            Try


                'Runout-Punkt entspricht Punkt auf der Oberfläche, dadurch wird der Oberflächenvektor auch als Richtung der Ebene festgesetzt.
                Dim myVectorRunoutPoint As Vektor3 = _RunoutPointFromFeatureToAnalyze.SurfaceVector
                ' The plane is moved MaxCadSearch along the surface vector and uses that vector as
                ' normal. Example: point (0,0,0), vector (0,0,1), MaxCadSearch 5 gives a plane
                ' through (0,0,5) with normal (0,0,1).
                Dim myPlane As New Plane(_RunoutPointFromFeatureToAnalyze.Point + MaxCadSearch * myVectorRunoutPoint, myVectorRunoutPoint)
                ' Start value -999: a candidate whose distance is below -999 is never chosen, and
                ' each later candidate must reach at least the best distance so far.
                Dim minDistancePlane As Double = -999

                'wenn vorder- UND hinterkante (bei KL GT < dF)
                If CADSliceView.R1 IsNot Nothing AndAlso CADSliceView.R1.RunoutPointFromFeatureView IsNot Nothing AndAlso
                    CADSliceView.R2 IsNot Nothing AndAlso CADSliceView.R2.RunoutPointFromFeatureView IsNot Nothing Then

                    ' The flip check runs only when both R1 and R2 have runout point views; it
                    ' compares R1's surface vector with R2's edge vector.
                    Dim r1SchnittvektorOberflaeche As Vektor3 = CADSliceView.R1.RunoutPointFromFeatureView.RunoutPoint.SurfaceVector
                    Dim r2SchnittvektorKante As Vektor3 = CADSliceView.R2.RunoutPointFromFeatureView.RunoutPoint.EdgeVector
                    Dim winkel = WinkelZwischen(r1SchnittvektorOberflaeche, r2SchnittvektorKante)
                    'Vektor umkehren, wenn er um mehr als 90 Grad zwischen Kante und Oberflaeche schwenkt
                    If winkel > 90 Then
                        ' Flipped case of the example above: plane through (0,0,-5) with normal
                        ' (0,0,-1).
                        myPlane = New Plane(_RunoutPointFromFeatureToAnalyze.Point + MaxCadSearch * (-myVectorRunoutPoint), -myVectorRunoutPoint)
                    End If
                End If

                'Distancefrom plane
                For Each runoutPointView As RunoutPointView In _RunoutPointViewList

                    'selected R-Point
                    Dim distancePlane As Double = DistancePointPlane(runoutPointView.RunoutPoint.Point, myPlane)
                    'Auch distancePlane als Eigenschaft zum aktuellen CADPoint hinzufügen
                    runoutPointView.CADPointView.DistancePlane = distancePlane


                    ' The angle test uses the unflipped surface vector. Because of >=, the loop
                    ' ends with the largest distance and a later candidate wins a tie. Example:
                    ' distances -3, -1 and 2, all within the angle limit, select the one with 2.
                    If (WinkelZwischen(runoutPointView.RunoutPoint.SurfaceVector, myVectorRunoutPoint) <= SharedSettingsView.MaxSurfaceAngleDeviation AndAlso
                            distancePlane >= minDistancePlane) Then

                        myRunoutPointView = runoutPointView
                        minDistancePlane = distancePlane
                    End If

                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointClosestToPlane()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myRunoutPointView
        End Function

        ''' <summary>
        ''' Findet den Runout-Punkt, der deren gemessener P-Punkt den geringsten DistancePlane-Wert hat 
        ''' ist in Partial-Class-MainmenuViewmodel, damit von anderen Viewmodels Aufrufbar
        ''' </summary>
        ''' <param name="_RunoutPointViewList"></param>
        ''' <returns></returns>
        Private Shared Function FindRunoutPointWithClosestDistanceToEdge(_RunoutPointViewList As List(Of RunoutPointView)) As RunoutPointView
            ' Picks the entry whose CAD point view lies nearest to its own runout point; entries
            ' without a CAD point view are skipped, and an empty or fully skipped list gives
            ' Nothing.
            Dim myRunoutPointView As RunoutPointView = Nothing
            Try

                ' Start value 999: a distance of 999 or more is never chosen, and the strict
                ' comparison keeps the first of equal distances.
                Dim minDistanceEdge As Double = 999

                For Each runoutPointView As RunoutPointView In _RunoutPointViewList
                    If runoutPointView.CADPointView Is Nothing Then Continue For

                    Dim currentCadPointView As CADPointView = runoutPointView.CADPointView
                    ' Length of the difference vector. Example: difference (1,2,2) gives 3.
                    Dim distanceFromMeasuredPointToEdge = (currentCadPointView.Point - runoutPointView.Point).Lenght
                    If distanceFromMeasuredPointToEdge < minDistanceEdge Then
                        minDistanceEdge = distanceFromMeasuredPointToEdge
                        myRunoutPointView = runoutPointView
                    End If

                Next

            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - FindRunoutPointWithClosestDistanceToEdge()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myRunoutPointView
        End Function
        ''' <summary>
        ''' um an dere Stelle die skalaren Ergebnisse der Auswertemessprinzipien abzufragen
        ''' </summary>
        ''' <returns></returns>
        Public Function MessprinzipReadFromCommand() As String
            ' Returns Nothing when no CmdESF has been read, when the toolkit string does not start
            ' with "VW", or on error. The string is read again from the command instead of taken
            ' from VWMPType.
            Dim myReturnValue As String = Nothing
            Try
                If CmdESF Is Nothing Then Return myReturnValue

                Dim myVWMPType As String = CStr(CmdESF.GetToolkitData("VWMP"))
                If myVWMPType.StartsWith("VW") Then myReturnValue = myVWMPType
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADPointView - MessprinzipReadFromCommand()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return myReturnValue
        End Function
        ''' <summary>
        ''' Only wraps the keys and command in a SendKeys message and sends it; registered
        ''' recipients do the actual work.
        ''' </summary>
        Private Sub SendKeys(_Keys As String, _cmd As PCDLRN.Command)
            Dim myMethodeName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(SendKeys)}"
            Try

                Dim myMessage As SendKeys = New SendKeys(_Keys, _cmd)

                WeakReferenceMessenger.Default.Send(Of SendKeys)(myMessage)

            Catch ex As Exception
                Show(ex.Message, myMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Takes the PCDLRN application from the "AppPcd" application resource. On failure it shows
        ''' a message and returns Nothing instead of throwing, so callers must check the result.
        ''' </summary>
        Private Function GetPartProgramm() As PCDLRN.PartProgram
            Dim myMethodeName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(GetPartProgramm)}"
            Dim myPP As PCDLRN.PartProgram = Nothing
            Try

                Dim mPcd As PCDLRN.Application = TryCast(Application.Current.TryFindResource("AppPcd"), PCDLRN.Application)
                If mPcd Is Nothing Then Throw New Exception("PCD Is Nothing")

                myPP = mPcd.ActivePartProgram
                If myPP Is Nothing Then Throw New Exception("Pp Is Nothing")

            Catch ex As Exception
                Show(ex.Message, myMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return myPP
        End Function

        ''' <summary>
        ''' Fetches the part program anew on each call and neither reads nor updates the cached PP.
        ''' </summary>
        Private Function GetCurrentCommand() As PCDLRN.Command
            Dim myMethodeName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(GetCurrentCommand)}"
            Dim myCommand As PCDLRN.Command = Nothing
            Try
                Dim myPartProgramm As PCDLRN.PartProgram = GetPartProgramm()
                If myPartProgramm Is Nothing Then Return Nothing

                myCommand = myPartProgramm.Commands.CurrentCommand
            Catch ex As Exception
                Show(ex.Message, myMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return myCommand
        End Function

        ''' <summary>
        ''' Sets the cursor on the main window when one is known, and DoEvents lets it show before
        ''' the blocking work that follows. The message is sent in either case to the registered
        ''' recipients.
        ''' </summary>
        Private Sub SwitchCursor(_Cursor As Cursor)
            Dim myMethodeName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(SwitchCursor)}"
            Try

                If MyMainWindow IsNot Nothing Then
                    MyMainWindow.Cursor = _Cursor
                    Forms.Application.DoEvents()
                End If
                Dim myMessage As New SwitchCursor(_Cursor)

                WeakReferenceMessenger.Default.Send(Of SwitchCursor)(myMessage)

            Catch ex As Exception
                Show(ex.Message, myMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "INotifyPropertyChanged"

        ''' <summary>
        ''' CallerMemberName fills in the calling member's name when the method is called without an
        ''' argument, for example from a property setter.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region


#End Region

#Region "private fields"
#End Region


    End Class 'class CadAccessPlungedHole
End Namespace 'namespace
