' Builds motion and construction commands in a PCDLRN part program for one feature read from CSV
' data. oMove computes clearance positions from the feature's centre, its surface or hole vector
' and the current tool's probe radius and prehit distance. It inserts each as a move command after
' a given anchor command. oProjektion inserts constructed points, circles and slots that project
' existing features onto a plane, and returns the new IDs. The oMove methods take the anchor
' ByRef, place the insertion point after it and hand the new move back through the same variable,
' so successive calls chain commands in order. Exceptions are caught in each method and shown in a
' message box rather than propagated.
Option Strict On
Option Explicit On

Imports PpCommand = PCDLRN.AlignCmnd
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Math.WAI.Structures


Namespace NS_WritePCDCommandsFromOPR

  ''' <summary>
  ''' Holds one CSV feature and offers several ways to place a clearance move next to it. Distances
  ''' come from the tool data of the command the move follows, so the same feature yields different
  ''' points for different tools.
  ''' </summary>
  Public Class oMove


#Region "Properties"
    ''' <summary>
    ''' Hidden from the debugger display; the constructor fills it directly and the property below
    ''' exposes it.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeature As ClsCSVFeature
    Public Property CSVFeature As ClsCSVFeature
      Get
        Return _CSVFeature
      End Get
      Set(ByVal value As ClsCSVFeature)
        _CSVFeature = value
      End Set
    End Property

    Private _CurrentAlignment As PpCommand
    Public Property CurrentAlignment As PpCommand
      Get
        Return _CurrentAlignment
      End Get
      Set(ByVal value As PpCommand)
        _CurrentAlignment = value
      End Set
    End Property

#End Region


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New(ByVal curCSVFeature As ClsCSVFeature)
      ' The feature is not checked here, but every move method dereferences CSVFeature, so it must
      ' be set before any of them is called.
      Try
        _CSVFeature = curCSVFeature
      Catch ex As Exception
        Dim sError As String = String.Format("{0} - Sub New()", NameOf(oMove))
        MessageBox.Show(ex.Message, sError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End Sub

    ''' <summary>
    ''' Move in x Messy Point in the center of a curved element vector
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="_dAbstand"></param>
    ''' <returns></returns>
    Public Function InElementMitteZumVektorDerFläche(ByRef cmd As PCDLRN.Command, _dAbstand As Double) As String
      ' Returns the ID of the inserted move, or an empty string when cmd is Nothing or any step
      ' throws.
      InElementMitteZumVektorDerFläche = String.Empty
      Try
        If cmd Is Nothing Then
          InElementMitteZumVektorDerFläche = String.Empty
        Else

          Dim cmds As PCDLRN.Commands = cmd.Parent
          ' Anchoring the insertion point first makes the new move land directly after the passed
          ' command instead of at the current insertion position.
          cmds.InsertionPointAfter(cmd)

          'Vorhalteradius bestimmen
          Dim _dblToolRadius As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentTheoProbeRad(cmd) + _dAbstand

          'Punkt im Abstand Dabstand zum Vektor der Fläche bestimmen
          Dim oPoint1 As Common.Math.WAI.Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd) 'Mittelpunkt des Elements ins Teileststem drücken
          ' Centre and plane vector are both converted into the local system of cmd, so the offset
          ' is computed in the coordinates the move is written in. The flip-dependent vector
          ' decides which side of the surface the point lies on.
          Dim v1 As Common.Math.WAI.Vektor3 = CSVFeature.GetPlaneVectorFlipDependent.ToLocalCoordinates(cmd) 'Vektor den ich verlängern will
          ' Here the offset is the probe radius plus _dAbstand, with no prehit. Example: radius
          ' 2.5, _dAbstand 3, centre (100,0,50) and vector (0,0,1) give (100,0,55.5).
          Dim newPoint As Common.Math.WAI.Point = oPoint1 + v1 * _dblToolRadius

          'neuen Messy-Punkt erzeugen
          cmd = cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)
          ' Ties the new move to the feature's arm before any position is set.
          WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
          cmd.Marked() = True

          'Move cmd
          cmd.MoveCommand.XYZ = newPoint.ToPCDPointData
          ' Coordinates are assigned after the command exists, and the redraw makes the program
          ' view show the new position.
          cmd.ReDraw()

          ' Moving the insertion point past the new move keeps the next inserted command after it.
          ' Because cmd is ByRef, the caller now holds the move, so repeated calls build a chain.
          cmds.InsertionPointAfter(cmd)

          InElementMitteZumVektorDerFläche = cmd.ID

        End If
      Catch ex As Exception
        Dim s As String
        s = NameOf(oMove) & " - " & NameOf(InElementMitteZumVektorDerFläche)
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

    End Function


    ''' <summary>
    ''' Move in x Messy Point in the center of a curved element vector with Vorhalteabstand
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function InElementMitteAufVorhalteabstandZumVektorDerFläche(ByRef cmd As PCDLRN.Command) As String
      ' Works like the method above, but the offset is the tool's prehit plus probe radius instead
      ' of the radius plus a caller distance.
      InElementMitteAufVorhalteabstandZumVektorDerFläche = String.Empty
      Try
        If cmd Is Nothing Then
          InElementMitteAufVorhalteabstandZumVektorDerFläche = String.Empty
        Else

          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)

          'Bohrertabelle auslesen: Vorhalteabstand  des eingesetzten Tool
          Dim _dblPrehit As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentPrehit(cmd)

          'Bohrertabelle auslesen: Radius des eingesetzten Tool
          Dim _dblToolRadius As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentTheoProbeRad(cmd)

          'Vorhalteradius bestimmen
          Dim _dblAbstand As Double = _dblPrehit + _dblToolRadius

          'Punkt im Abstand Dabstand zum Vektor der Fläche bestimmen
          Dim oPoint1 As Common.Math.WAI.Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd) 'Mittelpunkt des Elements ins Teileststem drücken
          Dim v1 As Common.Math.WAI.Vektor3 = CSVFeature.GetPlaneVectorFlipDependent.ToLocalCoordinates(cmd) 'Vektor den ich verlängern will
          ' Example: prehit 2 and radius 2.5 put the move 4.5 along the plane vector from the
          ' centre.
          Dim newPoint As Common.Math.WAI.Point = oPoint1 + v1 * _dblAbstand

          'neuen Messy-Punkt erzeugen
          cmd = cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)
          WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
          cmd.Marked() = True

          'Move cmd
          cmd.MoveCommand.XYZ = newPoint.ToPCDPointData
          cmd.ReDraw()

          cmds.InsertionPointAfter(cmd)

          InElementMitteAufVorhalteabstandZumVektorDerFläche = cmd.ID

        End If
      Catch ex As Exception
        Dim s As String
        s = NameOf(oMove) & " - " & NameOf(InElementMitteAufVorhalteabstandZumVektorDerFläche)
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End Function

    ''' <summary>
    ''' Move in x Messy Point in the center of a curved element vector with Vorhalteabstand + dAbstand oder ohne, wenn dAbstand = 0
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand(ByRef cmd As PCDLRN.Command, dAbstand As Double) As String
      ' Generalises the previous method by adding dAbstand on top of prehit and radius. dAbstand =
      ' 0 gives the same point as that method, and a negative value moves the point closer to the
      ' surface.
      InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand = String.Empty
      Try
        If cmd Is Nothing Then
          InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand = String.Empty
        Else

          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)

          'Bohrertabelle auslesen: Vorhalteabstand  des eingesetzten Tool
          Dim dblPrehit As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentPrehit(cmd)

          'Bohrertabelle auslesen: Radius des eingesetzten Tool
          Dim dblToolRadius As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentTheoProbeRad(cmd)

          'Vorhalteradius bestimmen
          Dim dblAbstand As Double = dblToolRadius + dblPrehit + dAbstand

          'Punkt im Abstand Dabstand zum Vektor der Fläche bestimmen
          Dim oPoint1 As Common.Math.WAI.Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd) 'Mittelpunkt des Elements ins Teileststem drücken
          Dim v1 As Common.Math.WAI.Vektor3 = CSVFeature.GetPlaneVectorFlipDependent.ToLocalCoordinates(cmd) 'Vektor den ich verlängern will
          ' Example: radius 2.5, prehit 2 and dAbstand 1 yield an offset of 5.5 along the
          ' flip-dependent plane vector.
          Dim newPoint As Common.Math.WAI.Point = oPoint1 + v1 * dblAbstand

          'neuen Messy-Punkt erzeugen
          cmd = cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)
          WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
          cmd.Marked() = True

          'Move cmd
          cmd.MoveCommand.XYZ = newPoint.ToPCDPointData
          cmd.ReDraw()

          cmds.InsertionPointAfter(cmd)

          InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand = cmd.ID

        End If
      Catch ex As Exception
        Dim s As String
        s = NameOf(oMove) & " - " & NameOf(InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand)
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End Function


    ''' <summary>
    ''' Move in x Messy Point in the center of a hole with Vorhalteabstand in call the hole vector 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung(ByRef cmd As PCDLRN.Command) As String
      ' Moves along the hole's nominal vector rather than the plane vector. It starts from the
      ' feature's Point instead of its flip-dependent centre.
      InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung = String.Empty
      Try
        If cmd Is Nothing Then
          InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung = String.Empty
        Else
          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)

          'Bohrertabelle auslesen: Vorhalteabstand  des eingesetzten Tool
          Dim _dblPrehit As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentPrehit(cmd)

          'Bohrertabelle auslesen: Radius des eingesetzten Tool
          Dim _dblToolRadius As Double = WriteFeaturesToPP.Schreibe_DMISLikeToPP.GetCurrentTheoProbeRad(cmd)

          'Vorhalteradius bestimmen
          Dim _dblAbstand As Double
          ' With a flipped vector the material thickness DThick is added to the clearance.
          ' Example: prehit 2, radius 2.5 and DThick 1.5 give 6 when flipped and 4.5 otherwise.
          If CSVFeature.IsMarkedForFlipVector Then
            _dblAbstand = _dblPrehit + _dblToolRadius + CSVFeature.DThick
          Else
            _dblAbstand = _dblPrehit + _dblToolRadius
          End If

          'Punkt im Abstand Dabstand zum Vektor der Fläche bestimmen
          Dim oPoint1 As Common.Math.WAI.Point = CSVFeature.Point.ToLocalCoordinates(cmd) 'Mittelpunkt des Elements ins Teileststem drücken

          Dim v1 As Common.Math.WAI.Vektor3 = CSVFeature.GetVectorFlipDependent.ToLocalCoordinates(cmd) 'Vektor den ich verlängern will

          ' The start point and vector are both in the local system of cmd, so the sum is too.
          Dim newPoint As Common.Math.WAI.Point = oPoint1 + v1 * _dblAbstand

          'neuen Messy-Punkt erzeugen
          cmd = cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)
          WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
          cmd.Marked() = True


          'Mit XYZ-Daten belegen
          cmd.MoveCommand.XYZ = newPoint.ToPCDPointData

          cmd.ReDraw()
          ' Returns the move's ID; cmd now refers to the move for the caller.
          InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung = cmd.ID
        End If
      Catch ex As Exception
        Dim s As String
        s = String.Format("{0} - {1}", NameOf(oMove), NameOf(InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung))
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End Function

    ''' <summary>
    ''' Auswideichpunkt in Abstand _AvoidanceDistance zum akutellen Feature
    ''' </summary>
    ''' <param name="Cmd"></param>
    ''' <returns></returns>
    ''' <remarks>_AvoidanceDistance ist immer Vorhalteradius + Vorhalteabstand</remarks>
    Public Function InDistanceToCenterElementstift(ByRef Cmd As PCDLRN.Command,
                                                       _AvoidanceDistance As Decimal) As PCDLRN.Command

      ' Returns the new move, the unchanged Cmd when no move is computed, or Nothing if an
      ' exception occurs. An exception includes Cmd being Nothing, because Cmd.Parent is read
      ' first.
      InDistanceToCenterElementstift = Nothing

      Dim sCurrentMethodeName As String = String.Empty

      Try
        sCurrentMethodeName = String.Format("{0} - {1}()", NameOf(oMove), NameOf(InDistanceToCenterElementstift))

        Dim Cmds As PCDLRN.Commands = Cmd.Parent
        Dim curDmisMatrix As PCDLRN.DmisMatrix = Cmds.CurrentAlignment.AlignmentCommand.MachineToPartMatrix

        Dim _AvoidancePoint As Common.Math.WAI.Point = Nothing
        Dim _rotationCenterPoint As ClsCSVFeature = Nothing

        'Suche der Punkte für einen langen Fräsvorgang von einem "Elementstift"-Point oder einem Punkt des eigentlichen "Formelements"

        If Not CSVFeature.NorralorAttributes Is Nothing Then

          ' The rotation centre depends on the feature type. ELEMENTSTIFT takes the first entry of
          ' ElementstiftCollection; an empty collection throws and is reported by the catch.
          ' FORMELEMENT uses the feature itself, and any other type leaves no centre, so no move
          ' is added.
          Select Case CSVFeature.NorralorAttributes.Formelementtyp

            Case oNORRALORAttributes.ENUM_FORMELEMENTTYP.ELEMENTSTIFT
              _rotationCenterPoint = CSVFeature.NorralorAttributes.ElementstiftCollection.Item(0).GetCSVFeature

            Case oNORRALORAttributes.ENUM_FORMELEMENTTYP.FORMELEMENT
              _rotationCenterPoint = CSVFeature

            Case Else
              'Bezugspunkte identisch

          End Select

        Else

          ' Without NorralorAttributes the command is returned as is and the insertion point is
          ' not touched.
          Return Cmd

        End If
        'Endeif

        If Not _rotationCenterPoint Is Nothing Then

          ' The centre's own flip flag chooses the direction, while the vector always comes from
          ' this feature's unflipped vector. Example: centre (10,20,30), vector (0,0,1) and
          ' distance 5 give (10,20,25) when flipped and (10,20,35) otherwise.
          If _rotationCenterPoint.IsMarkedForFlipVector Then

            _AvoidancePoint = _rotationCenterPoint.Point - Me.CSVFeature.UnflippedVector * CDbl(_AvoidanceDistance)

          Else

            _AvoidancePoint = _rotationCenterPoint.Point + Me.CSVFeature.UnflippedVector * CDbl(_AvoidanceDistance)

          End If
          'Endeif

        End If
        'Endeif

        If Not _AvoidancePoint Is Nothing Then

          Cmds.InsertionPointAfter(Cmd)

          ' Unlike the other move methods, no arm is assigned and no local-coordinate conversion
          ' is applied. The stored centre-based point is written directly.
          Cmd = Cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)

          Dim mvCmd As PCDLRN.MoveCmd = Cmd.MoveCommand

          With mvCmd

            'Pointposition aus vorherigem Move abrufen:

            Dim bPointDataOld As PCDLRN.PointData = .OldTip

            'Punkt speichern
            .XYZ = _AvoidancePoint.ToPCDPointData

          End With
          'Endwith

          Cmds.InsertionPointAfter(Cmd)

          ' Returning here leaves Cmd pointing at the new move and the insertion point after it.
          Cmd.ReDraw()

          Return Cmd

        Else

          ' No avoidance point: the insertion point still moves after Cmd, and Cmd is returned so
          ' the caller's chain continues from it.
          Cmds.InsertionPointAfter(Cmd)

          InDistanceToCenterElementstift = Cmd

        End If
        'Endeif

        Trace.WriteLine(sCurrentMethodeName & Cmd.ID)

      Catch ex As Exception

        MessageBox.Show(ex.Message & vbNewLine & vbNewLine &
                            Me.CSVFeature.CSVFeatureName, sCurrentMethodeName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

      End Try
      'Trycatchend

    End Function
    'Endfunction

    ''' <summary>
    ''' Auswideichpunkt in Abstand _AvoidanceDistance zur Ebene über dem Feature
    ''' </summary>
    ''' <param name="Cmd"></param>
    ''' <returns></returns>
    ''' <remarks>_AvoidanceDistance ist immer Vorhalteradius + Vorhalteabstand</remarks>
    Public Function IncrementalToOffsetPlaneAboveFeature(ByRef Cmd As PCDLRN.Command,
                                                               CurrentVWHit As Common.ProcessINSFile.VWLochmessung.ClsVWHit,
                                                               _AvoidanceDistance As Double) As PCDLRN.Command

      ' Returns the move inserted after Cmd, or Nothing if an exception occurs, including when Cmd
      ' or CurrentVWHit is Nothing.
      IncrementalToOffsetPlaneAboveFeature = Nothing

      Dim sCurrentMethodeName As String = String.Empty

      Try
        sCurrentMethodeName = String.Format("{0} - {1}()", NameOf(oMove), NameOf(IncrementalToOffsetPlaneAboveFeature))

        Dim Cmds As PCDLRN.Commands = Cmd.Parent
        Dim curDmisMatrix As PCDLRN.DmisMatrix = Cmds.CurrentAlignment.AlignmentCommand.MachineToPartMatrix

        Dim _AvoidancePoint As Common.Math.WAI.Point = Nothing

        ' The feature normal serves both as the direction of the approach line and as the normal
        ' of the clearance plane. m_FeatureNormalVector, m_Prehit, m_TheoProbeRad and
        ' m_CadToPartDMISMatrix are read but not set by this method.
        Dim vector As Common.Math.WAI.Vektor3 = m_FeatureNormalVector

        Dim planeVectorAvoidance As Common.Math.WAI.Vektor3 = m_FeatureNormalVector

        ' The approach line starts at the hit point shifted by prehit plus probe radius along the
        ' hit vector, and runs along the feature normal. Example: hit (0,0,0), hit vector (1,0,0),
        ' prehit 2 and radius 2.5 start the line at (4.5,0,0).
        Dim l As Common.Math.WAI.Line = New Common.Math.WAI.Line(CurrentVWHit.VP.Point + (m_Prehit + m_TheoProbeRad) * CurrentVWHit.VP.Vector, vector)

        ' The clearance plane is parallel to the feature and passes through the feature point
        ' shifted _AvoidanceDistance along the normal.
        Dim pAvoidance As Common.Math.WAI.Plane = New Common.Math.WAI.Plane(CSVFeature.Point + _AvoidanceDistance * planeVectorAvoidance, planeVectorAvoidance, "")

        Dim p As Common.Math.WAI.Point = New Common.Math.WAI.Point()

        ' The intersection is the point on the approach line at clearance height. Example
        ' continued: normal (0,0,1), feature point (0,0,0) and distance 10 give (4.5,0,10).
        p = Point3.IntersectLinePlane(l, pAvoidance)

        Dim bPointData As PCDLRN.PointData = Point3.CreatePointData(p)
        ' The intersection is transformed forward through the CAD-to-part matrix before writing,
        ' so the written values are in the matrix's target system.
        m_CadToPartDMISMatrix.TransformDataForward(bPointData, PCDLRN.ENUM_TRANSFORMATION_TYPES.TRANSFORM_POINT, PCDLRN.ENUM_PLANE_TYPE.ZMINUS)
        p = Point3.ConvertPointData(bPointData)

        Cmds.InsertionPointAfter(Cmd)

        Cmd = Cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)
        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, CSVFeature.ArmAssignment, False)

        ' The result goes into the TOOL_DELTA X/Y/Z fields as ten-decimal text, not through
        ' MoveCommand.XYZ as in the other methods.
        Cmd.PutText(p.X.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.TOOL_DELTA_X, 0)
        Cmd.PutText(p.Y.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.TOOL_DELTA_Y, 0)
        Cmd.PutText(p.Z.ToString("F10"), PCDLRN.ENUM_FIELD_TYPES.TOOL_DELTA_Z, 0)

        Cmds.InsertionPointAfter(Cmd)

        If Not _AvoidancePoint Is Nothing Then

          Cmds.InsertionPointAfter(Cmd)

          Cmd = Cmds.Add(PCDLRN.OBTYPE.PCD_ESTUP_MOVE, True)

          Dim mvCmd As PCDLRN.MoveCmd = Cmd.MoveCommand

          With mvCmd

            'Pointposition aus vorherigem Move abrufen:

            Dim bPointDataOld As PCDLRN.PointData = .OldTip

            'Punkt speichern
            .XYZ = _AvoidancePoint.ToPCDPointData

          End With
          'Endwith

          Cmds.InsertionPointAfter(Cmd)

          Cmd.ReDraw()

          Return Cmd

        Else

          ' Leaves the insertion point after the move from the delta fields and returns that move.
          Cmds.InsertionPointAfter(Cmd)

          IncrementalToOffsetPlaneAboveFeature = Cmd

        End If
        'Endeif

        Trace.WriteLine(String.Concat(sCurrentMethodeName, Cmd.ID))

      Catch ex As Exception

        MessageBox.Show(String.Concat(ex.Message, vbNewLine, vbNewLine, CSVFeature.CSVFeatureName), sCurrentMethodeName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

      End Try
      'Trycatchend

    End Function
    'Endfunction
  End Class

  ''' <summary>
  ''' Holds one CSV feature and inserts constructions that project measured points, circles or slots
  ''' onto a plane, returning the new IDs for later steps.
  ''' </summary>
  Public Class oProjektion


#Region "Properties"
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeature As ClsCSVFeature
    Public Property CSVFeature As ClsCSVFeature
      Get
        Return _CSVFeature
      End Get
      Set(ByVal value As ClsCSVFeature)
        _CSVFeature = value
      End Set
    End Property

    Private _CurrentAlignment As PpCommand
    Public Property CurrentAlignment As PpCommand
      Get
        Return _CurrentAlignment
      End Get
      Set(ByVal value As PpCommand)
        _CurrentAlignment = value
      End Set
    End Property

#End Region


    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New(ByVal curCSVFeature As ClsCSVFeature)
      Try
        _CSVFeature = curCSVFeature
      Catch ex As Exception
        Dim sError As String = String.Format("{0} - Sub New()", NameOf(oProjektion))
        MessageBox.Show(ex.Message, sError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    End Sub

    ''' <summary>
    ''' Alle Punkte auf eine Ebene projizieren
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="sPointList"></param>
    ''' <param name="sIDEbeneFürProjektion"></param>
    ''' <returns></returns>
    Public Function PunkteInEbene(ByRef cmd As PCDLRN.Command, sPointList As List(Of String), sIDEbeneFürProjektion As String) As List(Of String)
      ' Returns one new point ID per input ID, in input order. An empty list gives an empty
      ' result, and a Nothing cmd gives Nothing rather than a list.
      PunkteInEbene = New List(Of String)
      Try
        If cmd Is Nothing Then
          PunkteInEbene = Nothing
        Else


          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)
          ' Captures the alignment that is current in the program at call time.
          CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand

          ' The hole measurement record collects every projected ID, so its list grows across
          ' calls on the same feature.
          Dim oVWLochMessung As Common.ProcessINSFile.VWLochmessung.ClsVWLochMessung = CSVFeature.Hitpattern.VWLochMessung

          ' Zum Projizieren von N Punkten in eine Ebene, in der Regel ohne Radiuskorrektur
          Dim ID_Messy_Grundebene_Radiuskorrektur As String

          For Each sLocMeaPoint As String In sPointList

            ' Each projected point gets a fresh POINT ID from GetNextID for this feature.
            ID_Messy_Grundebene_Radiuskorrektur = WriteFeaturesToPP.GetID.GetNextID(CSVFeature, WriteFeaturesToPP.GetID.ENUM_GETNEXTID_TYPE.POINT)

            Dim aProjectedlistOfIds() As String
            ' The point to project comes first and the target plane second.
            aProjectedlistOfIds = {sLocMeaPoint, sIDEbeneFürProjektion}

            Write_FeatureCommands.Write_FeatureCommands.Schreibe_CONST_PROJ_POINT _
           (cmd, ID_Messy_Grundebene_Radiuskorrektur, aProjectedlistOfIds, CSVFeature.ArmAssignment)

            oVWLochMessung.ProjectedPointsOnPlaneID.Add(ID_Messy_Grundebene_Radiuskorrektur)

            PunkteInEbene.Add(ID_Messy_Grundebene_Radiuskorrektur)

          Next

        End If
      Catch ex As Exception
        Dim s As String
        s = String.Format("{0} - {1}", NameOf(oProjektion), NameOf(PunkteInEbene))
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

    End Function

    ''' <summary>
    ''' Circle projezieren auf eine Ebene
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="sIDKreis"></param>
    ''' <param name="sIDEbene"></param>
    ''' <returns></returns>
    Public Function KreisInEbene(ByRef cmd As PCDLRN.Command, sIDKreis As String, sIDEbene As String, Optional IsUseCSVFeatureID As Boolean = False) As String
      ' Returns the constructed circle's ID, or an empty string when cmd is Nothing or an
      ' exception occurs.
      KreisInEbene = String.Empty
      Try
        If cmd Is Nothing Then
          KreisInEbene = String.Empty
        Else
          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)
          Dim ID_Projection_Circle As String = sIDKreis
          Dim aProjectedlistOfIds() As String = {ID_Projection_Circle, sIDEbene}

          Dim sUseCSVFeatureID As String = String.Empty

          ' With IsUseCSVFeatureID the construction takes the feature's own ID; otherwise an empty
          ' ID is passed on to Schreibe_CONST_FEATURE.
          If IsUseCSVFeatureID Then
            sUseCSVFeatureID = Me.CSVFeature.ID
          End If

          WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_CIRCLE, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)
          ' The result is stored under the key KreisSuchlauf1, replacing any earlier entry, so
          ' after repeated calls only the latest circle is kept.
          If CSVFeature.GemesseneElementeDictionary.ContainsKey("KreisSuchlauf1") Then
            CSVFeature.GemesseneElementeDictionary.Item("KreisSuchlauf1") = New Common.PCDWrapper.ClsUID(cmd)
          Else
            CSVFeature.GemesseneElementeDictionary.Add("KreisSuchlauf1", New Common.PCDWrapper.ClsUID(cmd))
          End If

          KreisInEbene = cmd.ID
        End If
      Catch ex As Exception
        Dim s As String
        s = String.Format("{0} - {1}", NameOf(oProjektion), NameOf(KreisInEbene))
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

    End Function

    ''' <summary>
    ''' Slot projezieren auf eine Ebene
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <returns></returns>
    Public Function LanglochInEbene(ByRef cmd As PCDLRN.Command, sIDSlot As String, sIDEbene As String, Optional IsUseCSVFeatureID As Boolean = False) As String
      ' Returns the slot's ID, or an empty string when cmd is Nothing, when EnumVWMP is not listed
      ' below, or when an exception occurs. In the unlisted case no construction is written.
      LanglochInEbene = String.Empty
      Try
        If cmd Is Nothing Then
          LanglochInEbene = String.Empty
        Else
          Dim cmds As PCDLRN.Commands = cmd.Parent
          cmds.InsertionPointAfter(cmd)
          Dim ID_Projection_Circle As String = sIDSlot
          Dim aProjectedlistOfIds() As String = {ID_Projection_Circle, sIDEbene}

          Dim sUseCSVFeatureID As String = String.Empty

          If IsUseCSVFeatureID Then
            sUseCSVFeatureID = Me.CSVFeature.ID
          End If
          ' The slot type follows from EnumVWMP. The one-to-four-side, one-sided right/left and
          ' outer-border cases build a DSLOT. The two-sided front/back cases build a DSLOT only
          ' for long rectangular holes and a POSITION_SLOT otherwise.
          Select Case CSVFeature.EnumVWMP

            Case ENUM_VWMP.INTERSECTION_SLOT_4SIDES,
               ENUM_VWMP.INTERSECTION_SLOT_3SIDES,
               ENUM_VWMP.INTERSECTION_SLOT_2SIDES,
               ENUM_VWMP.INTERSECTION_SLOT_1SIDES

              WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_DSLOT, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)

            Case ENUM_VWMP.INTERSECTION_SLOT_2SIDES_BACKSIDE,
               ENUM_VWMP.INTERSECTION_SLOT_2SIDES_FRONTSIDE

              If CSVFeature.IsLangesRechteckloch = True Then

                WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_DSLOT, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)

              Else

                WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_POSITION_SLOT, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)

              End If

            Case ENUM_VWMP.INTERSECTION_OUTERBORDER_RIGHT,
               ENUM_VWMP.INTERSECTION_OUTERBORDER_LEFT

              'Rechteckloch 2Seiten
              WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_DSLOT, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)

            Case ENUM_VWMP.INTERSECTION_SLOT_1SIDES_RIGHT,
                 ENUM_VWMP.INTERSECTION_SLOT_1SIDES_LEFT

              WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.PCD_FEAT_DSLOT, aProjectedlistOfIds.ToList, CSVFeature.ArmAssignment, sUseCSVFeatureID, CSVFeature, Nothing, False)

            Case Else
              Return String.Empty

          End Select

          ' The constructed slot is evaluated before its mark and toggle fields are set.
          cmd.FeatureCommand.Evaluate(PCDLRN.EVALUATION_TYPES.PCD_EVAL_LASTVERSION)

          'Feature nicht in Element-Dictionary aufnehmen
          'Quelle:  Sub_Write_Feature_ConstructedFeature_Slot
          cmd.Marked() = True 'Shape nicht in Elementdictionary aufnhemen!! 03.04.2010
          ' Both tolerance type fields are set to fixed toggle values before the FEAT_USE toggle.
          cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.TOL_TYPE1, 0)
          cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.TOL_TYPE2, 0)
          cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.FEAT_USE, 0)  'Ab hier wird die Elementliste abgeholt!!
          cmd.ReDraw()


          LanglochInEbene = cmd.ID
        End If
      Catch ex As Exception
        Dim s As String
        s = String.Format("{0} - {1}", NameOf(oProjektion), NameOf(LanglochInEbene))
        MessageBox.Show(ex.Message, s, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

    End Function

  End Class


End Namespace
