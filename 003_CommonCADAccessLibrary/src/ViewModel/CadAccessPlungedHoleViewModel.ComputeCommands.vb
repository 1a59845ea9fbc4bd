' Exposes the view model's commands as lazily built RelayCommand properties: each getter creates
' its command once, caches it in a backing field and returns that same instance on later reads.
' One pair of commands writes the CAD polylines on the surface into the PCD program as nested
' groups at the current command, and later deletes that outer group again. The slice command
' searches the R1 runout point, and for some measuring point types also R2, either at the feature
' location or on the CAD. It then runs Command_ComputeHits, which gathers R1, R2 and each contour
' point's computed CAD point into one list and derives the maximum distance and the update status
' from it. The remaining commands bind methods of the class directly.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Diagnostics
Imports System.ComponentModel.DataAnnotations
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports Common.PCDWrapper
Imports PCDLRN
Imports Common.CADAccessLibrary.Enumerations
Imports Common.Localization.LNG

Namespace ViewModel

  Partial Public Class CadAccessPlungedHoleViewModel
    Implements INotifyPropertyChanged


#Region "Commands Group schreiben"


    ''' <summary>
    ''' Writes one outer group with ID _GroupIDCadPolyLinesOnSurface at the current command. Inside
    ''' it, each polyline of CadPolyLinesOnSurfaceListCollectionView gets its own group, named by
    ''' the polyline's ID, that holds one vector point per CAD point. The outer ClsUID is kept in
    ''' UidGroupCADPolyLinesOnSurface so that Command_PCDRemoveCadPolyLinesOnSurfaceGroup can delete
    ''' it later. CanExecute always returns True.
    ''' </summary>
    Public ReadOnly Property Command_WriteCadPolyLinesOnSurface As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_WriteCadPolyLinesOnSurface Is Nothing Then
          _Command_WriteCadPolyLinesOnSurface = New BasisKlassen.RelayCommand.RelayCommand(
        Sub(obj)
          ' Used only as the caption of the warning box. It names CadAccessViewModel, not this
          ' class.
          Dim sProcedureName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_WriteCadPolyLinesOnSurface)}"

          Try
            ' The wait cursor is reset after success, on a cancelled dialog and in the catch.
            SwitchCursor(Cursors.Wait)

            ' This command is the insertion point. Each create or close call returns the command
            ' after which the next one goes, so pacdcmnd is reassigned as the cursor moves
            ' forward.
            Dim pacdcmnd As PCDLRN.Command = GetCurrentCommand()

            'PCD Dialog wurde abgebrochen
            If pacdcmnd Is Nothing Then
              SwitchCursor(Cursors.Arrow)
              Return
            End If

            ' Overwrites any earlier reference, so after a second run the remove command only
            ' reaches the group written last.
            UidGroupCADPolyLinesOnSurface = New ClsUID(pacdcmnd)
            pacdcmnd = UidGroupCADPolyLinesOnSurface.CreateAndWriteGroupToPCD(pacdcmnd, _GroupIDCadPolyLinesOnSurface)


            For Each oWCADPolyLineOnSurface As ClsWrapperCADPolyLineOnSurface In CadPolyLinesOnSurfaceListCollectionView

              ' A new ClsUID is built on the current cursor command. Because the outer group stays
              ' open until after the loop, each polyline group lies between the outer group's
              ' start and its end.
              Dim UidGroupCadPolyLineOnSurface As ClsUID = New ClsUID(pacdcmnd)
              Dim idGroupCadPolyLineOnSurface As String = $"{oWCADPolyLineOnSurface.ID}"
              pacdcmnd = UidGroupCadPolyLineOnSurface.CreateAndWriteGroupToPCD(pacdcmnd, idGroupCadPolyLineOnSurface)

              For Each oWCadPointOnSurface As ClsWrapperCadPointOnSurface In oWCADPolyLineOnSurface.WCadPoints
                ' pacdcmnd is not reassigned while the points are written. Closing the polyline
                ' group afterwards places the cursor behind that group's end command.
                oWCadPointOnSurface.VP.SchreibeVektorpunkt(pacdcmnd, oWCadPointOnSurface.ID)
              Next
              ' Moving the cursor behind this group's end makes the next polyline's group follow
              ' this one instead of opening inside it.
              pacdcmnd = UidGroupCadPolyLineOnSurface.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()


            Next


            ' The outer group is closed last so that all polyline groups lie inside it. The
            ' returned command is not needed any more.
            UidGroupCADPolyLinesOnSurface.Group.CloseGroupAndPositionCursonBehindEndGroupCommand()


            ' There is no Finally block here, so the cancel path, the success path and the catch
            ' each reset the cursor themselves.
            SwitchCursor(Cursors.Arrow)

          Catch ex As Exception
            SwitchCursor(Cursors.Arrow)
            MessageBox.Show(ex.Message, sProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)

          End Try

        End Sub,
          Function() True)
        End If

        Return _Command_WriteCadPolyLinesOnSurface
      End Get
    End Property


    ''' <summary>
    ''' Deletes the outer group written by Command_WriteCadPolyLinesOnSurface and clears the field.
    ''' CanExecute follows HasCadPolyLinesOnSurface and not whether a group was written. If the
    ''' field is Nothing, reading Group throws, and the catch shows that as a warning.
    ''' </summary>
    Public ReadOnly Property Command_PCDRemoveCadPolyLinesOnSurfaceGroup As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_PCDRemoveCadPolyLinesOnSurfaceGroup Is Nothing Then
          _Command_PCDRemoveCadPolyLinesOnSurfaceGroup = New BasisKlassen.RelayCommand.RelayCommand(
          Sub(obj)
            Dim sProcedureName As String = $"{NameOf(CadAccessViewModel)} - {NameOf(Command_PCDRemoveCadPolyLinesOnSurfaceGroup)}"

            Try
              SwitchCursor(Cursors.Wait)

              UidGroupCADPolyLinesOnSurface.Group.Delete()
              ' Because the field is cleared, running the command again lands in the catch instead
              ' of deleting the same group a second time.
              UidGroupCADPolyLinesOnSurface = Nothing

              SwitchCursor(Cursors.Arrow)

            Catch ex As Exception
              SwitchCursor(Cursors.Arrow)
              MessageBox.Show(ex.Message, sProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

          End Sub,
            Function(obj) HasCadPolyLinesOnSurface)
        End If

        Return _Command_PCDRemoveCadPolyLinesOnSurfaceGroup
      End Get
    End Property

#End Region


#Region "Find CAD Slice Point On CAD Commands"

    ''' <summary>
    ''' Searches the runout points of the CADSliceView property (obj is not used) and then hands the
    ''' slice to Command_ComputeHits. Only the eight listed measuring point types are accepted. Any
    ''' other type throws, and the catch shows the message, so no runout point is set and no hits
    ''' are computed.
    ''' </summary>
    Public ReadOnly Property Command_FindCADSlicePointOnCAD As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_FindCADSlicePointOnCAD Is Nothing Then
          _Command_FindCADSlicePointOnCAD = New BasisKlassen.RelayCommand.RelayCommand(
      Sub(obj)

        Try

          ' Stays Nothing unless a search succeeds. The check after the first Select uses it to
          ' decide whether R1 is missing.
          Dim oRunoutPoint As oRunoutPoint = Nothing
          Dim oRunoutPointFromFeature As oRunoutPoint = CADSliceView.R1.RunoutPointFromFeatureView.RunoutPoint
          Dim oFeatureCADPoint As CADPointView = CADSliceView.R1.RunoutPointFromFeatureView.CADPointView
          Dim eSTATUS_RUNOUTPOINT As ENUM_STATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.UNKNOWN

          Select Case VWMPType

            Case "VWBA", "VWBD", "VWBF", "VWBK", "VWBH", "VWBM", "VWBN", "VWBP"

              '----------------------------------------------------------------------------------------------------------------------------------------------------
              'Ist der Punkt gestochen (bsp. Nut)
              '    Bei VWBA / VW VWBD:
              'Nein
              '    - Item1 + Item2
              'Ja. bsp. VWBP:
              '    - Hier kann der Punkt z.Z. nur an der selben Position wie der Feature Punkt liegen. Deshalb: Feature_Point_X_Y_Z
              '    - aktueller Punkt:Abstand_Point_01/02_X_Y_Z
              '    - Ablagewert_Point_01/ 02_Status
              '    - Wert_Point_01/02_Status
              'Ist der Punkt gestochen (bsp. Nut)
              'Ja
              'Nein

              oRunoutPoint = FindRunoutpointAtFeatureLocation(oRunoutPointFromFeature, CADSliceView, False)

              ' A point found at the feature location is only kept if the angle check below does
              ' not reject it.
              If oRunoutPoint IsNot Nothing Then

                Dim oPointRunout As Common.Math.WAI.Point = oRunoutPoint.Point
                Dim oPointDP1 As Common.Math.WAI.Point = VWContourPoint.DP1.ACTL.Point
                Dim oPointDP2 As Common.Math.WAI.Point = VWContourPoint.DP2.ACTL.Point
                ' E runs from the actual DP1 to the candidate runout point. It is the reference
                ' direction for the angle check.
                Dim E As Common.Math.WAI.Vektor3 = (oPointRunout - oPointDP1).ToVector
                'Winkel zwischen Vektor E zu DP1 nach Runout und DP1 Soll -> neuer Vektor DP1 neu
                Dim giWinkel As Integer = CInt(Common.Math.WAI.Structures.Vektor3.WinkelZwischen(Common.Math.WAI.Structures.Vektor3.GetOrthoganalProjectedVector((oPointDP1 - oPointDP2).ToVector, E), E))
                ' CInt rounds the angle to whole degrees, using banker's rounding. Anything up to
                ' 0.5° therefore counts as 0 and discards the feature-location point, and the CAD
                ' search below runs instead. 179.6° rounds to 180 and, like every other angle,
                ' keeps the point.
                Select Case giWinkel
                  Case 0
                    'Wenn der Kontorpunkt gestochen ist, dann setze den nch RunoutPoint_R1 auf 'Nothing'
                    oRunoutPoint = Nothing
                  Case 180
                End Select
              End If

              ' The status records which path produced R1. It is set to IS_FOUND_ON_CAD even if
              ' the CAD search returns Nothing, but in that case the block below is skipped and
              ' the status is never stored.
              If oRunoutPoint Is Nothing Then
                oRunoutPoint = FindRunoutPointOnCADModifiedRefactored(oRunoutPointFromFeature, oFeatureCADPoint)
                eSTATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.IS_FOUND_ON_CAD
              Else
                eSTATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.IS_PIERCED_AT_FEATURE_LOCATION
              End If

              If oRunoutPoint IsNot Nothing Then
                ' Wraps the found point together with CmdESF. The status is stored both on the
                ' slice's R1 and on the view model's R1RunoutPointStatus.
                CADSliceView.R1.RunoutPointFromCADView = New RunoutPointView(oRunoutPoint, CmdESF, Nothing)
                ' The slice point writes R1's CAD point (XYZ file, vector point, update).
                CADSliceView.XFromCAD = CADSliceView.R1.XFromCAD
                CADSliceView.YFromCAD = CADSliceView.R1.YFromCAD
                CADSliceView.ZFromCAD = CADSliceView.R1.ZFromCAD
                CADSliceView.IFromCAD = CADSliceView.R1.IFromCAD
                CADSliceView.JFromCAD = CADSliceView.R1.JFromCAD
                CADSliceView.KFromCAD = CADSliceView.R1.KFromCAD
                CADSliceView.R1.RunoutPointStatus = eSTATUS_RUNOUTPOINT
                R1RunoutPointStatus = eSTATUS_RUNOUTPOINT
              End If

            Case Else
              Throw New Exception($"Not yet supported: {VWMPType}")

          End Select


          ' Both operands are the same test, so this fires when R1 was not found. It marks the
          ' slice and the update status as missing R1 and stops before R2 and before any hit
          ' computation.
          If oRunoutPoint Is Nothing AndAlso oRunoutPoint Is Nothing Then
            CADSliceView.Status = ENUM_POINTSTATUS.MISSING_R1RUNOUTPOINT
            Me.UpdateStatus = ENUM_UPDATE_STATUS.MISSING_RUNOUTPOINT_R1

            Exit Sub
          End If

          Select Case VWMPType
            ' Only five of the eight types need R2. VWBF, VWBK and VWBH go straight to hit
            ' computation with R1 alone.
            Case "VWBA", "VWBD", "VWBM", "VWBN", "VWBP"

              Dim oFeatureCADPoint2 As CADPointView = CADSliceView.R2.RunoutPointFromFeatureView.CADPointView
              Dim oRunoutPointFromFeature2 As oRunoutPoint = CADSliceView.R2.RunoutPointFromFeatureView.RunoutPoint
              ' Subtracts R1's delta from the R2 feature point before searching. For example, with
              ' R1 delta (0.2, 0, -0.1) the R2 feature point (10, 5, 3) is searched from (9.8, 5,
              ' 3.1).
              With oRunoutPointFromFeature2
                .Point -= CADSliceView.R1.RunoutPointDeltaView.Point
              End With

              Dim oRunoutPoint2 As oRunoutPoint = FindRunoutpointAtFeatureLocation(oRunoutPointFromFeature2, CADSliceView, False)

              ' Uses the same fallback to the CAD search as R1, but without the angle check, so
              ' any hit at the feature location is kept.
              If oRunoutPoint2 Is Nothing Then
                oRunoutPoint2 = FindRunoutPointOnCADModifiedRefactored(oRunoutPointFromFeature2, oFeatureCADPoint2)
                eSTATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.IS_FOUND_ON_CAD
              Else
                eSTATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.IS_PIERCED_AT_FEATURE_LOCATION
              End If

              If oRunoutPoint2 IsNot Nothing Then
                CADSliceView.R2.RunoutPointFromCADView = New RunoutPointView(oRunoutPoint2, CmdESF, Nothing)
                CADSliceView.R2.RunoutPointStatus = eSTATUS_RUNOUTPOINT
                Me.R2RunoutPointStatus = eSTATUS_RUNOUTPOINT
              Else
                CADSliceView.Status = ENUM_POINTSTATUS.MISSING_R2RUNOUTPOINT
                Me.UpdateStatus = ENUM_UPDATE_STATUS.MISSING_RUNOUTPOINT_R2

                Exit Sub
              End If
          End Select

          ' Passes the slice as the parameter. Command_ComputeHits casts it back with TryCast and
          ' hands it to each contour point.
          Command_ComputeHits.Execute(CADSliceView)

        Catch ex As Exception
          MessageBox.Show(ex.Message, "CADAccessViewModel - Command_FindCADSlicePointOnCAD()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
      End Sub,
           Function() True)
        End If

        Return _Command_FindCADSlicePointOnCAD
      End Get
    End Property

#End Region

#Region "Reset CADPointlist Commands"

    ''' <summary>
    ''' The reset commands each bind a method of the class, and their CanExecute always returns
    ''' True.
    ''' </summary>
    Public ReadOnly Property Command_ResetCADPointList As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_ResetCADPointList Is Nothing Then
          _Command_ResetCADPointList = New BasisKlassen.RelayCommand.RelayCommand(
                      AddressOf ResetCadPointList,
                      Function() True)
        End If

        Return _Command_ResetCADPointList
      End Get
    End Property

    Public ReadOnly Property Command_ResetContourPointsList As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_ResetContourPointsList Is Nothing Then
          _Command_ResetContourPointsList = New BasisKlassen.RelayCommand.RelayCommand(
                      AddressOf ResetContourPointsList,
                      Function() True)
        End If

        Return _Command_ResetContourPointsList
      End Get
    End Property

    Public ReadOnly Property Command_ResetCADPointsListForAllFeaturePoints As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_ResetCADPointsListForAllFeaturePoints Is Nothing Then
          _Command_ResetCADPointsListForAllFeaturePoints = New BasisKlassen.RelayCommand.RelayCommand(
                      AddressOf ResetCADPointsListForAllFeaturePoints,
                      Function() True)
        End If

        Return _Command_ResetCADPointsListForAllFeaturePoints
      End Get
    End Property

#End Region


#Region "Compute Hits"

    '----------------------------------------------------------------------------------
    ' Es wir die Funktionalität wie in Hauptprocessor angewende um REwurf und WAndreal zu berechnen
    '----------------------------------------------------------------------------------
    Public ReadOnly Property Command_ComputeHits As BasisKlassen.RelayCommand.RelayCommand
      Get
        ' Rebuilds CadPointsListCollectionView for the slice and decides whether the feature may
        ' be updated. CanExecute always returns True.
        If _Command_ComputeHits Is Nothing Then
          _Command_ComputeHits = New BasisKlassen.RelayCommand.RelayCommand(
              Sub(obj)

                ' The cursor is set through CursorView here, and the Finally block resets it on
                ' every path.
                CursorView = Cursors.Wait

                Try

                  ' oCADSliceView is only passed on to each contour point's ComputeHit. The R1 and
                  ' R2 entries below read the CADSliceView property instead.
                  Dim oCADSliceView As CadSliceView = TryCast(obj, CadSliceView)

                  ' Clearing the view first means that an exception before the new view is
                  ' assigned leaves the list empty rather than showing stale points.
                  CadPointsListCollectionView = Nothing

                  Dim bENUM_POINTSTATUS_MISSING_R1RUNOUTPOINT As Boolean = False

                  Dim CADPointListView As List(Of CADPointView) = New List(Of CADPointView)
                  ' -999 starts below any real distance. If nothing contributes,
                  ' MaxDistanceESFToCAD becomes -999 and stays below any positive threshold.
                  Dim maxVWDistanceView As Double = -999

                  'Am Anfang wer hinzugefügt: Beide Punkte hinzufügen: R1 und R2
                  If CADSliceView IsNot Nothing Then

                    ' R1 is added first, labelled "R1", with its delta components; the delta's
                    ' length is both its distance and a candidate for the maximum. For example,
                    ' delta (0.3, 0.4, 0) gives 0.5. RunoutPointFromCADView must be set whenever
                    ' the delta exists, otherwise the constructor call throws into the catch.
                    If CADSliceView.R1 IsNot Nothing AndAlso CADSliceView.R1.RunoutPointDeltaView IsNot Nothing Then
                      Dim dDistanceR1 As Double = CADSliceView.R1.RunoutPointDeltaView.Point.Lenght
                      If maxVWDistanceView < dDistanceR1 Then maxVWDistanceView = dDistanceR1
                      Dim R1CADPointView As New CADPointView(CADSliceView.R1.RunoutPointFromCADView.Name,
                                                             CADSliceView.R1.RunoutPointFromCADView.Point,
                                                             CADSliceView.R1.RunoutPointFromCADView.SurfaceVectorView.Vector, CmdESF)
                      R1CADPointView.DesiredPoint = "R1"

                      R1CADPointView.dX = CADSliceView.R1.RunoutPointDeltaView.Point.X
                      R1CADPointView.dY = CADSliceView.R1.RunoutPointDeltaView.Point.Y
                      R1CADPointView.dZ = CADSliceView.R1.RunoutPointDeltaView.Point.Z
                      R1CADPointView.DistanceToFeature = CADSliceView.R1.RunoutPointDeltaView.Point.Lenght
                      CADPointListView.Add(R1CADPointView)

                    End If

                    ' R2 is handled the same way as R1 and is listed after it.
                    If CADSliceView.R2 IsNot Nothing AndAlso CADSliceView.R2.RunoutPointDeltaView IsNot Nothing Then
                      Dim dDistanceR2 As Double = CADSliceView.R2.RunoutPointDeltaView.Point.Lenght
                      If maxVWDistanceView < dDistanceR2 Then maxVWDistanceView = dDistanceR2
                      Dim R2CADPointView As New CADPointView(CADSliceView.R2.RunoutPointFromCADView.Name,
                                                             CADSliceView.R2.RunoutPointFromCADView.Point,
                                                             CADSliceView.R2.RunoutPointFromCADView.SurfaceVectorView.Vector, CmdESF)
                      R2CADPointView.DesiredPoint = "R2"

                      R2CADPointView.dX = CADSliceView.R2.RunoutPointDeltaView.Point.X
                      R2CADPointView.dY = CADSliceView.R2.RunoutPointDeltaView.Point.Y
                      R2CADPointView.dZ = CADSliceView.R2.RunoutPointDeltaView.Point.Z
                      R2CADPointView.DistanceToFeature = CADSliceView.R2.RunoutPointDeltaView.Point.Lenght
                      CADPointListView.Add(R2CADPointView)

                    End If
                  End If


                  ' Each contour point receives CADPointListView before its hit is computed. At
                  ' that moment the list holds R1, R2 and the points computed earlier in this
                  ' loop. An item that is not a CADPointView leaves the cast Nothing and throws
                  ' into the catch.
                  For Each oContourPointItem As Object In ContourPointsCollectionView
                    Dim oCADPointFromContourPoint As CADPointView = TryCast(oContourPointItem, CADPointView)
                    oCADPointFromContourPoint.ComputedCADPoinViewList = CADPointListView
                    oCADPointFromContourPoint.Command_ComputeHit.Execute(oCADSliceView)

                    ' A single contour point with status UNKNOWN or MISSING_R1RUNOUTPOINT blocks
                    ' the update after the loop. Other statuses do not block it.
                    Select Case oCADPointFromContourPoint.Status
                      Case ENUM_POINTSTATUS.UNKNOWN, ENUM_POINTSTATUS.MISSING_R1RUNOUTPOINT
                        'Nur dann einen blockieren
                        bENUM_POINTSTATUS_MISSING_R1RUNOUTPOINT = True
                    End Select

                    If oCADPointFromContourPoint.ComputedPointOnCAD IsNot Nothing Then
                      CADPointListView.Add(oCADPointFromContourPoint.ComputedPointOnCAD)
                      ' Points whose names contain "_01" or "_02" are listed but left out of the
                      ' maximum. For example, "P_01" is skipped and "P_03" is counted.
                      If Not oCADPointFromContourPoint.Name.Contains("_01") AndAlso Not oCADPointFromContourPoint.Name.Contains("_02") Then
                        If oCADPointFromContourPoint.ComputedPointOnCAD.DistanceToFeature > maxVWDistanceView Then
                          maxVWDistanceView = oCADPointFromContourPoint.ComputedPointOnCAD.DistanceToFeature
                        End If
                      End If
                    End If

                  Next

                  ' Copying the list into an ObservableCollection gives a default view that WPF
                  ' creates as a ListCollectionView, which is what the cast expects.
                  Dim ov As ObservableCollection(Of CADPointView) = New ObservableCollection(Of CADPointView)(CADPointListView)

                  CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(ov), ListCollectionView)

                  If bENUM_POINTSTATUS_MISSING_R1RUNOUTPOINT = False Then
                    'Es darf nur noch zurückgesetzt, wenn gar kein Punkt ohne R1 zurückgesetzt wurde, also wenn es überhaubt kein Kontur gibt..

                    UpdateButtonVisibility = Visibility.Visible
                    ' Formatting with F3 and parsing back rounds to three decimals: 0.12345
                    ' becomes 0.123. Both steps use the current culture, so the round trip
                    ' matches. A value equal to the threshold gives CAN_UPDATE.
                    MaxDistanceESFToCAD = CDbl($"{maxVWDistanceView:F3}")
                    If MaxDistanceESFToCAD > CADSettingsView.MaxDistanceESFToCAD Then
                      UpdateStatus = ENUM_UPDATE_STATUS.SHOULD_UPDATE
                    Else
                      UpdateStatus = ENUM_UPDATE_STATUS.CAN_UPDATE
                    End If
                  Else
                    ' A status set earlier, such as MISSING_RUNOUTPOINT_R1 from the slice command,
                    ' is kept. Only UNKNOWN is replaced.
                    If UpdateStatus = ENUM_UPDATE_STATUS.UNKNOWN Then
                      'Mit CANNOT_UPDATE wird verhindert, dass überhaupt ein Update durchgeführt werden kann
                      UpdateStatus = ENUM_UPDATE_STATUS.CANNOT_UPDATE
                    End If

                    UpdateButtonVisibility = Visibility.Collapsed
                  End If


                Catch ex As Exception
                  ' The reset here is repeated by the Finally block, so the cursor is back to the
                  ' arrow before and after the message box.
                  CursorView = Cursors.Arrow
                  MessageBox.Show(ex.Message, "CADAccessViewModel - Command_ComputeHits()", MessageBoxButton.OK, MessageBoxImage.Warning)

                Finally
                  CursorView = Cursors.Arrow
                End Try
              End Sub,
            Function() True)
        End If

        Return _Command_ComputeHits
      End Get
    End Property

#End Region

#Region "Update Feature"

    ''' <summary>
    ''' The update, write and delete commands bind methods of the class. Their CanExecute always
    ''' returns True, so the commands themselves never disable these buttons.
    ''' </summary>
    Public ReadOnly Property Command_UpdateFeature As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_UpdateFeature Is Nothing Then
          _Command_UpdateFeature = New BasisKlassen.RelayCommand.RelayCommand(
             AddressOf UpdateFeature,
             Function() True)
        End If

        Return _Command_UpdateFeature
      End Get
    End Property


    Public ReadOnly Property Command_WriteCadPoints As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_WriteCadPoints Is Nothing Then
          _Command_WriteCadPoints = New BasisKlassen.RelayCommand.RelayCommand(
             AddressOf WriteCADPoints,
             Function() True)
        End If

        Return _Command_WriteCadPoints
      End Get
    End Property


    Public ReadOnly Property Command_WriteCountourPointHits As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_WriteCountourPointHits Is Nothing Then
          _Command_WriteCountourPointHits = New BasisKlassen.RelayCommand.RelayCommand(
             AddressOf Command_WriteContourPointHitsExecute,
             Function() True)
        End If

        Return _Command_WriteCountourPointHits
      End Get
    End Property

    Public ReadOnly Property Command_DeleteCommands As BasisKlassen.RelayCommand.RelayCommand
      Get
        If _Command_DeleteCommands Is Nothing Then
          _Command_DeleteCommands = New BasisKlassen.RelayCommand.RelayCommand(
             AddressOf Command_DeleteCommandsExecute,
             Function() True)
        End If

        Return _Command_DeleteCommands
      End Get
    End Property

#End Region


#Region "Process Selected CADOperation"
    'Führt die Funktionalität der Selecteten Funktkonalität der Liste ProzessList aus
    Public ReadOnly Property Command_ProcessSelectedCADOperation As BasisKlassen.RelayCommand.RelayCommand
      Get
        ' Binds the handler for the operation selected in the process list. CanExecute always
        ' returns True.
        If _Command_ProcessSelectedCADOperation Is Nothing Then
          _Command_ProcessSelectedCADOperation = New BasisKlassen.RelayCommand.RelayCommand(
                      AddressOf Command_ProcessSelectedCADOperationExecute,
                      Function() True)
        End If

        Return _Command_ProcessSelectedCADOperation
      End Get
    End Property


#End Region


  End Class

End Namespace
