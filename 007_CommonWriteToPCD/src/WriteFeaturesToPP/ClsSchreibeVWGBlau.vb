' Writes the measurement-program commands for one CSV hole feature measured with the blue VWG
' strategies into a PCDLRN command list, inserting every new command after a given command.
' Schreibe_VWG_Blau runs the whole sequence: it computes the hole's edge points in CAD reference,
' then writes step comments, alignments, moves, search runs and the probing itself, and finally
' builds the construction chain that yields the reported feature and its quality criterion. Most
' branching is on the feature's ENUM_VWMP value: the twelve K kinds follow dedicated step
' sequences and leave early, while all other features take a generic path chosen by strategy name.
' Along the way it reads and writes module-level state such as m_VW_PointsForFeatureMeasurement,
' m_FeatureCenter and the alignment IDs, which it shares with the helper writers it calls.
Imports System.ComponentModel
Imports PCDLRN
Imports Common.BasisKlassen
Imports Common.BasisKlassen.ClsStatusBarInfo
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.WriteToPCD.WriteAusrichtungNS
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature

Namespace WriteFeaturesToPP
    ''' <summary>
    ''' Keeps one search-run writer and a progress sink for its whole lifetime, while the CSV
    ''' feature being written is replaced at the start of each Schreibe_VWG_Blau call, so
    ''' per-feature state lives in the call and in the shared module fields rather than in the
    ''' instance.
    ''' </summary>
    Public Class ClsSchreibeVWGBlau

#Region "VWG Declarations"
        ''' <summary>
        ''' Created once in the constructor and used for the variable SL1 search run, the manual
        ''' move into the hole centre and the shaft probing of every feature.
        ''' </summary>
        ReadOnly SchreibeSuchlauf1 As ClsSchreibeSuchlauf1
        ''' <summary>
        ''' Progress reporter handed in by the caller and assigned once in the constructor; the
        ''' per-feature progress in the main method goes through the feature's own reporter instead.
        ''' </summary>
        ReadOnly Progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo)
        ''' <summary>
        ''' Backing field of CSVFeature; Schreibe_VWG_Blau overwrites it with the current feature
        ''' before any other step, so the EK branch can read CSVFeature and curCSVFeature
        ''' interchangeably.
        ''' </summary>
        Dim _CSVFeature As ClsCSVFeature
        ''' <summary>
        ''' Looked up from the application resources under the key "AppLocalize"; TryCast leaves it
        ''' Nothing when the resource is missing or has another type, and it is looked up again at
        ''' the start of each write call.
        ''' </summary>
        Private Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)

#End Region

        ''' <summary>
        ''' Stores the progress reporter and creates the search-run writer; an exception here is
        ''' shown in a warning message box instead of being thrown, so the object can still be
        ''' created with SchreibeSuchlauf1 left Nothing.
        ''' </summary>
        Public Sub New(_Progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo))
            ' Caption for the warning box, built from the class name and "Sub New()".
            Dim CurrentSubName As String = String.Format("{0} - Sub New()", "ClsSchreibeVWGBlau")


            Try
                Progress = _Progress
                SchreibeSuchlauf1 = New ClsSchreibeSuchlauf1
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, CurrentSubName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Declarations"
        ''' <summary>
        ''' Current CSV feature; set by Schreibe_VWG_Blau from its curCSVFeature argument before any
        ''' command is written.
        ''' </summary>
        Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set
                _CSVFeature = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Funktion für das Erstellen aller Punkte auf einem Feature für die folgenden Messstrategien:
        ''' VWG-Blau
        ''' </summary>
        Public Function Schreibe_VWG_Blau(ByRef cmd As Command, curCSVFeature As ClsCSVFeature, ByRef AsyncBackgroundWorker As BackgroundWorker) As Boolean
            ' Starts True and is set again explicitly on each exit path; only the CAD-error guard,
            ' the missing-points guard and the Catch block turn it False.
            Dim Successful As Boolean = True
            ' Caption for the warning box shown by the Catch block, combining class and method
            ' name with the current culture.
            Dim CurrentSubName As String = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}", "ClsSchreibeVWGBlau", "Schreibe_VWG_Blau")
            Dim Reportmessages As List(Of String)
            Try
                ' The command list that owns cmd; all helper writers append into this list, and
                ' walking Parent three more levels up reaches the application object.
                Dim cmds As Commands = cmd.Parent
                Dim PcdApp = cmds.Parent.Parent.Parent
                Dim ErsteProjEbene, AusgabeLochMP As Command
                Dim AngebundenEbene As Command
                Dim ZweiteProjEbene As Command
                Dim EbeneMitAllenPunkten As Command
                Dim MittelGerade, Schnittpunkt1 As Command
                Dim Offset As Command
                Dim VWVectorPoint1 As Command
                Dim NormaleAufEbene As VectorPoint
                Dim ProjPointsLoch As List(Of String)

                CSVFeature = curCSVFeature
                Localize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
                ' Moves the insertion point directly behind cmd, so every command written by this
                ' method and its helpers lands after cmd in program order; this must happen before
                ' the first writer runs.
                cmds.InsertionPointAfter(cmd)


                ' Wraps the anchor command without a second object; the wrapper is the only input
                ' the CAD-reference calculation below receives besides the feature itself.
                Dim CurClsCommandWrapper As New ClsCommandWrapper(cmd, Nothing)


                ' Computes all hole points of the feature in CAD reference; the result supplies
                ' the MP object used for the approach and retract moves and the AlignHits list
                ' checked before the generic measurement.
                Dim CurVWLochMessung As ClsVWLochMessung = curCSVFeature.Berechne_AlleVWLochPunkteInCADReference(CurClsCommandWrapper)

                ' Stops only when an MP exists and reported errors while accessing the CAD model;
                ' with MP Nothing the method carries on. Exit Try jumps straight to Finally, so
                ' the method returns False with no further commands written.
                If CurVWLochMessung.MP IsNot Nothing AndAlso CurVWLochMessung.MP.HasErrorsDuringAccessCAD Then
                    Successful = False
                    Exit Try
                End If


                ' Empty when the feature has no measurement strategy; the strategy dispatches
                ' further down read MST.StrategyName directly instead of this local.
                Dim StrategyName As String = String.Empty

                If Not curCSVFeature.MST Is Nothing Then
                    StrategyName = curCSVFeature.MST.StrategyName
                End If
                ' Bundles the feature and the background worker into the set of specialised
                ' writers (alignment, search run, slot, rectangle, hexagon, circle, projection and
                ' construction writers) that the K branches call.
                Dim CurrentCSVFeature As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)
                ' Flip-dependent edge points of the hole; its feature-hit and surface-hit ID lists
                ' are the inputs for the projections and best-fit planes in the K construction
                ' chains.
                Dim CurClsVWEdgePoints As ClsVWEdgePoints = curCSVFeature.Hitpattern.VWLochMessung.GetVWEdgePointsFlipDependent
                ' Chooses where the edge points come from: the twelve K kinds take the points
                ' already computed on MP, every other kind computes them from the anchor command.
                Select Case curCSVFeature.EnumVWMP
                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen
                        ' Copies the flip-dependent hit list of the MP edge points into the shared
                        ' field, so later loops over m_VW_PointsForFeatureMeasurement see the same
                        ' points the K path measured.
                        m_VW_PointsForFeatureMeasurement = curCSVFeature.Hitpattern.VWLochMessung.MP.VWEdgePoints.GetVWGEdgePointHitsListFlipDependent.ToList


                    Case Else
                        ' For all non-K kinds the edge points are derived from the anchor command
                        ' and the feature; a Nothing result is handled right below.
                        m_VW_PointsForFeatureMeasurement = Berechne_DieVWEdgePointsForLochBlauMeasurment(cmd, curCSVFeature)
                End Select

                ' Without edge points nothing can be probed, so the feature is recorded in the
                ' list of features that did not import and the method leaves through Finally with
                ' False.
                If m_VW_PointsForFeatureMeasurement Is Nothing Then
                    m_CSVFeaturesToWrite.allCSVFeaturesThatDidNotImport.Add(curCSVFeature)
                    Successful = False
                    Exit Try
                End If

                ' Hands the worker and a fresh status object to the feature so that the helpers
                ' can report progress on the second progress bar.
                curCSVFeature.AsyncBackgroundWorker = AsyncBackgroundWorker
                curCSVFeature.StatusBarInfoTwo = New ClsStatusBarInfo
                ' Both the status object and its embedded progress bar get GetStepsForVWNorm as
                ' maximum, so each written step can advance the same bar.
                curCSVFeature.StatusBarInfoTwo.PGBMaximum = curCSVFeature.GetStepsForVWNorm
                curCSVFeature.StatusBarInfoTwo.ForProgressbar = ENUM_PROGRESSBAR.PGB_TWO
                curCSVFeature.StatusBarInfoTwo.Visibility = System.Windows.Visibility.Visible
                With curCSVFeature.StatusBarInfoTwo.ProgressbarTwo
                    .Maximum = curCSVFeature.GetStepsForVWNorm
                    .Visibility = System.Windows.Visibility.Visible
                End With
                'Report über berechnete VWPoints
                Reportmessages = New List(Of String)
                ' Writes the two-line header naming the step sequence that follows, as a step-1
                ' comment; only the K kinds get a header, every other kind writes nothing here.
                Select Case curCSVFeature.EnumVWMP
                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen
                        Reportmessages.Add("Beginn der Schrittfolge für CK gemäß VW 10126-3-1: 2018-02 Seite 17")
                        Reportmessages.Add("4.4.3 Messstrategie CK ")
                        ' Uses the no-report comment writer, tagged with ENUM_SCHRITT.Schritt1, as
                        ' every step comment in this method does.
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)
                    Case ENUM_VWMP.DK, ENUM_VWMP.DKInnen
                        ' DK picks one of two headers depending on whether the feature counts as a
                        ' long slot.
                        If curCSVFeature.IsLangesLangloch Then
                            Reportmessages.Add("Beginn der Schrittfolge für DK gemäß VW 10126-3-2: 2018-02 Seite 47")
                            Reportmessages.Add("4.3.3.1 Messung langes Langloch")
                        Else
                            Reportmessages.Add("Beginn der Schrittfolge für DK gemäß VW 10126-3-2: 2018-02 Seite 53")
                            Reportmessages.Add("4.2.3.2 Messung kurzes Langloch")
                        End If
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)

                    Case ENUM_VWMP.EK, ENUM_VWMP.EKInnen
                        ' EK picks its header from the long-rectangle flag, the same flag that
                        ' later selects between the two EK construction chains.
                        If curCSVFeature.IsLangesRechteckloch Then
                            Reportmessages.Add("Beginn der Schrittfolge für EK gemäß VW 10126-3-3: 2018-02 Seite 55")
                            Reportmessages.Add("4.3.3.1 Messung langes Rechteckloch")
                        Else
                            Reportmessages.Add("Beginn der Schrittfolge für EK gemäß VW 10126-3-3: 2018-02 Seite 62 Tabelle 12")
                            Reportmessages.Add("4.3.3.2 Messung kurzes Rechteckloch")
                        End If
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)

                    Case ENUM_VWMP.GK, ENUM_VWMP.GKInnen
                        Reportmessages.Add("Beginn der Schrittfolge für GK gemäß VW 10126-3-3: 2018-02 Seite 102")
                        Reportmessages.Add("4.6.3 N-Eckloch Freiform GK")
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)

                    Case ENUM_VWMP.HK, ENUM_VWMP.HKInnen
                        Reportmessages.Add("Beginn der Schrittfolge für HK gemäß VW 10126-3-1: 2018-02 Seite 93")
                        Reportmessages.Add("4.7.2 Kragenrundloch HK")
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)


                    ' IK combines two flags into four headers: long or short slot, and measured
                    ' along or against the draw-through direction.
                    Case ENUM_VWMP.IK, ENUM_VWMP.IKInnen
                        If curCSVFeature.IsLangesLangloch Then
                            If curCSVFeature.IsMeasuredInDurchzugsRichtung Then
                                Reportmessages.Add("Beginn der Schrittfolge für IK gemäß VW 10126-3-2: 2018-02 Seite 125 Tabelle 27")
                                Reportmessages.Add("4.6.3.1 Langes Kragenlangloch in Durchzugsrichtung")
                            Else
                                Reportmessages.Add("Beginn der Schrittfolge für IK gemäß VW 10126-3-2: 2018-02 Seite 132 Tabelle 28")
                                Reportmessages.Add("4.6.3.2 Langes Kragenlangloch entgegen Durchzugsrichtung")
                            End If
                        Else
                            If curCSVFeature.IsMeasuredInDurchzugsRichtung Then
                                Reportmessages.Add("Beginn der Schrittfolge für IK gemäß VW 10126-3-2: 2018-02 Seite 138 Tabelle 29")
                                Reportmessages.Add("4.6.3.3 Kurzes Kragenlangloch in Durchzugsrichtung")
                            Else
                                Reportmessages.Add("Beginn der Schrittfolge für IK gemäß VW 10126-3-2: 2018-02 Seite 143 Tabelle 30")
                                Reportmessages.Add("4.6.3.4 Kurzes Kragenlangloch entgegen Durchzugsrichtung")
                            End If
                        End If
                        Schreibe_KommentarNoReport(cmd, Reportmessages.ToArray, curCSVFeature, ENUM_SCHRITT.Schritt1)

                End Select


                'Prüf NPLM und verschiebe auf Feature Midpoint wenn Haken gesetzt
                Schreibe_NPVerschiebungInDenSollmittelpunktDesFeatures(cmd, curCSVFeature)
                ' Step 3 aligns to the nominal hole direction only when the settings use the
                ' intersection-point or workpiece coordinate system; in the local CAD system only
                ' a comment is written, and any other setting writes neither comment nor
                ' alignment.
                Select Case curCSVFeature.EnumVWMP

                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                     ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                     ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                     ENUM_VWMP.HK, ENUM_VWMP.HKInnen
                        ' CK, DK, EK and HK rotate only the spatial axis onto the nominal hole
                        ' direction.
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.LokalesCADKoordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.NCSCHNITTPUNKTE, oCSVSettings.ENUM_KOORDINATENSYSTEM.WerkstückKS
                                Schreibe_KommentarNoReport(cmd, {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems", "in Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                                CurrentCSVFeature.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                        End Select

                    ' GK additionally rotates a plane axis onto a line through two opposite
                    ' corners, so both rotations are written in this order.
                    Case ENUM_VWMP.GK, ENUM_VWMP.GKInnen
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.LokalesCADKoordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.NCSCHNITTPUNKTE, oCSVSettings.ENUM_KOORDINATENSYSTEM.WerkstückKS
                                Schreibe_KommentarNoReport(cmd, {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen KS in Soll-Lochrichtung",
                                                                 "und Ausrichtung einer Ebenenachse auf eine Linie, die durch zwei gegenüberliegende",
                                                                 "Eckpunkte des N-Eckloches verläuft"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                                CurrentCSVFeature.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                CurrentCSVFeature.SchreibeVWAusrichtung.EindrehenAufSollLochrichtungNebenachse(cmd)
                        End Select

                    ' IK writes the same two rotations as GK; its comment ties the secondary axis
                    ' to the slot's long axis.
                    Case ENUM_VWMP.IK, ENUM_VWMP.IKInnen
                        Select Case curCSVFeature.CSVSettings.Koordinatensystem
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.LokalesCADKoordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                            Case oCSVSettings.ENUM_KOORDINATENSYSTEM.NCSCHNITTPUNKTE, oCSVSettings.ENUM_KOORDINATENSYSTEM.WerkstückKS
                                Schreibe_KommentarNoReport(cmd, {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems in Soll-Richtung der Fläche",
                                                                 "und Ausrichtung einer Ebenenachse in Soll-Lochrichtung der Längsachse des Kragenlangloches"}, curCSVFeature, ENUM_SCHRITT.Schritt3)
                                CurrentCSVFeature.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                CurrentCSVFeature.SchreibeVWAusrichtung.EindrehenAufSollLochrichtungNebenachse(cmd)
                        End Select

                    ' Every non-K feature is aligned here regardless of the coordinate-system
                    ' setting; the user setting chooses between rotating by angle from m_CADKS
                    ' onto m_FeatureKS and rotating via generic features onto the hole direction.
                    Case Else
                        If My.Settings.IsEinDrehenUeberWinkel Then
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_CADKS, m_FeatureKS, curCSVFeature, Nothing)
                        Else
                            Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufLochrichtung_DMISLike(cmd, curCSVFeature)
                        End If
                End Select
                'offsetten im Normfall

                Select Case curCSVFeature.EnumVWMP
                    ' K kinds get no thickness offset here; non-K features marked for a flipped
                    ' vector get one with the first flag True and two-way approach, mirrored later
                    ' by a second call with both flags False.
                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen

                    Case Else

                        ' withThickness stays False in both calls, so only the approach direction
                        ' differs between the first and second offset call.
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Dim withThickness As Boolean = False
                            Dim TwoWayApproachDirection As Boolean = True
                            Schreibe_Ausrichtung_Offset_Thickness(cmd, curCSVFeature, True, withThickness, TwoWayApproachDirection)
                        End If

                End Select

                ' Approach move into the feature: K kinds use the MP's central approach move, all
                ' others move to the centre along the feature normal.
                Select Case curCSVFeature.EnumVWMP

                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen
                        ' The flip-dependent central move is cast to Point and converted into the
                        ' coordinates local to cmd before the move command is written, so the move
                        ' is expressed in the alignment active at the insertion point.
                        CType(CurVWLochMessung.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent, Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)

                    Case Else
                        Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)

                End Select

                ' Passed as False to both Suchlauf1 writers below, so neither search run is
                ' evaluated in an active evaluation coordinate system.
                Dim AuswerteKSAktiv As Boolean = False
                ' Writes the SL1 variable block for every feature before the search run that uses
                ' it.
                SchreibeSuchlauf1.Schreibe_Suchlauf1_VariableSL1(cmd, curCSVFeature, False)


                ' The first search run stores its alignment ID in m_AlignmentID_SL1_1 for later
                ' steps: the K kinds use the specialised search-run writer, the others a manual
                ' move into the hole centre.
                Select Case curCSVFeature.EnumVWMP


                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen


                        m_AlignmentID_SL1_1 = CurrentCSVFeature.SchreibeSuchlauf.Suchlauf1(cmd)

                    Case Else

                        m_AlignmentID_SL1_1 = SchreibeSuchlauf1.Schreibe_Suchlauf1_ManuelleInLochmitteFahren(cmd, curCSVFeature, AuswerteKSAktiv)

                End Select

                ' Shaft probing is written for every feature after the first search run; its
                ' alignment ID goes into m_AlignmentID_SL1_2.
                m_AlignmentID_SL1_2 = SchreibeSuchlauf1.Schreibe_Suchlauf1_Schaftantastung(cmd, curCSVFeature, "", AuswerteKSAktiv)

                ' Dispatches the actual probing. CK has no case of its own, so CK features take
                ' the Case Else path together with all non-K kinds.
                Select Case curCSVFeature.EnumVWMP

                    Case ENUM_VWMP.DK, ENUM_VWMP.DKInnen, ENUM_VWMP.IK, ENUM_VWMP.IKInnen

                        ' DK and IK share the slot measurement, so IK is probed exactly like DK.
                        CurrentCSVFeature.SchreibeLangloch.MessungNachVW10126DK(cmd)

                    Case ENUM_VWMP.EK, ENUM_VWMP.EKInnen

                        CurrentCSVFeature.SchreibeRechteckloch.MessungNachVW10126EK(cmd)

                    Case ENUM_VWMP.GK, ENUM_VWMP.GKInnen

                        CurrentCSVFeature.SchreibeHexagon.MessungNachVW10126GK(cmd)

                    Case ENUM_VWMP.HK, ENUM_VWMP.HKInnen

                        CurrentCSVFeature.SchreibeMeasCircle.MessungNachVW10126HK(cmd)

                    Case Else

                        ' The DirectCast needs AlignHits to be a List(Of ClsVWHit); any other type
                        ' throws and ends in the Catch block. With an empty list, no
                        ' secondary-axis alignment and no extra centre move are written.
                        If DirectCast(CurVWLochMessung.AlignHits, List(Of ClsVWHit)).Count > 0 Then

                            Schreibe_Ausrichtung_Lochnebenachse(cmd, curCSVFeature)
                            ' After the secondary-axis alignment the probe is moved to the centre
                            ' again, so the edge-point measurement starts from the centre in the
                            ' new alignment.
                            Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)
                        End If

                        ' Probes all edge points for CK and every non-K feature.
                        Schreibe_VWEdgePointMessung_DMISLike(cmd, curCSVFeature)

                End Select

                ' Scratch ID lists reused below as inputs for successive constructions; they are
                ' cleared and refilled between steps.
                Dim ListPunkteFlaech1 As New List(Of String)
                Dim ListPunkteLoch1 As New List(Of String)

                ' Retract move mirroring the approach: K kinds repeat the MP's central move in
                ' local coordinates, all others move back to the centre along the normal.
                Select Case curCSVFeature.EnumVWMP

                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen
                        CType(CurVWLochMessung.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent, Point).ToLocalCoordinates(cmd).WriteMoveCommand(cmd)

                    Case Else
                        Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)
                        ' When the setting is on, a further move along the normal by MoveDistance
                        ' follows the centre move.
                        If My.Settings.IsMoveAfter Then
                            Schreibe_MoveCommandToFeatureCenterAlongFeatureNormalVectorWithDistance(cmd, My.Settings.MoveDistance, curCSVFeature)
                        End If

                End Select

                'Punkte projizieren - Je nach VWG Messstrategien egal ob originale Vektoren oder rückgesetzte genutzt werden

                Select Case curCSVFeature.EnumVWMP

                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen,
                         ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.EK, ENUM_VWMP.EKInnen,
                         ENUM_VWMP.GK, ENUM_VWMP.GKInnen,
                         ENUM_VWMP.HK, ENUM_VWMP.HKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen

                    Case Else

                        ' Second thickness offset for flipped non-K features, with the first flag
                        ' and the two-way approach both False.
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Dim withThickness As Boolean = False
                            Dim TwoWayApproachDirection As Boolean = False
                            Schreibe_Ausrichtung_Offset_Thickness(cmd, curCSVFeature, False, withThickness, TwoWayApproachDirection)
                        End If

                End Select


                ' Resets the construction locals; ProjPointsLoch becomes a new empty list because
                ' the generic path adds to it instead of assigning it.
                ErsteProjEbene = Nothing
                ZweiteProjEbene = Nothing
                NormaleAufEbene = Nothing
                ProjPointsLoch = New List(Of String)

                ' Builds the evaluation chain. Each K branch ends with Exit Try after its quality
                ' criterion, so the generic tail below is reached only by the remaining kinds.
                Select Case curCSVFeature.EnumVWMP

                    ' The CK chain: nominal plane, projected hole points, a feature through them,
                    ' a perpendicular line, an actual plane, their intersection, an offset into
                    ' the nominal point, a plane there, recall of the evaluation alignment and the
                    ' final projection. Each construction takes the IDs of earlier ones.
                    Case ENUM_VWMP.CK, ENUM_VWMP.CKInnen
                        'Schritt 29 / 30 / 31 / A 27 und Schritt  32 /  A 28 nach CK
                        'Über Features arbeiten

                        'Ebenso senkrecht zum Normalvector zu dem Feature

                        Schreibe_KommentarNoReport(cmd, {"Schritt 28: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt",
                                                            "normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt28)
                        ' First nominal plane; it receives the projected hole points and is later
                        ' the reference for the plane through the offset point.
                        ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 29: Projektion der Istpunkte 7, 9, 11 und 13 auf die Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt29)
                        ' Projects the feature-hit IDs onto the first nominal plane and returns
                        ' the IDs of the projected points in the same order.
                        ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CurClsVWEdgePoints.FeatureHitsIDList, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 30: Erzeugung eines Kreises aus den Projektionspunkten 1 bis 4"}, curCSVFeature, ENUM_SCHRITT.Schritt30)
                        ' Built from the projected points with m_FeatureCenter and
                        ' m_FeatureNormalVector as nominal values; its ID feeds the perpendicular
                        ' line and the final projection.
                        VWVectorPoint1 = Schreibe_CONST_FEATURE_2(cmd, CType(521, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 31: Erzeugung einer Linie durch den Kreismittelpunkt des Projektionskreises 1",
                                                         "und senkrecht zur Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt31)
                        ' Line through the feature just built, perpendicular to the first nominal
                        ' plane.
                        MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, VWVectorPoint1.ID, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 32: Erzeugung einer Best Fit Ebene aus den Istpunkten 7, 9, 11 und 13"}, curCSVFeature, ENUM_SCHRITT.Schritt32)
                        ListPunkteFlaech1 = CurClsVWEdgePoints.SurfaceHitsIDList
                        ' Fits the actual plane through the surface hits, using the raw
                        ' construction type with the same nominal centre and normal.
                        EbeneMitAllenPunkten = Schreibe_CONST_FEATURE_2(cmd, CType(571, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 33: Verschneidung der Linie 1 mit Istebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt33)
                        ' Intersects the line with the actual plane; the inputs are passed as line
                        ' ID, then plane ID.
                        Schnittpunkt1 = Schreibe_CONST_FEATURE_2(cmd, CType(516, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {MittelGerade.ID, EbeneMitAllenPunkten.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 34: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                         "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}, curCSVFeature, ENUM_SCHRITT.Schritt34)
                        ' Difference from the measured intersection to the nominal centre, both in
                        ' local coordinates. Example: centre (10, 5, 0) and intersection (10, 5,
                        ' -0.2) give Del = (0, 0, 0.2).
                        Dim Del As Point = m_FeatureCenter.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                        ' Offset point that moves the intersection by Del into the nominal point.
                        Offset = Schreibe_CONST_OFFSET_POINT(cmd, {Schnittpunkt1.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, Del, New List(Of PutTextItem))
                        Schreibe_KommentarNoReport(cmd, {"Schritt 35: Erzeugung einer Sollebene im Move Punkt 1, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt35)
                        ' Suche Ticket MP-255
                        AngebundenEbene = Schreibe_CONST_FEATURE_2(cmd, CType(578, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {ErsteProjEbene.ID, Offset.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 36: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ENUM_SCHRITT.Schritt36)
                        ' Returns to the evaluation alignment before the output feature, so the
                        ' result is reported in that system rather than in the search-run
                        ' alignment.
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 37: Projektion des Projektionskreises 1 auf die Sollebene 2 und",
                                                         "Ausgabe Kreismittelpunkt sowie optional Durchmesser des Projektionskreises 2"}, curCSVFeature, ENUM_SCHRITT.Schritt37)
                        ' Projects the feature onto the second plane and sets the returned
                        ' command's ID to the CSV feature name, which makes this command the
                        ' reported feature.
                        Schreibe_CONST_FEATURE_2(cmd, CType(522, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {VWVectorPoint1.ID, AngebundenEbene.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName
                        ' Writes the quality criterion belonging to the feature for the output
                        ' type passed as 2.
                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                        ' Skips the generic tail; Finally still hides the progress bar.
                        Successful = True
                        Exit Try

                    ' DK and IK share the slot chain; the step texts are prepared as arrays first
                    ' and written one before each construction.
                    Case ENUM_VWMP.DK, ENUM_VWMP.DKInnen,
                         ENUM_VWMP.IK, ENUM_VWMP.IKInnen

                        Dim KommentarSchritt51 As String() = {"Schritt 51: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt, normal zur Soll-Lochrichtung"}
                        Dim KommentarSchritt52 As String() = {"Schritt 52: Projektion der Istpunkte 15, 17, 19 und 21, 23, 25 auf die Sollebene 1"}
                        Dim KommentarSchritt53 As String() = {"Schritt 53: Erzeugung eines Langloches aus den Projektionspunkten 1 bis 6"}
                        Dim KommentarSchritt54 As String() = {"Schritt 54: Erzeugung einer Linie durch den Mittelpunkt von Langloch 1 und senkrecht zur Sollebene 1"}
                        Dim KommentarSchritt55 As String() = {"Schritt 55: Erzeugung einer Best Fit Ebene aus den Istpunkten 15, 17, 19, 21, 23 und 25"}
                        Dim KommentarSchritt56 As String() = {"Schritt 56: Verschneidung der Istlinie 2 mit der Istebene 1"}
                        Dim KommentarSchritt57 As String() = {"Schritt 57: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                              "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}
                        Dim KommentarSchritt58 As String() = {"Schritt 58: Erzeugung einer Sollebene im Move Punkt 1, normal zur Soll-Lochrichtung"}
                        Dim KommentarSchritt59 As String() = {"Schritt 59: Aktivierung des Auswertekoordinatensystems"}
                        Dim KommentarSchritt60 As String() = {"Schritt 60: Projektion von Langloch 1 auf die Sollebene 2 und",
                                                              "Ausgabe Langlochmittelpunkt, sowie optional Länge und Breite (∅)"}

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt51, curCSVFeature, ENUM_SCHRITT.Schritt51)
                        ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt52, curCSVFeature, ENUM_SCHRITT.Schritt52)
                        ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CurClsVWEdgePoints.FeatureHitsIDList, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt53, curCSVFeature, ENUM_SCHRITT.Schritt53)
                        ' Best-fit slot through the projected points; its ID serves both the
                        ' perpendicular line and the final slot projection.
                        Dim Langloch1 As Command = CurrentCSVFeature.SchreibeLangloch.BestFitRoundSlot(cmd, ProjPointsLoch)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt54, curCSVFeature, ENUM_SCHRITT.Schritt54)
                        MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, Langloch1.ID, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt55, curCSVFeature, ENUM_SCHRITT.Schritt55)
                        ' Unlike CK, the actual plane comes from the dedicated best-fit writer
                        ' instead of a raw construction type.
                        EbeneMitAllenPunkten = CurrentCSVFeature.SchreibeConstPlane.BestFitPlane(cmd, CurClsVWEdgePoints.SurfaceHitsIDList)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt56, curCSVFeature, ENUM_SCHRITT.Schritt56)
                        ' Intersection of the perpendicular line with the actual plane, written
                        ' with the last flag False.
                        Schnittpunkt1 = CurrentCSVFeature.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, MittelGerade.ID, EbeneMitAllenPunkten.ID, False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt57, curCSVFeature, ENUM_SCHRITT.Schritt57)
                        ' Same nominal-minus-actual difference as in CK: with the centre at z = 0
                        ' and the intersection at z = 0.1, Del is (0, 0, -0.1).
                        Dim Del As Point = m_FeatureCenter.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                        Offset = CurrentCSVFeature.SchreibeConstPunkt.OffsetPunkt(cmd, Schnittpunkt1.ID, Del, False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt58, curCSVFeature, ENUM_SCHRITT.Schritt58)
                        ' Plane through the offset point parallel to the first nominal plane.
                        AngebundenEbene = CurrentCSVFeature.SchreibeConstPlane.InElementParallelZuEbene(cmd, Offset.ID, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt59, curCSVFeature, ENUM_SCHRITT.Schritt59)
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt60, curCSVFeature, ENUM_SCHRITT.Schritt60)
                        ' Projects slot 1 onto the plane through the offset point after the
                        ' evaluation alignment has been recalled; this call gets the last flag
                        ' True, while the intermediate constructions use False.
                        CurrentCSVFeature.SchreibeProjection.LanglochInEbene(cmd, Langloch1.ID, AngebundenEbene.ID, True)

                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                        Successful = True
                        Exit Try

                    ' EK splits into a short and a long rectangle chain by the same flag used for
                    ' its header.
                    Case ENUM_VWMP.EK, ENUM_VWMP.EKInnen

                        Dim CurClsVWEK As ClsEK

                        ' The CType throws, and ends in the Catch block, when MP is not a ClsEK.
                        CurClsVWEK = CType(CSVFeature.Hitpattern.VWLochMessung.MP, ClsEK)

                        ' Short rectangle: only the hits on the short side are projected, and
                        ' their symmetry point becomes the centre.
                        If Not CSVFeature.IsLangesRechteckloch Then

                            Schreibe_KommentarNoReport(cmd, {"Schritt 58: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt58)
                            ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 59: Projektion der Istpunkte 21 und 25 auf die Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt59)
                            ' Projects the short-side feature hits onto the first nominal plane;
                            ' the next step reads only the first two projected IDs, so fewer than
                            ' two throws and ends in the Catch block.
                            ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CType(CurClsVWEK, ClsMP).RLKFeatureHitsAufKurzerSeiteList, ErsteProjEbene.ID)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 60: Erzeugung Symmetriepunkt 6 aus den Projektionspunkten 3 und 5"}, curCSVFeature, ENUM_SCHRITT.Schritt60)
                            ' Symmetry point between the first two projected points; it is the
                            ' anchor of the perpendicular line.
                            AusgabeLochMP = CurrentCSVFeature.SchreibeConstPunkt.SymmetriePunkt(cmd, ProjPointsLoch(0), ProjPointsLoch(1), False)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 61: Erzeugung einer Linie senkrecht zur Sollebene 1 und durch den Symmetriepunkt 6"}, curCSVFeature, ENUM_SCHRITT.Schritt61)
                            MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, AusgabeLochMP.ID, ErsteProjEbene.ID)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 62: Erzeugung einer Best Fit Ebene aus den Istpunkten 17, 19, 21 und 25"}, curCSVFeature, ENUM_SCHRITT.Schritt62)
                            ListPunkteFlaech1 = CurClsVWEdgePoints.SurfaceHitsIDList

                            ' Actual plane through the surface hits; ListPunkteFlaech1 is filled
                            ' just before but the call reads the surface-hit list directly.
                            EbeneMitAllenPunkten = CurrentCSVFeature.SchreibeConstPlane.BestFitPlane(cmd, CurClsVWEdgePoints.SurfaceHitsIDList)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 63: Verschneidung der Istlinie 3 mit der Istebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt63)
                            Schnittpunkt1 = CurrentCSVFeature.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, MittelGerade.ID, EbeneMitAllenPunkten.ID, False)

                            Schreibe_KommentarNoReport(cmd, {"Schritt 64: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                            "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}, curCSVFeature, ENUM_SCHRITT.Schritt64)
                            ' The nominal point here comes from the feature's CAD centre in
                            ' MathAttibutesMTA, not from m_FeatureCenter as in CK, GK and HK.
                            Dim Del As Point = curCSVFeature.MathAttibutesMTA.FeatureCenterCAD.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                            ' The offset point is written with the flag True and, per the inline
                            ' note, taken over as the feature's centre; this short chain builds no
                            ' second plane and no final projection.
                            CurrentCSVFeature.SchreibeConstPunkt.OffsetPunkt(cmd, Schnittpunkt1.ID, Del, True) 'als Mittelpunkt für das Feature übernehmen


                            Schreibe_KommentarNoReport(cmd, {"Schritt 66: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ENUM_SCHRITT.Schritt66)
                            Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)


                            ' The result of the short chain is the offset point itself, so only
                            ' the quality criterion follows the alignment recall.
                            Schreibe_KommentarNoReport(cmd, {"Schritt 67: Ausgabe Move Punkt 1 (Rechtecklochmittelpunkt)"}, curCSVFeature, ENUM_SCHRITT.Schritt66)
                            Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                            Successful = True
                            Exit Try

                        Else '= langes Rechteckloch fall
                            ' Always true in this Else branch; the long-rectangle chain follows
                            ' the DK pattern with a best-fit rectangle in place of the slot.
                            If CSVFeature.IsLangesRechteckloch Then
                                'verbunden mit DK mit dem Unterschied in der Erstellung einer Sollgeraden senkrecht zur Sollebene anstatt des Mittelpunktes zwei Punkte zu verwenden

                                Schreibe_KommentarNoReport(cmd, {"Schritt 58: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt58)
                                ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 59: Projektion der Istpunkte 17, 19, 21, 23, 25 und 27 auf die Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt59)
                                ' Projects the hits reserved for calculation on the MP, not the
                                ' short-side list used above.
                                ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CSVFeature.Hitpattern.VWLochMessung.MP.RLKFeatureHitsFürBerechnung, ErsteProjEbene.ID)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 60: Erzeugung eines Rechteckloches aus den Projektionspunkten 1 bis 6"}, curCSVFeature, ENUM_SCHRITT.Schritt60)
                                ' Best-fit rectangle through the projected points; its ID serves
                                ' both the perpendicular line and the final projection.
                                AusgabeLochMP = CurrentCSVFeature.SchreibeRechteckloch.BestFitSquareSlot(cmd, ProjPointsLoch)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 61: Erzeugung einer Linie durch den Mittelpunkt von Rechteck 1 und senkrecht zur Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt61)
                                MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, AusgabeLochMP.ID, ErsteProjEbene.ID)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 62: Erzeugung einer Best Fit Ebene aus den Istpunkten 17, 19, 21, 23, 25 und 27"}, curCSVFeature, ENUM_SCHRITT.Schritt62)
                                EbeneMitAllenPunkten = CurrentCSVFeature.SchreibeConstPlane.BestFitPlane(cmd, CurClsVWEdgePoints.SurfaceHitsIDList)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 63: Verschneidung der Istlinie 3 mit der Istebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt63)
                                Schnittpunkt1 = CurrentCSVFeature.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, MittelGerade.ID, EbeneMitAllenPunkten.ID, False)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 64: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                                 "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}, curCSVFeature, ENUM_SCHRITT.Schritt64)
                                ' Nominal point again taken from the feature's CAD centre, as in
                                ' the short rectangle chain.
                                Dim Del As Point = curCSVFeature.MathAttibutesMTA.FeatureCenterCAD.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                                Offset = CurrentCSVFeature.SchreibeConstPunkt.OffsetPunkt(cmd, Schnittpunkt1.ID, Del, False) 'als Mittelpunkt für das Feature übernehmen

                                Schreibe_KommentarNoReport(cmd, {"Schritt 65: Erzeugung einer Sollebene im Move Punkt 1, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt66)
                                ' Plane through the offset point, parallel to the first nominal
                                ' plane.
                                AngebundenEbene = CurrentCSVFeature.SchreibeConstPlane.InElementParallelZuEbene(cmd, Offset.ID, ErsteProjEbene.ID)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 66: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ENUM_SCHRITT.Schritt66)
                                Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                                Schreibe_KommentarNoReport(cmd, {"Schritt 67: Projektion von Rechteck 1 auf die Sollebene 2 und",
                                                                 "Ausgabe Rechtecklochmittelpunkt, sowie optional Länge und Breite"}, curCSVFeature, ENUM_SCHRITT.Schritt66)
                                ' The slot projection writer also projects the rectangle onto the
                                ' second plane, with the final flag True.
                                CurrentCSVFeature.SchreibeProjection.LanglochInEbene(cmd, AusgabeLochMP.ID, AngebundenEbene.ID, True)

                                Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                                Successful = True
                                Exit Try

                            End If

                        End If
                    ' GK uses the circle chain of CK with six hole points; it projects
                    ' FeatureHitsList rather than the ID list and fits the actual plane with the
                    ' dedicated best-fit writer.
                    Case ENUM_VWMP.GK, ENUM_VWMP.GKInnen
                        Schreibe_KommentarNoReport(cmd, {"Schritt 34: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt34)
                        ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 35: Projektion der Istpunkte 7, 9, 11, 13, 15 und 17 auf die Sollebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt35)
                        ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CurClsVWEdgePoints.FeatureHitsList, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 36: Erzeugung eines Kreises aus den Projektionspunkten 1 bis 6"}, curCSVFeature, ENUM_SCHRITT.Schritt36)
                        ' Construction from the six projected points with the nominal centre and
                        ' normal; its ID feeds the perpendicular line and the final projection.
                        VWVectorPoint1 = Schreibe_CONST_FEATURE_2(cmd, CType(521, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 37: Erzeugung einer Linie durch den Kreismittelpunkt des Projektionskreises 1 und senkrecht zur Sollebene1"}, curCSVFeature, ENUM_SCHRITT.Schritt37)
                        MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, VWVectorPoint1.ID, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 38: Erzeugung einer Best Fit Ebene aus den Istpunkten 7, 9, 11, 13, 15 und 17"}, curCSVFeature, ENUM_SCHRITT.Schritt38)
                        EbeneMitAllenPunkten = CurrentCSVFeature.SchreibeConstPlane.BestFitPlane(cmd, CurClsVWEdgePoints.SurfaceHitsIDList)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 39: Verschneidung der Linie 1 mit Istebene 1"}, curCSVFeature, ENUM_SCHRITT.Schritt39)
                        Schnittpunkt1 = Schreibe_CONST_FEATURE_2(cmd, CType(516, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {MittelGerade.ID, EbeneMitAllenPunkten.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 40: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                         "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}, curCSVFeature, ENUM_SCHRITT.Schritt40)
                        ' Nominal-minus-actual difference between feature centre and intersection,
                        ' applied by the offset point below.
                        Dim Delt As Point = m_FeatureCenter.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                        Offset = Schreibe_CONST_OFFSET_POINT(cmd, {Schnittpunkt1.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, Delt, New List(Of PutTextItem))

                        Schreibe_KommentarNoReport(cmd, {"Schritt 41: Erzeugung einer Sollebene im Move Punkt 1, normal zur Soll-Lochrichtung"}, curCSVFeature, ENUM_SCHRITT.Schritt41)
                        ' Suche Ticket MP-255
                        AngebundenEbene = Schreibe_CONST_FEATURE_2(cmd, CType(578, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {ErsteProjEbene.ID, Offset.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 42: Aktivierung des Auswertekoordinatensystems"}, curCSVFeature, ENUM_SCHRITT.Schritt42)
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd, {"Schritt 43: Projektion des Projektionskreises 1 auf die Sollebene 2 und",
                                                         "Ausgabe Kreismittelpunkt sowie optional Durchmesser des Projektionskreises 2"}, curCSVFeature, ENUM_SCHRITT.Schritt43)
                        ' The final projection is renamed to the CSV feature name and becomes the
                        ' reported GK feature.
                        Schreibe_CONST_FEATURE_2(cmd, CType(522, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {VWVectorPoint1.ID, AngebundenEbene.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName
                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                        Successful = True
                        Exit Try


                    ' HK repeats the CK chain step for step, with the texts prepared up front and
                    ' FeatureHitsList projected instead of the ID list.
                    Case ENUM_VWMP.HK, ENUM_VWMP.HKInnen

                        Dim KommentarSchritt28 As String() = {"Schritt 28: Erzeugung einer Sollebene im Soll-Flächenschnittpunkt",
                                                              "normal zur Soll-Lochrichtung"}
                        Dim KommentarSchritt29 As String() = {"Schritt 29: Projektion der Istpunkte 7, 9, 11 und 13 auf die Sollebene"}
                        Dim KommentarSchritt30 As String() = {"Schritt 30: Erzeugung eines Kreises aus den Projektionspunkten 1 bis 4"}
                        Dim KommentarSchritt31 As String() = {"Schritt 31: Erzeugung einer Linie durch den Kreismittelpunkt des Projektionskreises 1 und",
                                                              "senkrecht zur Sollebene1"}
                        Dim KommentarSchritt32 As String() = {"Schritt 32: Erzeugung einer Best Fit Ebene aus den Istpunkten 7, 9, 11 und 1"}
                        Dim KommentarSchritt33 As String() = {"Schritt 33: Verschneidung der Linie 1 mit Istebene 1"}
                        Dim KommentarSchritt34 As String() = {"Schritt 34: Verschiebung des Schnittpunktes 1 um die Solldifferenz in den Soll-PMP Punkt (Die",
                                                              "Solldifferenz ist der Verschiebewert vom Soll-Flächenschnittpunkt zum Soll-PMP Punkt)"}
                        Dim KommentarSchritt35 As String() = {"Schritt 35: Erzeugung einer Sollebene im Move Punkt 1, normal zur Soll-Lochrichtung"}
                        Dim KommentarSchritt36 As String() = {"Schritt 36: Aktivierung des Auswertekoordinatensystems"}
                        Dim KommentarSchritt37 As String() = {"Schritt 37: Projektion des Projektionskreises 1 auf die Sollebene 2 und",
                                                              "Ausgabe Kreismittelpunkt sowie optional Durchmesser des Projektionskreises 2"}

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt28, curCSVFeature, ENUM_SCHRITT.Schritt28)
                        ErsteProjEbene = CurrentCSVFeature.SchreibeGenericFeature.EbeneInSollLochrichtung(cmd, Nothing)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt29, curCSVFeature, ENUM_SCHRITT.Schritt29)
                        ProjPointsLoch = CurrentCSVFeature.SchreibeProjection.PunkteInEbene(cmd, CurClsVWEdgePoints.FeatureHitsList, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt30, curCSVFeature, ENUM_SCHRITT.Schritt30)
                        VWVectorPoint1 = Schreibe_CONST_FEATURE_2(cmd, CType(521, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt31, curCSVFeature, ENUM_SCHRITT.Schritt31)
                        MittelGerade = CurrentCSVFeature.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, VWVectorPoint1.ID, ErsteProjEbene.ID)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt32, curCSVFeature, ENUM_SCHRITT.Schritt32)
                        ListPunkteFlaech1 = CurClsVWEdgePoints.SurfaceHitsIDList
                        EbeneMitAllenPunkten = Schreibe_CONST_FEATURE_2(cmd, CType(571, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt33, curCSVFeature, ENUM_SCHRITT.Schritt33)
                        Schnittpunkt1 = Schreibe_CONST_FEATURE_2(cmd, CType(516, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {MittelGerade.ID, EbeneMitAllenPunkten.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt34, curCSVFeature, ENUM_SCHRITT.Schritt34)
                        ' Same difference as in CK: the offset point moves the intersection by
                        ' nominal centre minus intersection.
                        Dim Del As Point = m_FeatureCenter.ToLocalCoordinates(cmd) - New Point(Schnittpunkt1)
                        Offset = Schreibe_CONST_OFFSET_POINT(cmd, {Schnittpunkt1.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, Del, New List(Of PutTextItem))
                        Schreibe_KommentarNoReport(cmd, KommentarSchritt35, curCSVFeature, ENUM_SCHRITT.Schritt35)
                        ' Suche Ticket MP-255
                        AngebundenEbene = Schreibe_CONST_FEATURE_2(cmd, CType(578, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {ErsteProjEbene.ID, Offset.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt36, curCSVFeature, ENUM_SCHRITT.Schritt36)
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd, KommentarSchritt37, curCSVFeature, ENUM_SCHRITT.Schritt37)
                        ' Final projection renamed to the CSV feature name, the reported HK
                        ' feature.
                        Schreibe_CONST_FEATURE_2(cmd, CType(522, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, {VWVectorPoint1.ID, AngebundenEbene.ID}.ToList, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName
                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                        Successful = True
                        Exit Try

                    ' Only the six generic strategy names build a projection plane here; any other
                    ' strategy name leaves ErsteProjEbene Nothing and continues after the Select.
                    Case Else

                        Select Case curCSVFeature.MST.StrategyName
                            Case "VWG_CD", "VWG_DI", "VWG_EI", "VWG_GD", "VWG_II", "VWG_HD"
                                'Schritt 2 nach  VW blau - Nutzung Enum zur Orientierung nach Achsen

                                Dim AxisType As ENUM_AXIS_TYPE = CType(curCSVFeature.UnflippedSurfaceVector.GetPCDLevelAxisForVW(False), ENUM_AXIS_TYPE)

                                ' Maps each axis value to a unit normal along plus or minus X, Y
                                ' or Z, with the point at the origin; an axis value not listed
                                ' leaves NormaleAufEbene Nothing and the plane construction below
                                ' throws.
                                Select Case AxisType

                                    Case CType(4, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, -1, 0, 0)
                                    Case CType(1, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, 1, 0, 0)
                                    Case CType(5, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, 0, -1, 0)
                                    Case CType(2, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, 0, 1, 0)
                                    Case CType(3, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, 0, 0, -1)
                                    Case CType(0, ENUM_AXIS_TYPE)
                                        NormaleAufEbene = New VectorPoint(0, 0, 0, 0, 0, 1)

                                End Select

                                ' Sets the workplane for the axis type before the plane and point
                                ' constructions that follow.
                                Schreibe_ActiveWorkplane(cmd, AxisType, curCSVFeature.ArmAssignment)

                                ' Projection plane at the origin with the axis normal;
                                ' ListPunkteFlaech1 is still the empty list created before the
                                ' probing at this point, and it is cleared right after.
                                ErsteProjEbene = Schreibe_CONST_FEATURE_2(cmd, CType(576, OBTYPE), NormaleAufEbene.Point, NormaleAufEbene.Vector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Clear()

                                ' For each edge point, writes a projection of its hit onto the
                                ' projection plane and records the projected ID on the edge point,
                                ' in ProjPointsLoch and, as the raw hit ID, in ListPunkteLoch1.
                                For Each clsVWPoint As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement

                                    ' A new two-element input list per point: the hit ID followed
                                    ' by the plane ID.
                                    ListPunkteFlaech1 = New List(Of String)
                                    ListPunkteFlaech1.Add(clsVWPoint.HitOnFeatureID)
                                    ListPunkteFlaech1.Add(ErsteProjEbene.ID)

                                    Dim clsVWPointSuchl As New VectorPoint
                                    ' Nominal direction and position are moved from CAD into part
                                    ' coordinates with m_CadToPartDMISMatrix before projecting.
                                    clsVWPointSuchl.Vector = Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, clsVWPoint.HitOnFeature.Vector)
                                    clsVWPointSuchl.Point = Transform_PointForward_CADToPart(m_CadToPartDMISMatrix, clsVWPoint.HitOnFeature.Point)

                                    Dim ebenedurchMPASLPoint As New Plane(NormaleAufEbene.Point, NormaleAufEbene.Vector, "")

                                    ' Nominal value of the projected point: the transformed hit
                                    ' position projected orthogonally onto the plane through the
                                    ' origin with the axis normal.
                                    Dim ProjizierterPunktauMPASLPoint As Point = Point3.ProjectPointToPlane(clsVWPointSuchl.Point, ebenedurchMPASLPoint)
                                    Dim PunktProj As Command = Schreibe_CONST_FEATURE_2(cmd, CType(512, OBTYPE), ProjizierterPunktauMPASLPoint, CType(ebenedurchMPASLPoint, Line).Vector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                                    clsVWPoint.ProjectedPointsOnPlaneID = PunktProj.ID
                                    ' ProjPointsLoch keeps the order of
                                    ' m_VW_PointsForFeatureMeasurement, which the generic chain
                                    ' below relies on.
                                    ProjPointsLoch.Add(PunktProj.ID)
                                    ListPunkteLoch1.Add(clsVWPoint.HitOnFeatureID)
                                Next
                        End Select


                End Select

                ' Every path still running here, the generic strategies and unknown strategy names
                ' alike, returns to the evaluation alignment before the evaluation constructions.
                Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)
                '' Schritte zum Erstellen der Punkte für alle Richtungen
                Select Case curCSVFeature.MST.StrategyName

                    ' The same six names as in the plane setup above, so ErsteProjEbene and the
                    ' filled ProjPointsLoch always exist when this branch runs.
                    Case "VWG_CD", "VWG_DI", "VWG_EI", "VWG_GD", "VWG_II", "VWG_HD"
                        ListPunkteFlaech1.Clear()

                        Select Case curCSVFeature.MST.StrategyName

                            ' Circle-like strategies put the feature fitted through the projected
                            ' points directly into the input list for the centre line.
                            Case "VWG_CD", "VWG_GD", "VWG_HD"

                                Dim KreisCircle1 As Command = Schreibe_CONST_FEATURE_2(cmd, CType(521, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Add(KreisCircle1.ID)

                            ' Slot strategies first fit a feature through the projected points,
                            ' then construct a point from it, and only that point's ID is passed
                            ' on.
                            Case "VWG_DI", "VWG_II"

                                Dim Langloch As Command = Schreibe_CONST_FEATURE_2(cmd, CType(506, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Clear()
                                ListPunkteFlaech1.Add(Langloch.ID)
                                Dim Mittelpunkt As Command = Schreibe_CONST_FEATURE_2(cmd, CType(517, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Clear()
                                ListPunkteFlaech1.Add(Mittelpunkt.ID)

                            ' The rectangle strategy works like the slot strategies, with a
                            ' different raw construction type for the fitted feature.
                            Case "VWG_EI"

                                Dim Rechteckloch As Command = Schreibe_CONST_FEATURE_2(cmd, CType(590, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Clear()
                                ListPunkteFlaech1.Add(Rechteckloch.ID)
                                Dim Mittelpunkt As Command = Schreibe_CONST_FEATURE_2(cmd, CType(517, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                                ListPunkteFlaech1.Clear()
                                ListPunkteFlaech1.Add(Mittelpunkt.ID)

                        End Select

                        ' Centre line built from the single ID left in the list by the strategy
                        ' case above.
                        Dim MittelGerade2 As Command = Schreibe_CONST_FEATURE_2(cmd, CType(545, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                        Dim PutTextItems As New List(Of PutTextItem)
                        ' Unflipped surface vector in part coordinates; the shift of the offset
                        ' point below is measured along it.
                        Dim SurfaceVectorPart As Common.Math.WAI.Vektor3 = Transform_VectorForward_CADToPart(m_CadToPartDMISMatrix, curCSVFeature.UnflippedSurfaceVector)
                        ' Depth below the surface at which the offset plane lies. Example: flipped
                        ' with thickness 2 and depth 0.5 gives 1.5 for every strategy except HD
                        ' and II, which keep 0.5.
                        Dim Messtiefe As Double = CDbl(curCSVFeature.MeasureDepth)
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Select Case curCSVFeature.MST.StrategyName
                                Case "VWG_HD", "VWG_II"
                                Case Else
                                    Messtiefe = CDbl(curCSVFeature.ThicknessOffset) - CDbl(curCSVFeature.MeasureDepth)
                            End Select
                        End If
                        ' Start point of the offset plane: centre minus depth times the unflipped
                        ' normal. Example: centre (0, 0, 0), normal (0, 0, 1) and depth 1.5 give
                        ' (0, 0, -1.5).
                        Dim Startpunkt As Point = m_FeatureCenter - Messtiefe * curCSVFeature.UnflippedSurfaceVector
                        Dim Abstaende As New List(Of Double)
                        ' Signed distance of each hit from the plane through the start point,
                        ' stored negated and also written as a put-text field whose index is the
                        ' point's 1-based position in the list.
                        For Each clsVWPoint As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement
                            Dim Abstand As Double = Point3.DistancePointPlane(clsVWPoint.HitOnFeature.Point, New Plane(Startpunkt, curCSVFeature.UnflippedSurfaceVector, ""))
                            Abstaende.Add(-Abstand)
                            PutTextItems.Add(New PutTextItem(m_VW_PointsForFeatureMeasurement.IndexOf(clsVWPoint) + 1, CType(74, ENUM_FIELD_TYPES), (-Abstand).ToString))
                        Next

                        Dim OffsetEbene As Command = Nothing
                        ' HD and II fit the offset plane through the raw hit IDs with no put-text
                        ' values; the other strategies use the other raw type and pass the
                        ' per-point distances as put-text items.
                        Select Case curCSVFeature.MST.StrategyName
                            Case "VWG_II", "VWG_HD"
                                OffsetEbene = Schreibe_CONST_FEATURE_2(cmd, CType(571, OBTYPE), Startpunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteLoch1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                            Case Else
                                OffsetEbene = Schreibe_CONST_FEATURE_2(cmd, CType(575, OBTYPE), Startpunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteLoch1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, PutTextItems, False)
                        End Select
                        ' The put-text items are cleared once the plane has been written, so they
                        ' can be refilled with the shift components.
                        PutTextItems.Clear()
                        ListPunkteFlaech1.Clear()
                        ListPunkteFlaech1.Add(MittelGerade2.ID)
                        ListPunkteFlaech1.Add(OffsetEbene.ID)
                        ' Intersection of the centre line with the offset plane, nominally at the
                        ' start point along the unflipped normal.
                        Dim Durchstosspunkt As Command = Schreibe_CONST_FEATURE_2(cmd, CType(516, OBTYPE), Startpunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                        ListPunkteFlaech1.Clear()
                        ListPunkteFlaech1.Add(Durchstosspunkt.ID)
                        ' Shift of the offset point along the part-frame normal. Example:
                        ' unflipped with depth 0.5 and normal (0, 0, 1) gives (0, 0, 0.5); flipped
                        ' CD with depth 1.5 gives (0, 0, 1.5); flipped HD with depth 0.5 gives (0,
                        ' 0, -0.5).
                        Dim Verschiebung As Point = (SurfaceVectorPart * CDbl(curCSVFeature.MeasureDepth)).ToPoint
                        If curCSVFeature.IsMarkedForFlipVector Then
                            Select Case curCSVFeature.MST.StrategyName
                                Case "VWG_HD", "VWG_II"
                                    Verschiebung = (SurfaceVectorPart * -Messtiefe).ToPoint
                                Case Else
                                    Verschiebung = (SurfaceVectorPart * Messtiefe).ToPoint
                            End Select
                        End If
                        PutTextItems.Clear()
                        ' The three shift components go into put-text fields 1 to 3 of the offset
                        ' point.
                        PutTextItems.Add(New PutTextItem(1, CType(74, ENUM_FIELD_TYPES), Verschiebung.X.ToString))
                        PutTextItems.Add(New PutTextItem(2, CType(74, ENUM_FIELD_TYPES), Verschiebung.Y.ToString))
                        PutTextItems.Add(New PutTextItem(3, CType(74, ENUM_FIELD_TYPES), Verschiebung.Z.ToString))
                        ' Offset point from the intersection, with start point plus shift as its
                        ' nominal position.
                        Dim OffsetPunkt As Command = Schreibe_CONST_FEATURE_2(cmd, CType(511, OBTYPE), Startpunkt + Verschiebung, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, PutTextItems, False)
                        ListPunkteFlaech1.Clear()
                        ListPunkteFlaech1.Add(ErsteProjEbene.ID)
                        ListPunkteFlaech1.Add(OffsetPunkt.ID)
                        ' Second projection plane from the first projection plane and the offset
                        ' point; the final per-point projections below target this plane.
                        ZweiteProjEbene = Schreibe_CONST_FEATURE_2(cmd, CType(578, OBTYPE), m_FeatureCenter, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)

                    Case Else
                        ' Strategies outside the six generic names project all edge points into
                        ' the nominal plane with the shared helper instead.
                        Schreibe_ProjektionAllerVWEdgePunkteInSollebene(cmd, curCSVFeature)

                End Select

                ' Emptied so the final constructions start from clean ID lists.
                ProjPointsLoch.Clear()
                ListPunkteLoch1.Clear()
                ' The final block again covers only the six generic names, so ZweiteProjEbene has
                ' been built whenever it is read here.
                Select Case curCSVFeature.MST.StrategyName

                    Case "VWG_CD", "VWG_GD", "VWG_HD"
                        ' Projects each hit onto the second plane; the nominal value is the hit
                        ' projected orthogonally onto the plane through m_FeatureCenter with the
                        ' unflipped normal.
                        For Each clsVWPoint As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement
                            ListPunkteFlaech1.Clear()
                            ListPunkteFlaech1.Add(clsVWPoint.HitOnFeatureID)
                            ListPunkteFlaech1.Add(ZweiteProjEbene.ID)
                            Dim Sollebene As New Plane(m_FeatureCenter, curCSVFeature.UnflippedSurfaceVector, "")
                            Dim ProjizierterPunkt As Point = Point3.ProjectPointToPlane(clsVWPoint.HitOnFeature.Point, Sollebene)
                            Dim PunktProj As Command = Schreibe_CONST_FEATURE_2(cmd, CType(512, OBTYPE), ProjizierterPunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                            clsVWPoint.ProjectedPointsOnPlaneID = PunktProj.ID
                            ProjPointsLoch.Add(PunktProj.ID)
                        Next
                        ' Fits the circle-like result through the projected points and sets its ID
                        ' to the CSV feature name, so it becomes the reported feature.
                        Schreibe_CONST_FEATURE_2(cmd, CType(521, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName

                    ' Slot strategies repeat the same per-point projection and end in the
                    ' slot-type construction named after the feature.
                    Case "VWG_DI", "VWG_II"
                        For Each clsVWPoint As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement
                            ListPunkteFlaech1.Clear()
                            ListPunkteFlaech1.Add(clsVWPoint.HitOnFeatureID)
                            ListPunkteFlaech1.Add(ZweiteProjEbene.ID)
                            Dim Sollebene As New Plane(m_FeatureCenter, curCSVFeature.UnflippedSurfaceVector, "")
                            Dim ProjizierterPunkt As Point = Point3.ProjectPointToPlane(clsVWPoint.HitOnFeature.Point, Sollebene)
                            Dim PunktProj As Command = Schreibe_CONST_FEATURE_2(cmd, CType(512, OBTYPE), ProjizierterPunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                            clsVWPoint.ProjectedPointsOnPlaneID = PunktProj.ID
                            ProjPointsLoch.Add(PunktProj.ID)
                        Next
                        Schreibe_CONST_FEATURE_2(cmd, CType(506, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName

                    ' The rectangle strategy repeats the projection and ends in the rectangle-type
                    ' construction named after the feature.
                    Case "VWG_EI"
                        For Each clsVWPoint As ClsVWEdgePoint In m_VW_PointsForFeatureMeasurement
                            ListPunkteFlaech1.Clear()
                            ListPunkteFlaech1.Add(clsVWPoint.HitOnFeatureID)
                            ListPunkteFlaech1.Add(ZweiteProjEbene.ID)
                            Dim Sollebene As New Plane(m_FeatureCenter, curCSVFeature.UnflippedSurfaceVector, "")
                            Dim ProjizierterPunkt As Point = Point3.ProjectPointToPlane(clsVWPoint.HitOnFeature.Point, Sollebene)
                            Dim PunktProj As Command = Schreibe_CONST_FEATURE_2(cmd, CType(512, OBTYPE), ProjizierterPunkt, curCSVFeature.UnflippedSurfaceVector, ListPunkteFlaech1, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False)
                            clsVWPoint.ProjectedPointsOnPlaneID = PunktProj.ID
                            ProjPointsLoch.Add(PunktProj.ID)
                        Next
                        Schreibe_CONST_FEATURE_2(cmd, CType(590, OBTYPE), m_FeatureCenter, m_FeatureNormalVector, ProjPointsLoch, curCSVFeature.ArmAssignment, String.Empty, curCSVFeature, New List(Of PutTextItem), False).ID = curCSVFeature.CSVFeatureName

                End Select

                ' Quality criterion for every feature that reaches the generic tail, including
                ' strategy names with no final construction.
                Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, CType(2, ENUM_DIM_OUTPUTTYPE), Nothing)

                Successful = True

            Catch exc As Exception
                ' No exception leaves the method: the failure becomes a False result plus a
                ' warning box with the exception message.
                Successful = False
                System.Windows.MessageBox.Show(exc.Message, CurrentSubName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Finally
                ' Finally runs on every exit, Exit Try included; the status object can be Nothing
                ' when the method left before the progress bar was set up and the feature carried
                ' none from before.
                If curCSVFeature.StatusBarInfoTwo IsNot Nothing Then
                    curCSVFeature.StatusBarInfoTwo.Visibility = System.Windows.Visibility.Hidden
                    ' Hides the second bar and reports it with percent -1 through the worker, if
                    ' one is set, then through the feature's Progress reporter, if one is set.
                    curCSVFeature.AsyncBackgroundWorker?.ReportProgress(-1, curCSVFeature.StatusBarInfoTwo)

                    curCSVFeature.StatusBarInfoTwo.ProgressbarTwo.Visibility = System.Windows.Visibility.Hidden
                    curCSVFeature.Progress?.Report(curCSVFeature.StatusBarInfoTwo)
                End If
            End Try

            ' True only when one of the construction paths ran to its end without an exception.
            Return Successful
        End Function




    End Class
End Namespace
