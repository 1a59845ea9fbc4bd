' Writes the first search run (SL1) for one CSV feature into a PCDLRN command list.
' Schreibe_Suchlauf1_Schaftantastung runs in a fixed order: VAP pre-alignment, a strategy- and
' EnumVWMP-dependent chain of approach moves, rotations and pre-alignment measurements, and an
' optional plane measurement. It then puts the cursor back behind the anchor that
' IfBlockFürSuchlauf2 returns. Schreibe_Suchlauf1_ManuelleInLochmitteFahren writes an IF block on
' SL1==1 for a manual move into the hole centre, with a learned alignment, and calls
' Schreibe_Suchlauf1_VariableSL1 to write the SL1 variable inside that block. Every method takes
' cmd ByRef and leaves it where the caller should keep inserting. The methods also share m_ state
' such as m_PlaneKS, m_FeatureKS and m_LastAlignmentUID.
Imports System.Globalization
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung

Namespace WriteFeaturesToPP

    ''' <summary>
    ''' Class für die Erzeugung von Suchlauf 1 für alle instanzierten Features
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ClsSchreibeSuchlauf1
        ''' <summary>
        ''' Helper for pre-alignment over the hole measurement, created once in the constructor and
        ''' used only in the Case Else fallback of the pre-alignment selection in
        ''' Schreibe_Suchlauf1_Schaftantastung.
        ''' </summary>
        Private ReadOnly VorausrichtungÜberLochmessung As ClsVorausrichtungÜberLochmessung

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            Dim NameOfSub As String = String.Format("{0} - Sub New()", "ClsSchreibeVWGHellgruen")
            ' If creating the helper fails, the error is only shown in a warning box and not
            ' rethrown, so the field stays Nothing.
            Try
                VorausrichtungÜberLochmessung = New ClsVorausrichtungÜberLochmessung()
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, NameOfSub, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Schreibt den Schaftantastpfad im Suchlauf 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Function Schreibe_Suchlauf1_Schaftantastung(ByRef cmd As PCDLRN.Command,
                                                          ByVal curCSVFeature As ClsCSVFeature,
                                                          ByRef sMeasPlaneID As String,
                                                          Optional ByRef IsRotateToPlaneKS As Boolean = False) As String
            ' Stays empty unless the whole write sequence runs through, so an empty return tells
            ' the caller that an exception was caught and reported.
            Dim result As String = String.Empty
            Dim NameOfSub As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeSuchlauf1", "Schreibe_Suchlauf1_Schaftantastung")

            Try
                '---------------------------------------------------------------------------------
                '       SUCHLAUF1 Teil 1 (Schaftantastung) WRITE
                '---------------------------------------------------------------------------------
                Dim cmds As PCDLRN.Commands = cmd.Parent

                Dim PrehitCMD As Double = Schreibe_DMISLikeToPP.GetCurrentPrehit(cmd)
                ' Read once here and only checked again after the position-detection block, where
                ' it decides whether the plane-on-top measurement is written.
                Dim sMethod As String = curCSVFeature.GetMessStrategyName()
                Dim csvFeatureCommandsWriter As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, curCSVFeature.AsyncBackgroundWorker)
                Dim cc As New oWriteAlignmentCommandsForVW(curCSVFeature)

                ' Writes or finds the IF block for search run 2 and keeps its UID; at the end cmd
                ' is set back to that command and insertion goes on after it.
                Dim uidSuchlauf2 As ClsUID = csvFeatureCommandsWriter.SchreibeSuchlauf.IfBlockFürSuchlauf2(cmd)
                ''-- Vorausrichtung über VAP-Messung
                Dim VWLochmessung As ClsVWLochMessung = curCSVFeature.Hitpattern.VWLochMessung
                ' Taken from the feature's hit pattern; the VAP pre-alignment below is written for
                ' every feature, before any check of the position-detection hits.
                Dim VapHits As ClsVWHits = VWLochmessung.VapHits
                Schreibe_Ausrichtung_VorausrichtungÜberVAP(cmd, curCSVFeature, VapHits)

                ''-- Vorpositionierung des Punktes
                Dim sMethodAktuell As String = curCSVFeature.GetMessStrategyName()
                Dim ignoreSelectedAlignment As Boolean = False

                ' The whole strategy and EnumVWMP chain runs only when position-detection hits
                ' exist; with an empty list the method goes straight to the plane-on-top check and
                ' the cursor reset.
                If VWLochmessung.LagebestHits.Count > 0 Then
                    ' For LB and LA a move between the VAP and the first position-detection hit is
                    ' written; LD, LF, LG and HM only set the flag. A set flag skips both later
                    ' moves to the feature centre along the feature normal.
                    Select Case sMethodAktuell
                        Case "VWG_LB" ','Lochbereich auf Kreis
                            ignoreSelectedAlignment = True
                            Schreibe_DMISLikeToPP.Schreibe_MoveCommand_LB_BetweenVAPAnd1stLageerkennungspunktOnCircle(cmd, VWLochmessung.LagebestHits, VapHits, curCSVFeature)
                        Case "VWG_LA" ','Lochbereich auf Langloch
                            ignoreSelectedAlignment = True
                            Schreibe_DMISLikeToPP.Schreibe_MoveCommand_LB_BetweenVAPAnd1stLageerkennungspunktOnCircle(cmd, VWLochmessung.LagebestHits, VapHits, curCSVFeature)
                        Case "VWG_LD", "VWG_LF", "VWG_LG", "VWG_HM"
                            ignoreSelectedAlignment = True
                    End Select

                    ' Separate writer whose VW-specific sub-writers (SchreibeMove,
                    ' SchreibeVWAusrichtung, SchreibeMeasCircle and others) produce the moves,
                    ' rotations and pre-alignment measurements chosen per EnumVWMP below.
                    Dim csvFeatureCommandsWriterVW As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, curCSVFeature.AsyncBackgroundWorker)
                    ' First EnumVWMP stage: choose the approach move into the feature and, in some
                    ' cases, rotate the coordinate system before the pre-alignment measurement.
                    Select Case curCSVFeature.EnumVWMP
                        Case ENUM_VWMP.VWMP_002_App_OhneAuswerten, ENUM_VWMP.VWMP_018_App_OhneAuswerten_OhneRotation
                            'CSVFeature MH+MF werden bereits hier auf V1 gesetzt, und die Lochrichtung bereits hier ausgerichtet.
                            'Und diese Ausrichtung wird wieder rückgängig gemacht bei SL2.
                            'Deshalb kein Eindrehen über GenericFeature auf Lochrichtung!
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                            ' The rotation onto the nominal hole direction is written only when
                            ' the CSV settings use the workpiece coordinate system; any other
                            ' system gets just the central approach move.
                            Select Case curCSVFeature.CSVSettings.Koordinatensystem
                                Case oCSVSettings.ENUM_KOORDINATENSYSTEM.Werkstuck
                                    Schreibe_DMISLikeToPP.Schreibe_KommentarNoReport(cmd, New String() {"Ausrichtung der Raumachse des aktuellen Koordinatensystems", "in Lochsollrichtung"}, curCSVFeature.ArmAssignment)
                                    cc.EindrehenAufSollLochrichtung(cmd)
                            End Select

                        Case ENUM_VWMP.VWMP_006_Kegelsenkung_A, ENUM_VWMP.VWMP_008_Zylindersenkung_A, ENUM_VWMP.VWMP_010_Senkkreis_A, ENUM_VWMP.VWMP_014_Gewindebohrung_A
                            'CSVFeature MH+MF werden bereits hier auf V1 gesetzt, und die Lochrichtung bereits hier ausgerichtet.
                            'Und diese Ausrichtung wird wieder rückgängig gemacht bei SL2.
                            'Deshalb kein Eindrehen über GenericFeature auf Lochrichtung!
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                            Select Case curCSVFeature.CSVSettings.Koordinatensystem
                                Case oCSVSettings.ENUM_KOORDINATENSYSTEM.Werkstuck
                                    Schreibe_DMISLikeToPP.Schreibe_KommentarNoReport(cmd, New String() {"Ausrichtung der Raumachse des aktuellen Koordinatensystems", "in Lochsollrichtung"}, curCSVFeature.ArmAssignment)
                                    ' Main axis first, then the secondary axis, so both axes of
                                    ' the current system follow the nominal hole direction.
                                    csvFeatureCommandsWriterVW.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd) 'KOS-Achse in Lochsollrichtung ausrichten.
                                    csvFeatureCommandsWriterVW.SchreibeVWAusrichtung.EindrehenAufSollLochrichtungNebenachse(cmd)
                            End Select

                        Case ENUM_VWMP.VWMP_001_JustageVorVWM_0SHP_1Hits_A,
                             ENUM_VWMP.VWMP_005_JustageVorVWM_1SHP_2Hits_A,
                             ENUM_VWMP.VWMP_009_JustageVorVWM_1SHP_3Hits_A,
                             ENUM_VWMP.VWMP_011_JustageVorVWM_1SHP_4Hits_A,
                             ENUM_VWMP.VWMP_012_JustageVorVWM_2SHP_0Hits,
                             ENUM_VWMP.VWMP_013_JustageVorVWM_2SHP_1Hits,
                             ENUM_VWMP.VWMP_016_JustageVorVWM_2SHP_2Hits,
                             ENUM_VWMP.VWMP_017_JustageVorVWM_3SHP_0Hits,
                             ENUM_VWMP.VWMP_020_JustageVorVWM_3SHP_1Hits,
                             ENUM_VWMP.VWMP_021_JustageVorVWM_3SHP_2Hits,
                             ENUM_VWMP.VWMP_023_JustageVorVWM_2SHP_LD,
                             ENUM_VWMP.VWMP_024_JustageVorVWM_2SHP_MH
                            'CSVFeature MH+MF werden bereits hier auf V1 gesetzt.
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)

                        ' Slots do not use the central approach point; the move goes to the
                        ' element centre at the standoff distance along the nominal hole vector.
                        Case ENUM_VWMP.VWMP_004_Langloch_A
                            csvFeatureCommandsWriterVW.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung(cmd)

                        Case Else
                            ' Only when the caller asks for a plane coordinate system: rotate from
                            ' m_PlaneKS to m_FeatureKS. The setting chooses between the
                            ' angle-between-matrices form and the generic-features form, and the
                            ' rotation back at the end uses the same setting.
                            If IsRotateToPlaneKS = True Then
                                If My.Settings.IsEinDrehenUeberWinkel Then
                                    Schreibe_DMISLikeToPP.Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_PlaneKS, m_FeatureKS, curCSVFeature, Nothing)
                                Else
                                    Schreibe_DMISLikeToPP.Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufLochrichtung_DMISLike(cmd, curCSVFeature)
                                End If
                            End If
                    End Select
                    ''--- End of Select Case VWMP.CurrentValue
                    If ignoreSelectedAlignment = False Then
                        ' Enum values in this list were already positioned by the first stage;
                        ' every other value, if the strategy did not set ignoreSelectedAlignment,
                        ' gets a move to the feature centre along the feature normal.
                        Select Case curCSVFeature.EnumVWMP
                            Case ENUM_VWMP.VWMP_001_JustageVorVWM_0SHP_1Hits_A, _
                                ENUM_VWMP.VWMP_002_App_OhneAuswerten, _
                                ENUM_VWMP.VWMP_003_JustageVorVWM_1SHP_0Hits, _
                                ENUM_VWMP.VWMP_004_Langloch_A, _
                                ENUM_VWMP.VWMP_005_JustageVorVWM_1SHP_2Hits_A, _
                                ENUM_VWMP.VWMP_006_Kegelsenkung_A, _
                                ENUM_VWMP.VWMP_007_Kegelsenkung, _
                                ENUM_VWMP.VWMP_008_Zylindersenkung_A, _
                                ENUM_VWMP.VWMP_009_JustageVorVWM_1SHP_3Hits_A, _
                                ENUM_VWMP.VWMP_010_Senkkreis_A, _
                                ENUM_VWMP.VWMP_011_JustageVorVWM_1SHP_4Hits_A, _
                                ENUM_VWMP.VWMP_012_JustageVorVWM_2SHP_0Hits, _
                                ENUM_VWMP.VWMP_013_JustageVorVWM_2SHP_1Hits, _
                                ENUM_VWMP.VWMP_014_Gewindebohrung_A, _
                                ENUM_VWMP.VWMP_016_JustageVorVWM_2SHP_2Hits, _
                                ENUM_VWMP.VWMP_017_JustageVorVWM_3SHP_0Hits, _
                                ENUM_VWMP.VWMP_018_App_OhneAuswerten_OhneRotation, _
                                ENUM_VWMP.VWMP_019_Schweissmutter_A, _
                                ENUM_VWMP.VWMP_020_JustageVorVWM_3SHP_1Hits, _
                                ENUM_VWMP.VWMP_021_JustageVorVWM_3SHP_2Hits, _
                                ENUM_VWMP.VWMP_023_JustageVorVWM_2SHP_LD, _
                                ENUM_VWMP.VWMP_024_JustageVorVWM_2SHP_MH
                                '' nichts tun, Vorausrichtung ist bereits erfolgt
                            Case Else
                                Schreibe_DMISLikeToPP.Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)
                        End Select
                    End If

                    ''-- Anfahr-Move im SL1 hat für die normalen Bohrungen Vorhalteabstand, für die Anfahrt im SL2 nicht mehr!
                    ''-- Hier noch keine Kompensation berücksichtigen!!!
                    If sMethodAktuell = "VWG_HM" Then
                        ' For the HM strategy an approach move is added at the H2 offset from the
                        ' first VAP hit, so the VAP hit list needs at least one entry here. Per
                        ' the comment above, no compensation is applied yet.
                        Module_WriteMoves.Move_ToApproachHit_ByOffset(cmd, curCSVFeature, VWLochmessung.VapHits.Item(0).VP, curCSVFeature.Normteil.Hutmutter.H2)
                    End If

                    ' Second EnumVWMP stage: picks which pre-alignment measurement is written, as
                    ' a circle, a four-point slot or a rectangular hole, with the GA, GK, HA and
                    ' HK variants. Any value not listed falls back to the hole-measurement helper.
                    Select Case curCSVFeature.EnumVWMP
                        Case ENUM_VWMP.VWMP_001_JustageVorVWM_0SHP_1Hits_A, ENUM_VWMP.VWMP_002_App_OhneAuswerten, _
                            ENUM_VWMP.VWMP_003_JustageVorVWM_1SHP_0Hits, ENUM_VWMP.VWMP_004_Langloch_A
                            '' Vorausrichtung nach VW10126
                            csvFeatureCommandsWriterVW.SchreibeMeasCircle.VorausrichtungNachVW10126(cmd)

                        Case ENUM_VWMP.VWMP_005_JustageVorVWM_1SHP_2Hits_A, ENUM_VWMP.VWMP_006_Kegelsenkung_A, _
                          ENUM_VWMP.VWMP_008_Zylindersenkung_A, ENUM_VWMP.VWMP_021_JustageVorVWM_3SHP_2Hits, _
                          ENUM_VWMP.VWMP_023_JustageVorVWM_2SHP_LD, ENUM_VWMP.VWMP_024_JustageVorVWM_2SHP_MH
                            '' Vorausrichtung nach VW10126 mit vier Punkten messen
                            csvFeatureCommandsWriterVW.SchreibeLangloch.VorausrichtungLanglochNachVW10126MitVierPunkten(cmd)

                            ' Moves the insertion point behind the current command so the next
                            ' commands follow the four-point slot measurement.
                            cmds.InsertionPointAfter(cmd)
                        Case ENUM_VWMP.VWMP_009_JustageVorVWM_1SHP_3Hits_A, ENUM_VWMP.VWMP_010_Senkkreis_A, _
                         ENUM_VWMP.VWMP_011_JustageVorVWM_1SHP_4Hits_A, ENUM_VWMP.VWMP_012_JustageVorVWM_2SHP_0Hits
                            '' Vom Rechteckloch messen
                            csvFeatureCommandsWriterVW.SchreibeRechteckloch.VorausrichtungNachVW10126(cmd)

                        Case ENUM_VWMP.VWMP_013_JustageVorVWM_2SHP_1Hits, ENUM_VWMP.VWMP_014_Gewindebohrung_A
                            '' Achtung! Unterschiedliche Schreibroutine!
                            csvFeatureCommandsWriterVW.SchreibeMeasCircle.VorausrichtungNachVW10126GA(cmd)

                        Case ENUM_VWMP.VWMP_016_JustageVorVWM_2SHP_2Hits
                            '' Vorausrichtung nach VW10126 mit GK-Sonderbehandlung
                            csvFeatureCommandsWriterVW.SchreibeMeasCircle.VorausrichtungNachVW10126GK(cmd)

                        Case ENUM_VWMP.VWMP_017_JustageVorVWM_3SHP_0Hits, ENUM_VWMP.VWMP_018_App_OhneAuswerten_OhneRotation
                            '' Vorausrichtung nach VW10126 mit HA-Sonderbehandlung
                            csvFeatureCommandsWriterVW.SchreibeMeasCircle.VorausrichtungNachVW10126HA(cmd)

                        Case ENUM_VWMP.VWMP_019_Schweissmutter_A, ENUM_VWMP.VWMP_020_JustageVorVWM_3SHP_1Hits
                            '' Vorausrichtung nach VW10126 mit HK-Sonderbehandlung
                            csvFeatureCommandsWriterVW.SchreibeMeasCircle.VorausrichtungNachVW10126HK(cmd)

                        Case Else
                            ' Fallback for all other EnumVWMP values, using the position-detection
                            ' hits; it relies on the field that the constructor set up.
                            VorausrichtungÜberLochmessung.Schreibe_Ausrichtung_VorausrichtungÜberLochmessung(cmd, curCSVFeature, VWLochmessung.LagebestHits)
                    End Select

                    ''-- Sichtkontrolle
                    '' SL1
                    Select Case curCSVFeature.EnumVWMP
                        ' Move in die Mitte
                        Case ENUM_VWMP.VWMP_001_JustageVorVWM_0SHP_1Hits_A, ENUM_VWMP.VWMP_005_JustageVorVWM_1SHP_2Hits_A, _
                            ENUM_VWMP.VWMP_013_JustageVorVWM_2SHP_1Hits, ENUM_VWMP.VWMP_016_JustageVorVWM_2SHP_2Hits, _
                            ENUM_VWMP.VWMP_021_JustageVorVWM_3SHP_2Hits, ENUM_VWMP.VWMP_023_JustageVorVWM_2SHP_LD, _
                            ENUM_VWMP.VWMP_024_JustageVorVWM_2SHP_MH
                            ' These values only go back to the central approach point and write no
                            ' visual check, because their alignment is already done.
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                            '' keine Sichtkontrolle schreiben.

                        Case ENUM_VWMP.VWMP_002_App_OhneAuswerten, ENUM_VWMP.VWMP_003_JustageVorVWM_1SHP_0Hits, ENUM_VWMP.VWMP_004_Langloch_A
                            ' Move in die Mitte
                            Select Case curCSVFeature.CSVSettings.Koordinatensystem
                                ' As in the first stage, the rotation onto the nominal surface
                                ' direction is limited to the workpiece coordinate system; the
                                ' central move below is written in every case.
                                Case oCSVSettings.ENUM_KOORDINATENSYSTEM.Werkstuck
                                    Schreibe_DMISLikeToPP.Schreibe_KommentarNoReport(cmd, New String() {"Ausrichtung der Raumachse des aktuellen Koordinatensystems", "in Soll-Richtung der Fläche"}, curCSVFeature.ArmAssignment)
                                    csvFeatureCommandsWriterVW.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFläche(cmd)
                            End Select
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                            '' keine Sichtkontrolle schreiben.

                        Case ENUM_VWMP.VWMP_006_Kegelsenkung_A, ENUM_VWMP.VWMP_008_Zylindersenkung_A, _
                            ENUM_VWMP.VWMP_010_Senkkreis_A, ENUM_VWMP.VWMP_011_JustageVorVWM_1SHP_4Hits_A, _
                            ENUM_VWMP.VWMP_012_JustageVorVWM_2SHP_0Hits, ENUM_VWMP.VWMP_014_Gewindebohrung_A, _
                            ENUM_VWMP.VWMP_017_JustageVorVWM_3SHP_0Hits, ENUM_VWMP.VWMP_018_App_OhneAuswerten_OhneRotation, _
                            ENUM_VWMP.VWMP_019_Schweissmutter_A, ENUM_VWMP.VWMP_020_JustageVorVWM_3SHP_1Hits
                            '' Vorausrichten nach VW10126
                            Select Case curCSVFeature.CSVSettings.Koordinatensystem
                                ' Main and secondary axis are both rotated onto the nominal
                                ' surface direction before the move to the central approach point.
                                Case oCSVSettings.ENUM_KOORDINATENSYSTEM.Werkstuck
                                    Schreibe_DMISLikeToPP.Schreibe_KommentarNoReport(cmd, New String() {"Ausrichtung der Raumachse des aktuellen Koordinatensystems", "in Soll-Richtung der Fläche"}, curCSVFeature.ArmAssignment)
                                    csvFeatureCommandsWriterVW.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFläche(cmd)
                                    csvFeatureCommandsWriterVW.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)
                            End Select
                            DirectCast(curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent(), WAI.Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                            '' keine Sichtkontrolle schreiben.

                        Case Else
                            'Nur ausführen, wenn die Position noch nicht verschoben wurde
                            If ignoreSelectedAlignment = False Then
                                ' Skipped when a strategy set ignoreSelectedAlignment, because its
                                ' move was already written next to the position-detection hits.
                                Schreibe_DMISLikeToPP.Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)
                            End If
                    End Select

                    ' Last EnumVWMP stage: listed values need no rotation back. All others undo
                    ' the plane rotation from the first stage if IsRotateToPlaneKS is set.
                    Select Case curCSVFeature.EnumVWMP
                        Case ENUM_VWMP.VWMP_001_JustageVorVWM_0SHP_1Hits_A, ENUM_VWMP.VWMP_002_App_OhneAuswerten, _
                          ENUM_VWMP.VWMP_003_JustageVorVWM_1SHP_0Hits, ENUM_VWMP.VWMP_004_Langloch_A, _
                          ENUM_VWMP.VWMP_005_JustageVorVWM_1SHP_2Hits_A, ENUM_VWMP.VWMP_006_Kegelsenkung_A, _
                          ENUM_VWMP.VWMP_007_Kegelsenkung, ENUM_VWMP.VWMP_008_Zylindersenkung_A, _
                          ENUM_VWMP.VWMP_009_JustageVorVWM_1SHP_3Hits_A, ENUM_VWMP.VWMP_010_Senkkreis_A, _
                          ENUM_VWMP.VWMP_011_JustageVorVWM_1SHP_4Hits_A, ENUM_VWMP.VWMP_012_JustageVorVWM_2SHP_0Hits, _
                          ENUM_VWMP.VWMP_013_JustageVorVWM_2SHP_1Hits, ENUM_VWMP.VWMP_014_Gewindebohrung_A, _
                          ENUM_VWMP.VWMP_016_JustageVorVWM_2SHP_2Hits, _
                          ENUM_VWMP.VWMP_017_JustageVorVWM_3SHP_0Hits, ENUM_VWMP.VWMP_018_App_OhneAuswerten_OhneRotation, _
                          ENUM_VWMP.VWMP_019_Schweissmutter_A, ENUM_VWMP.VWMP_020_JustageVorVWM_3SHP_1Hits, _
                          ENUM_VWMP.VWMP_021_JustageVorVWM_3SHP_2Hits, ENUM_VWMP.VWMP_023_JustageVorVWM_2SHP_LD, _
                          ENUM_VWMP.VWMP_024_JustageVorVWM_2SHP_MH
                            '' nichts tun, Ausrichtung ist bereits erfolgt
                        Case Else
                            If IsRotateToPlaneKS = True Then
                                If My.Settings.IsEinDrehenUeberWinkel Then
                                    ' Arguments in the reverse order from the first stage
                                    ' (m_FeatureKS to m_PlaneKS), so this rotation returns the
                                    ' system to the plane coordinate system.
                                    Schreibe_DMISLikeToPP.Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_FeatureKS, m_PlaneKS, curCSVFeature, Nothing)
                                Else
                                    Schreibe_DMISLikeToPP.Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufPlane_DMISLike(cmd, curCSVFeature)
                                End If
                            End If
                    End Select
                End If

                ' Runs whether or not position-detection hits exist. For LA, LB and LG a move from
                ' the third position-detection hit to the plane on top is written, then a
                ' plane-based pre-alignment under a new plane ID.
                If sMethod = "VWG_LA" OrElse _
                   sMethod = "VWG_LB" OrElse sMethod = "VWG_LG" Then

                    Schreibe_DMISLikeToPP.Schreibe_MoveCommand_LB_Between3rdstLageerkennungspunktOnCircleAndPlaneOnTop(cmd, curCSVFeature, VWLochmessung.LagebestHits, VWLochmessung.PlaneOnTopHits, False)
                    Schreibe_Ausrichtung_VorausrichtungÜberEbenenMessung_LB(cmd, curCSVFeature, VWLochmessung.PlaneOnTopHits, GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE))

                End If

                ' Sets cmd, a ByRef parameter, back to the search-run-2 IF command found at the
                ' start, so both this method and the caller continue inserting right behind it.
                cmd = uidSuchlauf2.FindCommandAndPositionCursorBehindIt
                cmds.InsertionPointAfter(cmd)
                ' After all alignments for SL1 are written, the current alignment ID becomes the
                ' return value, and later steps refer to it.
                result = GetID.GetCurrentAlignmentID(curCSVFeature)
                '' ------------------------ End of SL1 Teil 1 Schaftantastung WRITE -------------------------------------------------------

            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, NameOfSub, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Schreibt die manuelle verfahrt in die Lochmitte im Suchlauf 1.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Function Schreibe_Suchlauf1_ManuelleInLochmitteFahren(ByRef cmd As PCDLRN.Command,
                                            ByVal curCSVFeature As ClsCSVFeature,
                                            ByVal IsRotateToPlaneKS As Boolean) As String
            ' Empty on failure; on success it holds the ID of the learned alignment written below.
            Dim result As String = String.Empty
            Dim NameOfSub As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeSuchlauf1", "Schreibe_Suchlauf1_ManuelleInLochmitteFahren")

            Try
                '---------------------------------------------------------------------------------
                '       SUCHLAUF1 Teil 2 Manuelle verfahrt in die Lochmitte WRITE
                '---------------------------------------------------------------------------------
                Dim cmds As PCDLRN.Commands = cmd.Parent

                Dim PrehitCMD As Double = Schreibe_DMISLikeToPP.GetCurrentPrehit(cmd)
                ' Normal for the manual position: the plane normal when rotating into the plane
                ' coordinate system, otherwise the feature normal, each moved forward from CAD to
                ' part coordinates.
                Dim vPlaneNormalVector As New WAI.Vektor3
                If IsRotateToPlaneKS = True Then
                    vPlaneNormalVector = Schreibe_DMISLikeToPP.Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, m_PlaneNormalVector)
                Else
                    vPlaneNormalVector = Schreibe_DMISLikeToPP.Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, m_FeatureNormalVector)
                End If
                ' Countersink A overrides the choice above and always uses the plane normal,
                ' turned into local coordinates at cmd instead of the CAD-to-part transform.
                If curCSVFeature.EnumVWMP = ENUM_VWMP.VWMP_006_Kegelsenkung_A Then
                    vPlaneNormalVector = m_PlaneNormalVector.ToLocalCoordinates(cmd)
                End If

                Dim uidSuchlauf2 As New ClsUID()
                Dim uidSuchlauf2EndIF As New ClsUID()
                Dim sSL1 As String = String.Empty

                ' The IF is written with the placeholder condition "1"; its UID is kept so the
                ' real SL1 condition can be set once the interrupt command behind it exists.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_IF, True)
                cmd.PutText("1", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_EB_CONDITION, 0)
                cmd.GetUniqueID(uidSuchlauf2.Hi, uidSuchlauf2.Lo)

                ' Resets the shared last-added UID to zero before the block is written.
                m_PCDCmdAddedUID.Hi = 0
                m_PCDCmdAddedUID.Lo = 0
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_INTERRUPT_CLASS, 0)
                cmds.InsertionPointAfter(cmd)

                ' Interrupt-control command with interrupt class 3, like the IF. Its UID is saved
                ' as uidSuchlauf2EndIF, and at the end the cursor is put behind it.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_INTERRUPT_CONTROL, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_INTERRUPT_CLASS, 0)
                cmd.GetUniqueID(uidSuchlauf2EndIF.Hi, uidSuchlauf2EndIF.Lo)
                ' Back to the IF: the condition becomes "SL1==1" and insertion continues right
                ' after the IF, so the commands below land between the IF and the interrupt
                ' command.
                cmd = cmds.FindByUniqueID(uidSuchlauf2.Hi, uidSuchlauf2.Lo)
                sSL1 = String.Concat("SL1==", CStr(1))
                cmd.SetExpression(sSL1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_EB_CONDITION, 0)  ' SL1Back
                cmds.InsertionPointAfter(cmd)

                ' Operator prompt: resource text, one space, then the feature name.
                Dim SCommentStr1 As String = String.Concat(Global.Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD.PCDComment_PleaseMoveTheProbeToTheCenterOf, Space(1), curCSVFeature.CSVFeatureName)
                Dim strCommentLongText As String = SCommentStr1
                cmds.InsertionPointAfter(cmd)

                ' Long-text comment with no motion and zero linear velocity; it carries the prompt
                ' for the operator.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_COMMENT, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.PutText("", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_STRING, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_IS_LONG_TEXT, 0)
                cmd.PutText(strCommentLongText, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_COMMENT, 1)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_USE_CORA_C, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_USE_POS, 0)
                cmd.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_MOTION_TYPE, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VELOCITY_LINEAR, 0)

                ' New point ID for the position definition; the three TRANS_ROT commands below
                ' refer to it by this name.
                Dim strPointID1 As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
                ' POS command written with interrupt toggle 2; after the alignment block a second
                ' POS with toggle 1 comes before the move into the centre.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_POS, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_INTERRUPT_CLASS, 0)
                ' Position definition at offset 0,0,0 with vPlaneNormalVector as the normal. The
                ' same I, J, K go into both the position and the vector fields.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_DEFPOS, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.PutText(strPointID1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_STRING, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRX, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRY, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRZ, 0)
                cmd.PutText(CStr(vPlaneNormalVector.I), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSI, 0)
                cmd.PutText(CStr(vPlaneNormalVector.J), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSJ, 0)
                cmd.PutText(CStr(vPlaneNormalVector.K), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSK, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRXY, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRYZ, 0)
                cmd.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POSRZX, 0)
                cmd.PutText(CStr(vPlaneNormalVector.I), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POS_VX, 0)
                cmd.PutText(CStr(vPlaneNormalVector.J), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POS_VY, 0)
                cmd.PutText(CStr(vPlaneNormalVector.K), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_POS_VZ, 0)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_ADD_POS_INC, 0)
                Dim uidDefPos As New oCmdUid
                cmd.GetUniqueID(uidDefPos.Hi, uidDefPos.Lo)
                ' The DEFPOS UID goes into the shared list of added features, so it can be found
                ' again later.
                m_AddedFeatures.Add(uidDefPos)

                ' Keeps the SL1 reference alignment in shared state, and the current program
                ' alignment as the learn-mode reference.
                m_RefAlignmentID_SL1 = GetID.GetCurrentAlignmentID(curCSVFeature)
                Dim RefAligment As String = cmds.CurrentAlignment.ID
                m_AlignmentID_LearnMode = RefAligment
                ' Reads a program setting through the expression engine; its string value becomes
                ' the first input of the learned alignment.
                Dim strIDSetting As PCDLRN.Variable = cmd.SolveExpression("GETSETTING(" & Chr(34) & "LangStr(57002)" & Chr(34) & ")")
                Dim strAlignmentID As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.AUSRICHTUNG)

                Dim sParameter() As String
                ' Feature in Aktuelle Messebene entlang der Norm verschieben
                Select Case curCSVFeature.EnumVWMP
                    Case ENUM_VWMP.VWMP_002_App_OhneAuswerten, ENUM_VWMP.VWMP_006_Kegelsenkung_A
                        sParameter = New String() {strIDSetting.StringValue, cmds.CurrentAlignment.ID}
                    Case Else
                        sParameter = New String() {strIDSetting.StringValue, m_AlignmentID_LearnMode}
                End Select
                ' Learned alignment under the new ID from strAlignmentID with mode toggle 2. Its
                ' UID goes into m_LastAlignmentUID so it can be found again for the redraw below.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_ALIG_LEARN, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.PutText(strAlignmentID, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_STRING, 0)  ' Messebene bekommt einen neuen Namen
                cmd.PutText(sParameter(0), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VAR_NUMERIC_INPUT_2, 1)
                cmd.PutText(sParameter(1), PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VAR_NUMERIC_INPUT_2, 2)
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_ALIG_MODE, 0)
                cmd.GetUniqueID(m_LastAlignmentUID.Hi, m_LastAlignmentUID.Lo)

                ''  TRANS/ROT (MEASURING_PLANE) in die Messebene hinzufügen.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_TRANS_ROT, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_TRANSROT_SYSTEM, 0)
                cmd.PutText(strPointID1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VAR_NUMERIC_INPUT_2, 0)

                ''  TRANS/ROT (MEASURING_PLANE) in die aktuelle Basis verschieben
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_TRANS_ROT, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(3, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_TRANSROT_SYSTEM, 0)
                cmd.PutText(strPointID1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VAR_NUMERIC_INPUT_2, 0)

                ''  TRANS/ROT (MEASURING_PLANE) in die aktuelle Ausrichtung verschieben
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_TRANS_ROT, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_TRANSROT_SYSTEM, 0)
                cmd.PutText(strPointID1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_VAR_NUMERIC_INPUT_2, 0)

                ' Closes the transformation list; its UID is kept so cmd can return to it after
                ' the redraw.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_ITEMS_TRANSFORMED, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True

                Dim cmdMoveDefine As New oCmdUid

                cmd.GetUniqueID(cmdMoveDefine.Hi, cmdMoveDefine.Lo)
                ' The learned alignment is redrawn after its transformation items are added, then
                ' cmd is set back to ITEMS_TRANSFORMED for the calls that follow.
                cmd = cmds.FindByUniqueID(m_LastAlignmentUID.Hi, m_LastAlignmentUID.Lo)
                cmd.ReDraw()

                cmd = cmds.FindByUniqueID(cmdMoveDefine.Hi, cmdMoveDefine.Lo)

                ' Writes the SL1 comment and variable definition; this also moves cmd, which is
                ' passed ByRef.
                Call Schreibe_Suchlauf1_VariableSL1(cmd, curCSVFeature)

                ' Bis hier sind die Kommandos neu hinzugefügt worden.
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_POS, True)
                Call Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, curCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_INTERRUPT_CLASS, 0)
                If curCSVFeature.EnumVWMP = ENUM_VWMP.VWMP_006_Kegelsenkung_A Then
                    Dim csvFeatureCommandsWriter As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, curCSVFeature.AsyncBackgroundWorker)
                    csvFeatureCommandsWriter.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerFläche(cmd)
                Else
                    Schreibe_DMISLikeToPP.Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)
                End If

                ' Puts the cursor behind the interrupt command, so the caller's next commands come
                ' after the whole SL1 block.
                cmd = cmds.FindByUniqueID(uidSuchlauf2EndIF.Hi, uidSuchlauf2EndIF.Lo)
                cmds.InsertionPointAfter(cmd)
                result = strAlignmentID
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, NameOfSub, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Schreibt die Suchlauf1 Variable.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub Schreibe_Suchlauf1_VariableSL1(ByRef cmd As PCDLRN.Command, ByVal CurCSVFeature As ClsCSVFeature,
                                                            Optional ByVal IsForcedLageErkennung As Boolean = False)
            Try
                ' Parent list for the commands added below; cmd ends on the new variable
                ' definition.
                Dim cmds As PCDLRN.Commands = cmd.Parent
                '--------- Kommentar (3. konfigurierbarer Text SL1 Def. Pos.)
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_COMMENT, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CurCSVFeature.ArmAssignment, False)
                cmd.Marked = True

                ' Long-text toggle 4 for the fixed "$$ SUCHLAUF 1" marker comment.
                cmd.SetToggleString(4, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_IS_LONG_TEXT, 0)
                cmd.PutText("$$ SUCHLAUF 1", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_COMMENT, 1)
                cmd.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_USE_CORA_C, 0)
                '-------- Definiere Variable
                cmd = cmds.Add(PCDLRN.OBTYPE.PCDCMD_DEFINEVARIABLE, True)
                Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CurCSVFeature.ArmAssignment, False)
                cmd.Marked = True
                ' Defines the variable SL1, the same name that the IF condition "SL1==1" in the
                ' manual-move block checks.
                cmd.PutText("SL1", PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_ARRAY, 0)

                ' SL1-Wert
                '----------------------------------------------------------------------------
                ' Neuen Wert für SL1 bestimmen (Forced Lageerkennung führt zu keiner Änderung)
                '----------------------------------------------------------------------------
                Dim strSuchlauf1 As String = "0"

                ' Turns the search-run setting into the variable value: SuchlaufEins gives "1",
                ' SuchlaufZwei gives "2", and any other setting keeps "0". For example,
                ' SuchlaufEins sets SL1 to 1, which matches the condition SL1==1.
                Select Case CurCSVFeature.CSVSettings.Suchlauf1
                    Case oCSVSettings.ENUM_SUCHLAUF.SuchlaufEins
                        strSuchlauf1 = "1"
                    Case oCSVSettings.ENUM_SUCHLAUF.SuchlaufZwei
                        strSuchlauf1 = "2"
                End Select

                ' The value goes into the condition field of the variable command, and insertion
                ' goes on after it.
                cmd.PutText(strSuchlauf1, PCDLRN.ENUM_FIELD_TYPES.PCDFIELD_EB_CONDITION, 0)
                cmds.InsertionPointAfter(cmd)

            Catch ex As Exception
                ' Errors go to the shared exception reporter with the method name and are not
                ' rethrown, so the caller cannot tell whether the variable was written.
                Call GenericExeptionMessage(ex, "Schreibe_Suchlauf1_VariableSL1")
            End Try
        End Sub

    End Class
End Namespace
