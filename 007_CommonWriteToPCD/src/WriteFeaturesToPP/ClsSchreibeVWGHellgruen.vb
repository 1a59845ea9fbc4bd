' Writes the part-program commands for one hole feature as a fixed sequence of steps: header
' comments, zero-point shift, orientation, approach move, search runs, plane measurement and
' re-alignment, hole measurement, return move, recall of the evaluation alignment, projection onto
' the measured plane and a quality dimension. Each step branches on curCSVFeature.EnumVWMP. The
' six types CA, LE, EG, GA, HA and LG get their own numbered step comments and writer calls from
' ClsWritePCDCommandsFromCSVFeature. Every other type takes a generic path whose circle or slot
' choice comes from MST.StrategyName. The plane ID kept in m_IDMeasPlane and the measured-feature
' ID in resMeasFeature are produced in the middle steps and consumed by the projection at the end,
' so those steps must stay in this order. A second progress bar is shown while the sequence runs
' and is always hidden again in the Finally block.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.WriteToPCD.WriteAusrichtungNS
Imports Common.BasisKlassen

Namespace WriteFeaturesToPP
    ''' <summary>
    ''' Schreibt die Registry Features in die Partprogramm Datei
    ''' </summary>
    Public Class ClsSchreibeVWGHellgruen
        ''' <summary>
        ''' Writer used only on the generic path to measure the hole itself when the feature type is
        ''' none of the six handled types.
        ''' </summary>
        Private ReadOnly FeatureMessungLochHellgruen As ClsFeatureMessungLochHellgruen
        ''' <summary>
        ''' Writer for the first search run; used for every feature type, both for the variable run
        ''' and for the shaft probing.
        ''' </summary>
        Private ReadOnly SchreibeSuchlauf1 As ClsSchreibeSuchlauf1
        Private ReadOnly Progress As IProgress(Of ClsStatusBarInfo)

        ''' <summary>
        ''' Builds the two writer helpers and stores the caller's progress sink. If a constructor
        ''' throws, the exception is shown in a message box and not rethrown, so the object is still
        ''' returned with the unassigned ReadOnly fields left as Nothing.
        ''' </summary>
        Public Sub New(_Progress As IProgress(Of ClsStatusBarInfo))
            Dim CurrentMethod As String = $"{NameOf(ClsSchreibeVWGHellgruen)} - Sub New()"

            Try
                Progress = _Progress
                FeatureMessungLochHellgruen = New ClsFeatureMessungLochHellgruen()
                SchreibeSuchlauf1 = New ClsSchreibeSuchlauf1()
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, CurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the complete command sequence for curCSVFeature at cmd. Returns True only when
        ''' every step, including the final quality dimension, ran without exception. Returns False
        ''' when an exception is caught or when the recall of the evaluation alignment fails. Every
        ''' writer below receives the same cmd, so the order of these calls is the order in which
        ''' the steps are generated.
        ''' </summary>
        Public Function Schreibe_VWG_Hellgruen(ByRef cmd As PCDLRN.Command, curCSVFeature As ProcessINSFile.ProcessINSFile.ClsCSVFeature, ByRef AsyncBackgroundWorker As BackgroundWorker) As Boolean
            ' The result stays False until the very last statement of the Try block, so an early
            ' exit or a caught exception both report failure.
            Schreibe_VWG_Hellgruen = False
            Dim CurrentMethod As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", NameOf(ClsSchreibeVWGHellgruen), NameOf(Schreibe_VWG_Hellgruen))

            Try
                ' When m_IsXMLFileAskedFor is False, the insertion point of the command collection
                ' that owns cmd is placed after cmd, so the generated commands follow the current
                ' command.
                If m_IsXMLFileAskedFor = False Then
                    With cmd.Parent
                        .InsertionPointAfter(cmd)
                        With DirectCast(.Parent, PCDLRN.PartProgram).Parent.Parent
                        End With
                    End With
                End If

                ' One command writer per feature, bound to this feature and worker, supplies the
                ' move, plane, alignment, search and measurement writers for the six
                ' standard-specific types.
                Dim WritePCDCommands As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)

                ' The hole points are computed once in CAD reference. The result is read later for
                ' the flip-dependent prehit distance (LG), the AlignHits count that gates the
                ' secondary-axis alignment, and the FeatHits handed to the generic measurement.
                Dim LochMessung As ProcessINSFile.VWLochmessung.ClsVWLochMessung = Berechne_AlleVWLochPunkteInCADReference(curCSVFeature, cmd)

                ' The worker and a fresh second status-bar object are attached to the feature, so
                ' the writers called below can report through the feature itself.
                curCSVFeature.AsyncBackgroundWorker = AsyncBackgroundWorker
                curCSVFeature.StatusBarInfoTwo = New ClsStatusBarInfo
                ' The bar length is the number of steps the feature type needs, as given by
                ' GetStepsForVWNorm. It is written both to the status info and, below, to the
                ' progress bar object itself.
                curCSVFeature.StatusBarInfoTwo.[PGBMaximum] = curCSVFeature.GetStepsForVWNorm()
                curCSVFeature.StatusBarInfoTwo.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.ProgressbarTwo
                curCSVFeature.StatusBarInfoTwo.Visibility = Visibility.Visible

                With curCSVFeature.StatusBarInfoTwo.ProgressbarTwo
                    .Maximum = curCSVFeature.GetStepsForVWNorm()
                    .Visibility = Visibility.Visible
                End With

                ' Collects the two header lines (standard reference and section title) for the six
                ' standard-specific types. For any other type nothing is added and no header is
                ' written.
                Dim m_tempColl As New List(Of String)
                '4.2.3.1 Messung Rundloch bis 10 mm Durchmesser
                '7. Schritt: Messung des Rundloches als Kreis mit 4 Punkten bei einer Eintauchtiefe(in
                'Eintauchrichtung) von 0,3 mm bei Stahl, 0,5 mm bei Aluminium

                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA
                        If curCSVFeature.IsDurchmesserGGZehn Then
                            m_tempColl.Add($"Beginn der Schrittfolge für CA gemäß MELLETOR 10126-3-1: 2018-02 Seite 20")
                            m_tempColl.Add($"4.2.3.2 Messung Rundloch größer als 10 mm Durchmesser")
                        Else
                            m_tempColl.Add($"Beginn der Schrittfolge für CA gemäß MELLETOR 10126-3-1: 2018-02 Seite 17")
                            m_tempColl.Add($"4.2.3.1 Messung Rundloch bis 10 mm Durchmesser")
                        End If
                        ' Each header is tagged as step 1, so it belongs to the first step of the
                        ' progress sequence.
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE
                        ' For LE the slot length class decides between the long-slot and
                        ' short-slot section; the call after the If is identical in both cases.
                        If curCSVFeature.IsLangesLangloch Then
                            m_tempColl.Add($"Beginn der Schrittfolge für DG gemäß MELLETOR 10126-3-2: 2018-02 Seite 12")
                            m_tempColl.Add($"4.1.3.1 Langes Langloch")
                        Else
                            m_tempColl.Add($"Beginn der Schrittfolge für DG gemäß MELLETOR 10126-3-2: 2018-02 Seite 15")
                            m_tempColl.Add($"4.1.3.2 Kurzes Langloch")
                        End If
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG
                        ' For EG the long or short rectangular-hole section is chosen by
                        ' IsLangesRechteckloch.
                        If curCSVFeature.IsLangesRechteckloch Then
                            m_tempColl.Add($"Beginn der Schrittfolge für EG gemäß MELLETOR 10126-3-3: 2018-02 Seite 13")
                            m_tempColl.Add($"4.1.3.1 Langes Reckeckloch")
                        Else
                            m_tempColl.Add($"Beginn der Schrittfolge für EG gemäß MELLETOR 10126-3-3: 2018-02 Seite 17")
                            m_tempColl.Add($"4.1.3.2 Kurzes Reckeckloch")
                        End If
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA
                        ' For GA the same diameter flag as for round holes chooses between the
                        ' N-gon sections for an inscribed diameter of at least 10 mm and below 10
                        ' mm.
                        If curCSVFeature.IsDurchmesserGGZehn Then
                            m_tempColl.Add($"Beginn der Schrittfolge für GA gemäß MELLETOR 10126-3-3: 2018-02 Seite 20")
                            m_tempColl.Add($"4.4.3.2 Messung N-Eckloch mit eingeschlossenem ∅ ≥ 10 mm")
                        Else
                            m_tempColl.Add($"Beginn der Schrittfolge für GA gemäß MELLETOR 10126-3-3: 2018-02 Seite 74")
                            m_tempColl.Add($"4.4.3.1 Messung N-Eckloch mit eingeschlossenem ∅ < 10mm")
                        End If
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        ' The direction text defaults to "in Durchzugsrichtung". It is replaced
                        ' only when the MTA attributes say the hole is not defined in that
                        ' direction, and it is then appended to the section title chosen by
                        ' diameter.
                        Dim strTexDeffinition As String = "in Durchzugsrichtung"
                        If (curCSVFeature.MathAttibutesMTA.IsDefiniertInDurchzugsrichtung = False) Then strTexDeffinition = "entgegen Durchzugsrichtung"
                        If curCSVFeature.IsDurchmesserGGZehn Then
                            m_tempColl.Add($"Beginn der Schrittfolge für HA gemäß MELLETOR 10126-3-1: 2018-02 Seite 61")
                            m_tempColl.Add($"4.5.3.2 Kragenrundloch  ∅ ≥ 10 mm {strTexDeffinition}")
                        Else
                            m_tempColl.Add($"Beginn der Schrittfolge für HA gemäß MELLETOR 10126-3-1: 2018-02 Seite 59")
                            m_tempColl.Add($"4.5.3.1 Kragenrundloch ∅ < 10mm {strTexDeffinition}")
                        End If
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        If curCSVFeature.IsLangesLangloch Then
                            If curCSVFeature.IsMeasuredInDurchzugsRichtung Then
                                m_tempColl.Add($"Beginn der Schrittfolge für LG gemäß MELLETOR 10126-3-2: 2018-02 Seite 67 (Tabelle 15)")
                                m_tempColl.Add($"4.4.3.1 Langes Kragenlangloch in Durchzugsrichtung")
                            Else
                                m_tempColl.Add($"Beginn der Schrittfolge für LG gemäß MELLETOR 10126-3-2: 2018-02 Seite 71 (Tabelle 16)")
                                m_tempColl.Add($"4.4.3.2 Langes Kragenlangloch entgegen Durchzugsrichtung")
                            End If
                        Else
                            If curCSVFeature.IsMeasuredInDurchzugsRichtung Then
                                m_tempColl.Add($"Beginn der Schrittfolge für LG gemäß MELLETOR 10126-3-2: 2018-02 Seite 74 (Tabelle 17)")
                                m_tempColl.Add($"4.4.3.3 Kurzes Kragenlangloch in Durchzugsrichtung")
                            Else
                                m_tempColl.Add($"Beginn der Schrittfolge für LG gemäß MELLETOR 10126-3-2: 2018-02 Seite 77 (Tabelle 18)")
                                m_tempColl.Add($"4.4.3.4 Kurzes Kragenlangloch entgegen Durchzugsrichtung")
                            End If
                        End If
                        Schreibe_KommentarNoReport(cmd, m_tempColl.ToArray, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_1)
                End Select

                ' The zero-point shift is written for every feature type, before any of the
                ' orientation branches that follow.
                Schreibe_NPVerschiebungInDenSollmittelpunktDesFeatures(cmd, curCSVFeature)

                ' Step 3, orientation. For the six standard-specific types the coordinate-system
                ' setting decides. UNDEFINED only writes a note that the measurement is in the
                ' local CAD system and writes no rotation. LOKAL and GLOBAL write the step-3 note
                ' and the rotation commands. Any other setting value writes nothing here.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.UNDEFINED
                                Schreibe_KommentarNoReport(cmd, New String() {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.LOKAL, ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.GLOBAL
                                Schreibe_KommentarNoReport(cmd, New String() {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems",
                                                            "in Soll-Lochrichtung"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                                ' Round and collar round holes are rotated onto the nominal hole
                                ' direction only, because a round hole has no secondary axis to
                                ' fix.
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                        End Select


                    ' For slots, the rotation onto the hole direction is followed by a rotation of
                    ' the secondary face axis, so the plane axis is fixed as well as the spatial
                    ' axis.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.UNDEFINED
                                Schreibe_KommentarNoReport(cmd, New String() {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.LOKAL, ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.GLOBAL
                                Schreibe_KommentarNoReport(cmd, New String() {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems",
                                                            "in Soll-Lochrichtung des Langloches"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)
                        End Select


                    ' The rectangular hole uses the same two rotations as the slot; only the
                    ' step-3 note differs, naming the long axis of the rectangle.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.UNDEFINED
                                Schreibe_KommentarNoReport(cmd, New String() {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.LOKAL, ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.GLOBAL
                                Schreibe_KommentarNoReport(cmd, New String() {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems in Soll-Lochrichtung und",
                                                            "Ausrichtung einer Ebenenachse in Soll-Lochrichtung der Längsachse des Rechteckloches"},
                                                curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)
                        End Select


                    ' The N-gon hole also writes both rotations. Its note describes aligning the
                    ' plane axis to a line through two opposite corners.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.UNDEFINED
                                Schreibe_KommentarNoReport(cmd, New String() {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.LOKAL, ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.GLOBAL
                                Schreibe_KommentarNoReport(cmd, New String() {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen KS in Soll-Richtung der Fläche",
                                                            "und Ausrichtung einer Ebenenachse auf eine Linie, die durch zwei gegenüberliegende",
                                                            "Eckpunkte des N-Eckloches verläuft"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)
                        End Select

                    ' The collar slot uses both rotations, like the slot.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.UNDEFINED
                                Schreibe_KommentarNoReport(cmd, New String() {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                            Case ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.LOKAL, ProcessINSFile.ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.GLOBAL
                                Schreibe_KommentarNoReport(cmd, New String() {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems in Soll-Lochrichtung und",
                                                            "Ausrichtung einer Ebenenachse in Soll-Lochrichtung der Längsachse des Kragenlangloches"},
                                                            curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_3)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)
                        End Select


                    ' Every other type skips the coordinate-system check. The application setting
                    ' IsEinDrehenUeberWinkel chooses between rotating from the CAD system m_CADKS
                    ' onto m_FeatureKS by angle and rotating over generic features onto a plane.
                    Case Else

                        If My.Settings.IsEinDrehenUeberWinkel Then
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_CADKS, m_FeatureKS, curCSVFeature, Nothing)
                        Else
                            Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufPlane_DMISLike(cmd, curCSVFeature)
                        End If


                End Select
                '2.12.1. Ausrichtung des Koordinatensystems
                '1. Schritt: Ausrichtung der Raumachse des aktuellen KS in dieNormalenrichtung der Istebene 1
                '2. Schritt: Verschiebung des aktuellen KS in die Istebene 1
                Select Case curCSVFeature.EnumVWMP
                    ' The six standard-specific types write nothing here. For other types marked
                    ' for a flipped vector, an offset by the material thickness is written before
                    ' the approach move. Its third argument is True and center vectors are added
                    ' to the offset, unlike the matching call after the measurement.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                    Case Else
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Dim boolIsAboveCenterOfMeasuredCircle As Boolean = False
                            Dim boolAddCenterVectorsForOffset As Boolean = True
                            Schreibe_Ausrichtung_Offset_Thickness(
                                  cmd,
                                  curCSVFeature,
                                  True,
                                  boolIsAboveCenterOfMeasuredCircle,
                                  boolAddCenterVectorsForOffset)
                        End If
                End Select

                ' Approach move to the element center. CA, LE, EG, GA and HA move to the lead
                ' distance along the face vector with an extra distance of 0.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        WritePCDCommands.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerFlächeMitAbstand(cmd, 0)

                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG 'Kragenlangloch
                        ' The collar slot uses the flip-dependent prehit distance from the
                        ' computed hole points, because the approach side depends on whether the
                        ' feature vector is flipped.
                        Dim PrehitDistance As Double = LochMessung.GetPrehitDistanceFlipDependent
                        WritePCDCommands.SchreibeMove.InElementMitteZumVektorDerFläche(cmd, PrehitDistance)

                    ' Every other type moves along the feature normal and uses the arm assignment
                    ' of the feature.
                    Case Else
                        'Move to Feature Center along Vector of Feature-Face (PREHITDISTANCE)
                        Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(
                                                      cmd,
                                                      curCSVFeature.ArmAssignment,
                                                      curCSVFeature)
                End Select

                ' Starts False and is handed unchanged to the manual and the shaft-probing
                ' search-run writers below.
                Dim chkFeature As Boolean = False
                ' The variable first search run is written for every feature type before the
                ' type-specific search run.
                SchreibeSuchlauf1.Schreibe_Suchlauf1_VariableSL1(cmd, curCSVFeature, False)

                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG,
                     ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        ' The standard-specific types write the search run through the command
                        ' writer. The returned alignment ID is stored in m_AlignmentID_SL1_1.
                        m_AlignmentID_SL1_1 = WritePCDCommands.SchreibeSuchlauf.Suchlauf1(cmd)
                    Case Else
                        ' Other types instead get a manual move into the hole center, and its
                        ' returned ID is stored in the same field.
                        m_AlignmentID_SL1_1 = SchreibeSuchlauf1.Schreibe_Suchlauf1_ManuelleInLochmitteFahren(cmd, curCSVFeature, chkFeature)
                End Select
                ' The shaft probing is written for every type, with an empty string as third
                ' argument; its ID goes to m_AlignmentID_SL1_2.
                m_AlignmentID_SL1_2 = SchreibeSuchlauf1.Schreibe_Suchlauf1_Schaftantastung(cmd, curCSVFeature, String.Empty, chkFeature)

                ' Each array defaults to one empty line. Only LE and LG are given step-16 text
                ' here, and the only branch that reads these arrays also fills tmpColl2 first, so
                ' the defaults are never written.
                Dim tmpColl As String() = New String() {""}
                Dim tmpColl2 As String() = New String() {""}
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE
                        tmpColl = New String() {$"Schritt 16: Messung der Ebene mit 4 Punkten im Abstand zum Soll-Lochrand von 3 mm"}
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        tmpColl = New String() {$"Schritt 16: Messung der Ebene mit 4 Punkten im Abstand von 3 mm vom Radienauslauf des Kragen"}
                End Select
                ' Plane measurement and re-alignment into the measured plane. In each
                ' standard-specific branch m_IDMeasPlane is first set by the plane measurement and
                ' then overwritten by the plane built after the rotation. The later projection
                ' therefore uses the rebuilt plane, not the first measured one.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 18: Messung der Ebene mit 3 Punkten im Abstand zum Lochrand von 3 mm"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_18)
                        ' Round and N-gon holes measure the plane first and then write the
                        ' rotation into its normal direction and the shift into the plane.
                        m_IDMeasPlane = WritePCDCommands.SchreibePlane.MessungIstEbene1(cmd)

                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 19: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1", $"Schritt 20: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_19)
                        WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)

                        m_IDMeasPlane = WritePCDCommands.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                        'Move to center of feature without compensationvalues
                        curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent.ToLocalCoordinates(cmd).WriteMoveCommand(cmd)

                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        tmpColl2 = New String() {$"Schritt 17: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1", $"Schritt 18: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}
                        ' For LE and LG the comment arrays prepared above are written, tagged as
                        ' steps 16 and 18.
                        Schreibe_KommentarNoReport(cmd, tmpColl, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_16)
                        m_IDMeasPlane = WritePCDCommands.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, tmpColl2, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_18)
                        WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        'Move Point CS along Plane Vector in Direction Feature Vector without calculation 
                        WritePCDCommands.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung(cmd)
                        m_IDMeasPlane = WritePCDCommands.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                    ' The rectangular hole follows the slot sequence, but its step numbers run
                    ' from 23 to 25.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 23: Messung einer Ebene mit 4 Punkten im Abstand zum Lochrand von 3 mm"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_23)
                        m_IDMeasPlane = WritePCDCommands.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 24: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1", $"Schritt 25: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_25)

                        WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        WritePCDCommands.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerLochSollrichtung(cmd)

                        m_IDMeasPlane = WritePCDCommands.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                    ' The collar round hole follows the round-hole sequence (plane, rotation,
                    ' rebuilt plane, central move), with its own note about the radius run-out.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 18: Schritt 18: Messung der Ebene mit 3 Punkten im Abstand von 3 mm vom",
                                                    "Radienauslauf der Lochung"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_18)
                        m_IDMeasPlane = WritePCDCommands.SchreibePlane.MessungIstEbene1(cmd)

                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 19: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1",
                                       $"Schritt 20: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_19)
                        WritePCDCommands.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        m_IDMeasPlane = WritePCDCommands.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                        'Move to center of feature without compensationvalues
                        curCSVFeature.FeatureMoves.GetCentralMoveToApproachFeatureFlipDependent.ToLocalCoordinates(cmd).WriteMoveCommand(cmd)
                    ' Other types move to the center along the plane normal, measure the plane
                    ' through the shared feature writer, and move back along the normal. There is
                    ' no rotation into the plane here.
                    Case Else
                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd,
                                                        curCSVFeature.ArmAssignment,
                                                        curCSVFeature)

                        m_IDMeasPlane = ClsSharedSchreibeFeature.Messung_Ebene(cmd, curCSVFeature)

                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd,
                                                        curCSVFeature.ArmAssignment,
                                                        curCSVFeature)

                End Select

                ' The second search run for the hole center is written for every feature type.
                Schreibe_Suchlauf2_CNCSucheLochmitte_DMISLike(cmd, curCSVFeature)
                ' These notes only document where the standard allows steps to be skipped; they do
                ' not change control flow, and every later step is still written. The LE and LG/IG
                ' notes are tagged as step 18.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE 'Langes Langloch
                        'optional: Wenn die Definition kurzes Langloch zutrifft, dann weiter mit Schritt 29.
                        Schreibe_KommentarNoReport(cmd, New String() {$"Optional: Wenn die Definition kurzes Langloch zutrifft, dann weiter mit Schritt 29."}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_18)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_IG, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG 'Langes Langloch
                        Schreibe_KommentarNoReport(cmd, New String() {$"Optional: Wenn die Definition langes Langloch zutrifft",
                                                    "dann weiter mit Schritt 19. – sonst weiter mit Schritt 29."}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_18)

                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG 'Langes Rechteckloch
                        ' For rectangular holes the note is written only when the hole is short,
                        ' and it is tagged as step 25.
                        If curCSVFeature.IsLangesRechteckloch = False Then Schreibe_KommentarNoReport(cmd, New String() {$"Wenn die Definition kurzes Rechteckloch zutrifft, dann weiter mit Schritt 36."}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_25)
                End Select
                Select Case curCSVFeature.EnumVWMP
                    ' LE, EG, GA and LG are excluded, because their secondary axis was already
                    ' fixed by the step-3 rotation.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                    Case Else
                        ' For CA, HA and the generic types the secondary-axis alignment is written
                        ' only when the computed hole points contain alignment hits. With zero
                        ' hits the step is omitted.
                        If LochMessung.AlignHits.Count > 0 Then
                            Module_Ausrichtung_Lochnebenachse.Schreibe_Ausrichtung_Lochnebenachse(cmd, curCSVFeature)
                        End If
                End Select

                ' Receives the ID of the measured hole feature, which the projection at the end
                ' uses as its input.
                Dim resMeasFeature As String = String.Empty
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA 'Rundloch
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 21: Messung des Rundloches als Kreis mit 4 Punkten bei einer Eintauchtiefe von",
                                                    "0,3 mm bei Stahl, 0,5 mm bei Aluminium "}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_21)
                        ' The round hole is measured as a circle by the standard-specific writer,
                        ' after a note that gives the probing depth for steel and aluminium.
                        resMeasFeature = WritePCDCommands.SchreibeMeasCircle.MessungNachVW10126(cmd)

                    ' Both slot types share the slot measurement and write no step comment of
                    ' their own here.
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        resMeasFeature = WritePCDCommands.SchreibeLangloch.MessungNachVW10126DG(cmd)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG 'Langes Rechteckloch
                        resMeasFeature = WritePCDCommands.SchreibeRechteckloch.MessungNachVW10126(cmd)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 21: Messung des N-Eckloches als Kreis mit N Punkten in der Lochung,",
                                    "immer in der Mitte der jeweiligen Seite, bei einer Eintauchtiefe von 0,3 mm bei Stahl, 0,5 mm bei Aluminium"},
                                    curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_21)
                        ' The N-gon hole is measured with the same circle writer as the round
                        ' hole; only its note differs.
                        resMeasFeature = WritePCDCommands.SchreibeMeasCircle.MessungNachVW10126(cmd)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        Schreibe_KommentarNoReport(cmd, New String() {$"Schritt 21: Messung des Kragenrundloches als Kreis mit 4 Punkten bei einer Eintauchtiefe von",
                                                    "0,5 mm vom Radienauslauf (in Eintauchrichtung)"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_21)
                        resMeasFeature = WritePCDCommands.SchreibeMeasCircle.MessungNachVW10126(cmd)

                    Case Else
                        ' For other types the strategy name picks the result ID. VWG_HA and VWG_LE
                        ' get the next free circle ID, VWG_IG the next free slot ID, and any other
                        ' name reuses the CSV feature name as the ID.
                        Select Case curCSVFeature.MST.StrategyName
                            Case Is = "VWG_HA", "VWG_LE"
                                'Rundloch / Langloch . 1 - Measured Element
                                Dim resResultCircle As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE)
                                ' The generic measurement uses the feature's measuring depth and
                                ' the FeatHits from the computed hole points.
                                resMeasFeature = FeatureMessungLochHellgruen.SchreibeMeasFeature(cmd, curCSVFeature, curCSVFeature.MeasureDepth, LochMessung.FeatHits, resResultCircle)
                            Case Is = "VWG_IG"
                                Dim resResultSlot As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT)
                                resMeasFeature = FeatureMessungLochHellgruen.SchreibeMeasFeature(cmd, curCSVFeature, curCSVFeature.MeasureDepth, LochMessung.FeatHits, resResultSlot)
                            Case Else
                                resMeasFeature = FeatureMessungLochHellgruen.SchreibeMeasFeature(cmd, curCSVFeature, curCSVFeature.MeasureDepth, LochMessung.FeatHits, curCSVFeature.CSVFeatureName)
                        End Select

                End Select

                ' Retract move after the measurement. The same grouping as the approach move
                ' applies: five types use the lead distance along the face vector, LG the
                ' flip-dependent prehit distance, and the rest the plane normal.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        WritePCDCommands.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerFläche(cmd)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG 'Kragenlangloch 
                        Dim PrehitDistance As Double = LochMessung.GetPrehitDistanceFlipDependent
                        ' The prehit distance is read again from the hole points, so it matches
                        ' the value used on approach.
                        WritePCDCommands.SchreibeMove.InElementMitteZumVektorDerFläche(cmd, PrehitDistance)
                    Case Else
                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd,
                                                        curCSVFeature.ArmAssignment,
                                                        curCSVFeature)
                End Select

                ' Counterpart of the offset written before the approach. Flip-marked generic types
                ' get the thickness offset with third argument False and without center vectors,
                ' followed by a constructed alignment plane.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG,
                         ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                    Case Else
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Dim boolIsAboveCenterOfMeasuredCircle As Boolean = False
                            Dim boolAddCenterVectorsForOffset As Boolean = False
                            Schreibe_Ausrichtung_Offset_Thickness(
                                  cmd,
                                  curCSVFeature,
                                  False,
                                  boolIsAboveCenterOfMeasuredCircle,
                                  boolAddCenterVectorsForOffset)
                            Schreibe_ConstructedAlignment_Plane(cmd, curCSVFeature)
                        End If
                End Select
                ' The step number of the note that activates the evaluation system depends on the
                ' type: 22 for CA, GA and HA, 30 for the slots, and 37 for the rectangular hole.
                ' Other types get no note.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        Schreibe_KommentarNoReport(cmd, New String() {"Schritt 22: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_22)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        Schreibe_KommentarNoReport(cmd, New String() {"Schritt 30: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_30)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG
                        Schreibe_KommentarNoReport(cmd, New String() {"Schritt 37: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ProcessINSFile.ProcessINSFile.ENUM_SCHRITT.SCHRITT_37)
                End Select

                ' The recall into the evaluation system is required before the projection. When it
                ' reports failure, the function returns False without projection or quality
                ' dimension, and the Finally block still hides the progress bars.
                If Not Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature) Then
                    Schreibe_VWG_Hellgruen = False 'Seite 20 15.08.2018
                    Exit Function
                End If

                ' Projection of the measured feature onto the plane in m_IDMeasPlane. Round and
                ' collar round holes are projected as circles, LE and LG as round slots, EG
                ' through the rectangle writer onto actual plane 1, and GA as a circle in a plane
                ' with the flag True.
                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_CA, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_HA
                        Schreibe_ConstructedCircle_Projection(cmd, resMeasFeature, curCSVFeature, m_IDMeasPlane)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LE, ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_LG
                        Schreibe_ConstructedRoundSlot_Projection(cmd, resMeasFeature, curCSVFeature, m_IDMeasPlane)

                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_EG 'Langes Rechteckloch
                        WritePCDCommands.SchreibeRechteckloch.ProjektionAufIstebene1(cmd, resMeasFeature, m_IDMeasPlane)
                    Case ProcessINSFile.ProcessINSFile.ENUM_VWMP.VWMP_GA
                        WritePCDCommands.SchreibeProjection.KreisInEbene(cmd, resMeasFeature, m_IDMeasPlane, True)
                    ' For other types the strategy name decides. VWG_HA, VWG_GA and VWG_LE project
                    ' a circle, VWG_IG projects a round slot, and any other name writes no
                    ' projection at all.
                    Case Else
                        Select Case curCSVFeature.MST.StrategyName
                            Case Is = "VWG_HA", "VWG_GA", "VWG_LE"
                                Schreibe_ConstructedCircle_Projection(cmd, resMeasFeature, curCSVFeature, m_IDMeasPlane)
                            Case Is = "VWG_IG"
                                Schreibe_ConstructedRoundSlot_Projection(cmd, resMeasFeature, curCSVFeature, m_IDMeasPlane)
                        End Select
                End Select

                ' The quality criterion belonging to the feature is written last, after the
                ' projection, so it can refer to the projected result.
                Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, PCDLRN.ENUM_DIM_OUTPUTTYPE), Nothing)
                Schreibe_VWG_Hellgruen = True
            Catch ex As Exception
                ' Any exception from the writers is shown to the user and not rethrown. The result
                ' stays False, and the steps written before the failure remain in the program.
                System.Windows.MessageBox.Show(ex.Message, CurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' Hiding happens in Finally, so the second bar is cleared on success, on the early
                ' exit after a failed recall, and after an exception.
                curCSVFeature.StatusBarInfoTwo.Visibility = Visibility.Hidden
                ' Progress -1 is reported through the worker with the now hidden status info. The
                ' null-conditional call skips this when no worker is attached.
                curCSVFeature.AsyncBackgroundWorker?.ReportProgress(-1, curCSVFeature.StatusBarInfoTwo)
                curCSVFeature.StatusBarInfoTwo.ProgressbarTwo.Visibility = Visibility.Hidden
                ' The same hidden state is reported through the feature's own progress sink, if
                ' one is set.
                curCSVFeature.Progress?.Report(curCSVFeature.StatusBarInfoTwo)
            End Try
        End Function

    End Class
End Namespace
