' Partial view model code that turns CAD-derived points into commands in the open PCD part program
' (PP.Commands) or into an STL file. Command_CircleHitPatternToPCD builds four touch points around
' the current feature from its position, direction and diameter, projecting each onto the CAD
' model through Cad.CADProjectPoint. It then writes them after the current command and offers to
' remove them again. The other writers take points already loaded into
' CadPointsListCollectionView, LCV_AllCADPoints or WCADPolyLinesOnSurface and insert them as
' vector-point commands, either after the cursor or inside a named group. Each command method
' catches its own exceptions and reports them in a message box rather than rethrowing.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Media3D
Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper
Imports Common.Math
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.Presentation.ViewModelBase
Imports System.Windows
Imports Application = System.Windows.Application

#End Region ' Imports

Namespace ViewModel

    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged


#Region "Fields"


#End Region ' Fields

#Region "Methods"

        ''' <summary>
        ''' Four passes run around the feature. Each pass offsets a circle point, maps it into CAD
        ''' coordinates, and makes three CAD projections: a boundary-checked surface hit, a point 3
        ''' further outward, and a point 5 back along the feature direction. Any failed projection
        ''' throws, so either all four passes finish or nothing is written to PP.
        ''' </summary>
        Private Sub Command_CircleHitPatternToPCD()

            Try

                ' Das Feature befindet sich in der Mitte eines Kreises mit Durchmesser D
                ' - vier Strahlen ab 0° von Außen nach Innen Schritt je 90° anlegen
                ' - Schnittpunkte auf dem Kreis bestimmen
                ' - Aufsetzpunkte bestimmen
                ' - Aufsetzpunkte in PCD als Verfahrbefehle eintragen

                If Me.PCDFeatureView Is Nothing Then
                    ' The feature supplies the centre, both direction vectors and the diameter D,
                    ' so nothing can be computed without it.
                    Throw New Exception("Me.PCDFeatureView Is Nothing")
                End If

                Dim Abstand As Double = 1
                ' The ray length is 3 + Abstand, so 4 with the value above. It sets both the
                ' offset of StrahlenEndePlane and the perpendicular distance checked further down.
                Dim Strablänge As Double = 3 + Abstand
                Dim KreisRadius As Double = Me.PCDFeatureView.D / 2
                Dim SenkrechterAbstand As Double = Strablänge

                ' FP_Richtung is taken from I/J/K and drives the coordinate transform and every
                ' line direction. FP_Winkelsumme is taken from I2/J2/K2 and only orients the two
                ' planes.
                Dim FP_Punkt As New Common.Math.WAI.Point(Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z)
                Dim FP_Richtung As New Common.Math.WAI.Vektor3(Me.PCDFeatureView.I, Me.PCDFeatureView.J, Me.PCDFeatureView.K)
                Dim FP_Winkelsumme As New Common.Math.WAI.Vektor3(Me.PCDFeatureView.I2, Me.PCDFeatureView.J2, Me.PCDFeatureView.K2)

                Dim CadObjekt_OF_Plane As New Common.Math.WAI.Plane(FP_Punkt, FP_Winkelsumme, "")
                ' The second plane is parallel to the first and shifted by Strablänge times
                ' FP_Winkelsumme. For a unit vector and Strablänge 4, it lies 4 away from the
                ' feature point.
                Dim StrahlenEndePlane As New Common.Math.WAI.Plane(FP_Punkt + Strablänge * FP_Winkelsumme, FP_Winkelsumme, "")

                Dim SurfacePoints As New List(Of Common.Math.WAI.VectorPoint)
                Dim NormalePoints As New List(Of Common.Math.WAI.VectorPoint)
                Dim HitPoints As New List(Of Common.Math.WAI.VectorPoint)
                Dim NULLSchnittpunkteAufKreis As New List(Of Common.Math.WAI.Point)
                Dim Strahlpunkte As New List(Of Common.Math.WAI.Point)

                ' The PCD plane type chosen for the feature direction decides which two local axes
                ' carry the circle in the Select Case below. The same value is handed to the
                ' matrix and to every coordinate conversion, so all three stay consistent.
                Dim FP_PCDLevel As PCDLRN.ENUM_PLANE_TYPE = Structures.Vektor3.GetPCDLevelAxisForVW(FP_Richtung)
                Dim CadToPCD As PCDLRN.DmisMatrix = CType(CreateObject("PCDLRN.DmisMatrix"), PCDLRN.DmisMatrix)
                CadToPCD.SetMatrix(FP_Richtung.CreatePointData, FP_Punkt.CreatePointData, FP_PCDLevel)


                Dim NofHits As Integer = 4
                ' The loop counts down, so angles come out as 270°, 180°, 90° and 0° (360 / 4 * (i
                ' - 1)). Points are therefore collected, and later written, in that order.
                For i As Integer = NofHits To 1 Step -1

                    Dim p As New Common.Math.WAI.Point()
                    Dim PositionAnWinkel As Double = 360 / NofHits * (i - 1)


                    ' The circle is laid in the local plane spanned by the two axes that are not
                    ' the level axis. For example, TOP/BOTTOM puts cos and sin into X and Y and
                    ' leaves Z at 0. A plane type not listed leaves p as constructed.
                    Select Case FP_PCDLevel

                        Case PCDLRN.ENUM_PLANE_TYPE.PLANE_RIGHT, PCDLRN.ENUM_PLANE_TYPE.PLANE_LEFT
                            p.XYZ(0, System.Math.Cos(PositionAnWinkel * System.Math.PI / 180) * KreisRadius, System.Math.Sin(PositionAnWinkel * System.Math.PI / 180) * KreisRadius)
                        Case PCDLRN.ENUM_PLANE_TYPE.PLANE_BACK, PCDLRN.ENUM_PLANE_TYPE.PLANE_FRONT
                            p.XYZ(System.Math.Cos(PositionAnWinkel * System.Math.PI / 180) * KreisRadius, 0, System.Math.Sin(PositionAnWinkel * System.Math.PI / 180) * KreisRadius)
                        Case PCDLRN.ENUM_PLANE_TYPE.PLANE_TOP, PCDLRN.ENUM_PLANE_TYPE.PLANE_BOTTOM
                            p.XYZ(System.Math.Cos(PositionAnWinkel * System.Math.PI / 180) * KreisRadius, System.Math.Sin(PositionAnWinkel * System.Math.PI / 180) * KreisRadius, 0)
                    End Select

                    Dim p_Schnittpunkt As New Common.Math.WAI.Point

                    ' When the circle radius exceeds the ray distance, the point is pulled inward
                    ' to radius KreisRadius - SenkrechterAbstand. For example, D = 20 gives radius
                    ' 10 and ratio (10 - 4) / 10 = 0.6, so a point at radius 6. Radii of 4 or less
                    ' keep the full circle point.
                    If SenkrechterAbstand < KreisRadius Then
                        Dim verhältnis As Double = (KreisRadius - SenkrechterAbstand) / KreisRadius
                        p_Schnittpunkt = verhältnis * p
                    Else
                        p_Schnittpunkt = p
                    End If


                    ' The local point is mapped into CAD coordinates and then moved along
                    ' FP_Richtung until it meets StrahlenEndePlane. That intersection is what
                    ' NULLSchnittpunkteAufKreis collects, one entry per angle.
                    p_Schnittpunkt = Structures.Point3.ToPCDCADCoordinates(p_Schnittpunkt, CadToPCD, FP_PCDLevel)
                    Dim l As New Common.Math.WAI.Line(p_Schnittpunkt, FP_Richtung)
                    Dim SchnittpunktAufKreis As New Common.Math.WAI.Point
                    SchnittpunktAufKreis = Common.Math.WAI.Structures.Point3.IntersectLinePlane(l, StrahlenEndePlane)
                    NULLSchnittpunkteAufKreis.Add(SchnittpunktAufKreis)


                    ' - Schnittpunkte auf dem Kreis bestimmen
                    ' - Aufsetzpunkte bestimmen
                    ' - Aufsetzpunkte in PCD als Verfahrbefehle eintragen

                    '1. Bestimmen des Strahlenanfangs
                    Dim p_Strahlenanfang As New Common.Math.WAI.Point()
                    ' Here the unscaled circle point is used, so the ray starts on the full radius
                    ' D/2. Intersecting it with the feature plane gives the probe position passed
                    ' to the CAD projection.
                    p_Strahlenanfang = Structures.Point3.ToPCDCADCoordinates(p, CadToPCD, FP_PCDLevel)
                    Dim l_Strahlenanfang As New Common.Math.WAI.Line(p_Strahlenanfang, FP_Richtung)

                    Dim Hit As New Common.Math.WAI.Point
                    Hit = Common.Math.WAI.Structures.Point3.IntersectLinePlane(l_Strahlenanfang, CadObjekt_OF_Plane)
                    Dim HitIsOnCad As PCDLRN.CadHandle = Cad.GetEmptyCadHandle
                    Dim SurfPoint As New Common.Math.WAI.VectorPoint()

                    ' With CAD_CHECK_SURFACE_BOUNDARY the projection only succeeds if the point
                    ' lands inside a surface's trimmed boundary. The projected XYZ and normal IJK
                    ' are returned through the ByRef-style output arguments of SurfPoint.
                    Dim Result As PCDLRN.ENUM_CAD_RESULT = Cad.CADProjectPoint(Hit.X, Hit.Y, Hit.Z, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_SURFACE Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_TOPOLOGY Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_PROJECT_CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_CHECK_SURFACE_BOUNDARY, SurfPoint.Point.X, SurfPoint.Point.Y, SurfPoint.Point.Z, SurfPoint.Vector.I, SurfPoint.Vector.J, SurfPoint.Vector.K, HitIsOnCad)

                    If Result = PCDLRN.ENUM_CAD_RESULT.CAD_RESULT_OK Then
                        ' Hier hast du einen Hit
                        SurfacePoints.Add(SurfPoint)
                    Else
                        Throw New Exception("Could find Boundary Hit for: " & NofHits)
                    End If

                    '3. für Schnittpunkt und Featurepunkt -> Bilde "Richtungsvektor"
                    Dim p_Richtungsvektor_Strahlenanfang As New Common.Math.WAI.Point
                    ' The difference vector runs from the feature centre to the surface hit.
                    ' Normalising it gives the radial direction used to step outward.
                    p_Richtungsvektor_Strahlenanfang = Common.Math.WAI.Structures.Point3.Subtract(SurfPoint.Point, FP_Punkt)
                    Dim v_Richtungsvektor_Strahlenanfang As New Common.Math.WAI.Vektor3
                    v_Richtungsvektor_Strahlenanfang = Common.Math.WAI.Structures.Vektor3.Normalize(p_Richtungsvektor_Strahlenanfang)

                    '4. Bestimme "Point" um 3 mm weiter außen als der Boundary Schnittpunkt und zwar mit den Richtungskomponenten des "Richtungsvektors"
                    Dim p_um3mmWeiterAussen As New Common.Math.WAI.Point
                    ' FP_Punkt + diff equals the surface hit, so this adds 3 along the radial unit
                    ' vector. A hit 10 from the centre yields a point 13 from the centre in the
                    ' same direction.
                    p_um3mmWeiterAussen = FP_Punkt + (p_Richtungsvektor_Strahlenanfang + 3 * v_Richtungsvektor_Strahlenanfang)

                    '5. Bilde die Surface PI für Oberfläche 
                    Dim SurfPoint_Normale As New Common.Math.WAI.VectorPoint()
                    ' Unlike the first projection, this one skips the boundary check, so a point
                    ' just outside the trimmed edge can still project onto the underlying surface.
                    Dim ResultHit As PCDLRN.ENUM_CAD_RESULT = Cad.CADProjectPoint(p_um3mmWeiterAussen.X, p_um3mmWeiterAussen.Y, p_um3mmWeiterAussen.Z, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_SURFACE Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_TOPOLOGY Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_PROJECT_CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_NO_SURFACE_BOUNDARY_CHECK, SurfPoint_Normale.Point.X, SurfPoint_Normale.Point.Y, SurfPoint_Normale.Point.Z, SurfPoint_Normale.Vector.I, SurfPoint_Normale.Vector.J, SurfPoint_Normale.Vector.K, HitIsOnCad)

                    If ResultHit = PCDLRN.ENUM_CAD_RESULT.CAD_RESULT_OK Then
                        ' Hier hast du einen Hit
                        NormalePoints.Add(SurfPoint_Normale)
                    Else
                        Throw New Exception("Could find Surface Point for: " & NofHits)
                    End If

                    MessageBox.Show("Not yet implemented: T")

                    '6. Bilde IV um 5 mm in Richtung des Features
                    Dim p_um5mmHin As New Common.Math.WAI.Point
                    Dim AbstandZurückgehen As Double = 5
                    ' Subtracting 5 times FP_Richtung moves the surface hit 5 units against the
                    ' feature direction before it is projected again.
                    p_um5mmHin = SurfPoint.Point + -AbstandZurückgehen * New Common.Math.WAI.Point(FP_Richtung.I, FP_Richtung.J, FP_Richtung.K)
                    Dim SurfPoint_Weg As New Common.Math.WAI.VectorPoint()

                    Dim ResultWeg As PCDLRN.ENUM_CAD_RESULT = Cad.CADProjectPoint(p_um5mmHin.X, p_um5mmHin.Y, p_um5mmHin.Z, PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_SURFACE Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_TOPOLOGY Or PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_PROJECT_CAD_VECTOR,
                                                                       PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_NO_SURFACE_BOUNDARY_CHECK, SurfPoint_Weg.Point.X, SurfPoint_Weg.Point.Y, SurfPoint_Weg.Point.Z, SurfPoint_Weg.Vector.I, SurfPoint_Weg.Vector.J, SurfPoint_Weg.Vector.K, HitIsOnCad)


                    If ResultWeg = PCDLRN.ENUM_CAD_RESULT.CAD_RESULT_OK Then
                        ' Hier hast du einen Hit
                        HitPoints.Add(SurfPoint_Weg)
                    Else
                        Throw New Exception("Could find Hit Point for: " & NofHits)
                    End If

                    Dim KreuzprodukLhtVektorHinwegundVektorZurückgehen As New Common.Math.WAI.Vektor3
                    Dim Vek1 As Common.Math.WAI.Vektor3 = SurfPoint_Weg.Vector
                    Dim Vek2 As Common.Math.WAI.Vektor3 = SurfPoint_Normale.Vector
                    ' The normals of the two later projections are combined in a cross product,
                    ' taken in the order back-stepped point first, outward point second.
                    KreuzprodukLhtVektorHinwegundVektorZurückgehen = Common.Math.WAI.Structures.Vektor3.Cross(Vek1, Vek2)

                Next

                If Me.PP Is Nothing Then
                    Throw New Exception("VM_PCDLRN.PP Is Nothing")
                End If

                ' Writing starts at the command that is current now. Each call below receives the
                ' previously written command, so the new commands form one chain after it.
                Dim PPCommands As PCDLRN.Commands = Me.PP.Commands
                Dim InitialieCommand As PCDLRN.Command = PPCommands.CurrentCommand

                ' This list is local and hides the class-level WrittenCommandsList. The UIDs
                ' recorded here therefore feed only the delete prompt and do not reach
                ' WrittenCommandsListCollectionView.
                Dim WrittenCommandsList As List(Of ClsUID) = New List(Of ClsUID)
                Dim curCommand As PCDLRN.Command = InitialieCommand

                ' For each index, the outward-normal point is written first and the back-stepped
                ' point second. With four completed passes this gives eight commands, in the angle
                ' order 270°, 180°, 90° and 0°.
                For i As Integer = 0 To HitPoints.Count - 1 Step 1
                    Dim vp As Common.Math.WAI.VectorPoint = NormalePoints(i)
                    ' Every command in the pattern is placed after the one written before it,
                    ' starting from the command that was current before writing started.
                    curCommand = Write.AddAVectorPointtoThePP(String.Empty, vp.Point.X.ToString, vp.Point.Y.ToString, vp.Point.Z.ToString, vp.Vector.I.ToString, vp.Vector.J.ToString, vp.Vector.K.ToString, curCommand)
                    WrittenCommandsList.Add(New ClsUID(curCommand))

                    Dim vpNull As Common.Math.WAI.Point = NULLSchnittpunkteAufKreis(i)
                    vp = HitPoints(i)
                    curCommand = Write.AddAVectorPointtoThePP(String.Empty, vp.Point.X.ToString, vp.Point.Y.ToString, vp.Point.Z.ToString, vp.Vector.I.ToString, vp.Vector.J.ToString, vp.Vector.K.ToString, curCommand)
                    WrittenCommandsList.Add(New ClsUID(curCommand))
                Next

                ' Removal runs from the last written command back to the first. It looks each
                ' command up by its Hi/Lo unique ID, and a command that is no longer found is
                ' skipped.
                If MessageBox.Show("Delete Commands?", "Delete", MessageBoxButton.YesNo, MessageBoxImage.Error) = MessageBoxResult.Yes Then
                    ' Remove Surface points
                    For i As Integer = WrittenCommandsList.Count - 1 To 0 Step -1
                        Dim cmd As PCDLRN.Command = PPCommands.FindByUniqueID(WrittenCommandsList(i).Hi, WrittenCommandsList(i).Lo)
                        If Not cmd Is Nothing Then
                            cmd.Remove()
                        End If
                    Next
                End If

            Catch ex As Exception

                ' Any failure, including a missing feature, PP or a failed CAD projection, ends up
                ' here. A failure before the write loop leaves the part program untouched.
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CircleHitPattern()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Writes the loaded cadPoints to the active cursor position in PCD.
        ''' The group is inserted on the same level as the current command.
        ''' </summary>
        Private Sub Command_WriteCadPointsToPCDRef()

            Try

                ' A missing or empty view, or no open part program, makes the method return
                ' silently without a message.
                If CadPointsListCollectionView Is Nothing OrElse CadPointsListCollectionView.Count = 0 Then
                    Return
                End If

                If Me.PP Is Nothing Then
                    Return
                End If

                Dim PPCommands As PCDLRN.Commands = Me.PP.Commands
                Dim InitialieCommand As PCDLRN.Command = PPCommands.CurrentCommand

                Dim CurrentlyToWriteCommand As PCDLRN.Command
                ' Insertion is anchored after the command that was current on entry. The start
                ' group and compound are therefore added right behind it, on its level.
                PPCommands.InsertionPointAfter(InitialieCommand)

                ' Insert the start group command and capture it so the cursor
                ' moves to the inserted command.
                CurrentlyToWriteCommand = PPCommands.Add(PCDLRN.OBTYPE.DMIS_STTGRP, True)
                ' Every UID is appended to the class-level WrittenCommandsList, which is not
                ' cleared here. Repeated runs therefore accumulate entries from earlier writes.
                WrittenCommandsList.Add(New ClsUID(CurrentlyToWriteCommand))


                ' add a compound Command ("SFX")
                CurrentlyToWriteCommand = PPCommands.Add(PCDLRN.OBTYPE.DMIS_COMPOUND, True)
                WrittenCommandsList.Add(New ClsUID(CurrentlyToWriteCommand))
                CurrentlyToWriteCommand.Prev()
                ' The compound command receives the fixed ID CAD_SLICE_POINTS after Prev() is
                ' called on it.
                CurrentlyToWriteCommand.ID = "CAD_SLICE_POINTS"

                ' Moving the insertion point after the compound makes the point commands follow it
                ' instead of the start group.
                PPCommands.InsertionPointAfter(CurrentlyToWriteCommand)

                For Each item As Object In CadPointsListCollectionView

                    ' Items that are not CADPointView are skipped silently.
                    Dim cpv As CADPointView = TryCast(item, CADPointView)
                    If cpv IsNot Nothing Then
                        ' CStr formats the coordinates with the current culture. Each point is
                        ' chained after the command returned for the previous one, keeping list
                        ' order in the part program.
                        CurrentlyToWriteCommand = Write.AddAVectorPointtoThePP(cpv.Name, CStr(cpv.X), CStr(cpv.Y), CStr(cpv.Z), CStr(cpv.I), _
                                                                               CStr(cpv.J), CStr(cpv.K), CurrentlyToWriteCommand)
                        WrittenCommandsList.Add(New ClsUID(CurrentlyToWriteCommand))
                    End If
                Next

                ' A new ObservableCollection is built from a copy of the list as it stands now, so
                ' later additions to the list do not appear until this runs again. Its default
                ' view is then republished for binding.
                WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
                WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

            Catch ex As Exception

                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_WriteCadPoints()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Write all cadPoints of LCV_AllCadPoints to the active cursor position in the PCD.
        ''' The group is inserted inside the group of the cadPolyLinesOnSurface(s).
        ''' </summary>
        Private Sub Command_WriteAllCadPointsToPCD()

            ' The caption combines ConstClassName with the name of the Command_WriteAllCadPoints
            ' member.
            Dim cName = $"{ConstClassName} - {NameOf(Command_WriteAllCadPoints)}"

            Try
                ' waiting cursor
                SwitchCursor(Cursors.Wait)

                ' make sure there is the group cadPolyLinesOnSurface(s)
                AddCadPolyLinesOnSurfaceGroupIfNotPresentAlready()

                ' position cursor above the ENDGRP of CadPolyLinesOnSurfaces
                Dim WStartGr As PCDLRN.Command = Me.WGroupCadPolyLinesOnSurface.EndGroupUid.FindCommandAndPositionCursorAboveIt

                Dim Wcmd As New ClsCommandWrapper(WStartGr)

                ' Add STTGRP before ENDGRP of CadPolyLinesOnSurfaces
                Dim WStrtLCV As New ClsUID(WStartGr)

                ' Add unique group for all Cad points
                Dim groupId As String = $"{NameOf(LCV_AllCADPoints)}_{PCDFeatureView.Name}"
                ' The group ID joins the text LCV_AllCADPoints with the feature name, so a feature
                ' named CIR1 gives LCV_AllCADPoints_CIR1. The returned command becomes the anchor
                ' for the first point.
                WStartGr = WStrtLCV.CreateAndWriteGroupToPCD(WStartGr, groupId)

                ' Points are written in the order LCV_AllCADPoints enumerates them, each under its
                ' own WP.ID, starting from the group command returned above.
                For Each WP As ClsWrapperCadPointOnSurface In LCV_AllCADPoints

                    WP.VP.SchreibeVektorpunkt(WStartGr, WP.ID)

                Next

                ' close group and position below ENDGRP
                WStartGr = WStrtLCV.Group.CloseGroupAndPositionCursonBehindEndGroupCommand
                ' The inner point group is closed on the line before, then the outer polyline
                ' group. This order keeps the point group nested inside the outer group, before
                ' its ENDGRP.
                Me.WGroupCadPolyLinesOnSurface.CloseGroupAndPositionCursonBehindEndGroupCommand()

                ' normal cursor
                SwitchCursor(Cursors.Arrow)

            Catch ex As Exception

                ' The cursor is reset here and at the end of the Try block, but not in a Finally.
                ' An exception from SwitchCursor itself would therefore escape this handler.
                SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, cName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Writes all cadPoints of WCADPolyLinesOnSurface as arrows to an STL file in the documents folder.
        ''' </summary>
        Private Sub Command_WriteAllCadPointsToSTLFile()

            Dim cName = $"{ConstClassName} - {NameOf(Command_WriteAllCadPointsToSTL)}"

            Try
                ' waiting cursor
                SwitchCursor(Cursors.Wait)

                If WCADPolyLinesOnSurface Is Nothing Then
                    ' Without the polyline container there is no point list, so the method fails
                    ' early. The Finally block below still restores the cursor.
                    Throw New InvalidOperationException($"{NameOf(WCADPolyLinesOnSurface)} Is Nothing")
                End If

                ' NameOf yields just AllCADPoints. For a feature named CIR1 the file is therefore
                ' AllItems_AllCADPoints_CIR1_HelixToolkit.stl in the user's Documents folder.
                Dim fileName As String = $"AllItems_{NameOf(WCADPolyLinesOnSurface.AllCADPoints)}_{Me.PCDFeatureView.Name}_HelixToolkit"
                Dim stlPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), $"{fileName}.stl")

                ' WriteAllPointsToSTL calls back into the lambda with the points and the target
                ' path, so the geometry building and export are decided here.
                WCADPolyLinesOnSurface.WriteAllPointsToSTL(stlPath,
                    Sub(points As IEnumerable(Of ClsWrapperCadPointOnSurface), path As String)
                        Dim model As New Model3DGroup()
                        For Each point As ClsWrapperCadPointOnSurface In points
                            ' Each vector point becomes a yellow arrow added to the shared
                            ' Model3DGroup, drawn with the values 10 and 2.
                            ClsHelixToolkitDrawing.DrawVectorPointAsArrow(point.VP, model, 10, 2, System.Windows.Media.Colors.Yellow)
                        Next
                        ' The whole model is exported once after every arrow has been added, with
                        ' Model as the name passed to ExportToStl.
                        ClsHelixToolkitDrawing.ExportToStl(model, path, "Model")
                        Trace.WriteLine($"STL wird gespeichert in: {path}")
                    End Sub, True)

            Catch ex As Exception

                MessageBox.Show(ex.Message, cName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' normal cursor
                SwitchCursor(Cursors.Arrow)
            End Try

        End Sub

        ''' <summary>
        ''' True if there are cadPoints to write to an STL file.
        ''' </summary>
        Private Function CanWriteAllCadPointsToSTL() As Boolean
            ' AndAlso short-circuits, so AllCADPoints is only read when the container exists and
            ' Count only when the list exists. The result is False for a missing container, a
            ' missing list or an empty list.
            Return WCADPolyLinesOnSurface IsNot Nothing AndAlso WCADPolyLinesOnSurface.AllCADPoints IsNot Nothing AndAlso WCADPolyLinesOnSurface.AllCADPoints.Count > 0
        End Function

#End Region ' Methods

    End Class

End Namespace
