' Generates the PCDLRN part-program commands that measure one hole feature from a CSV feature
' list, inserting them one after another behind a given command. The single public method runs a
' fixed sequence of stages: heading comments, zero-point shift, orientation, approach move, two
' search runs, plane measurement, hole-centre search, hole-point measurement, and finally
' projection onto a nominal plane followed by the quality dimension. At each stage a Select Case
' on the feature's EnumVWMP routes the types. CB, DH, EH, GB and HB go through the numbered
' MELLETOR steps written by a ClsWritePCDCommandsFromCSVFeature helper. All other types go through
' the generic DMIS-like writers and My.Settings switches. Later stages read IDs, matrices and
' flags that earlier stages leave in shared m_ values, so the order of the stages must be kept.
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.Math.CurveFitting
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.Math.Transform


Namespace WriteFeaturesToPP
    Public Class ClsSchreibeVWGDunkelgruen
        ''' <summary>
        ''' Helper for the first search runs. The method below uses it for the variable search run,
        ''' for the manual approach to the hole centre of non-standard types, and for the
        ''' shaft-probing run that every type goes through.
        ''' </summary>
        Private ReadOnly SchreibeSuchlauf1 As ClsSchreibeSuchlauf1
        ''' <summary>
        ''' Set once in the constructor from the reporter the caller passes in.
        ''' </summary>
        Private ReadOnly Progress As IProgress(Of ClsStatusBarInfo)

        ''' <summary>
        ''' Stores the reporter and creates the search-run helper. Any exception is shown in a
        ''' warning box titled with the constructor's name and is not rethrown, so construction
        ''' always returns to the caller.
        ''' </summary>
        Public Sub New(_Progress As IProgress(Of ClsStatusBarInfo))
            ' Caption for the warning box; with NameOf it reads "ClsSchreibeVWGDunkelgruen - Sub
            ' New()".
            Dim sFunctionName As String = $"{NameOf(ClsSchreibeVWGDunkelgruen)} - Sub New()"

            Try

                Me.Progress = _Progress
                SchreibeSuchlauf1 = New ClsSchreibeSuchlauf1


            Catch ex As Exception
                MessageBox.Show(ex.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Writes the whole measuring sequence for curCSVFeature, starting after cmd. CB, DH, EH,
        ''' GB and HB follow the MELLETOR step order with numbered report comments. Every other type
        ''' takes the Case Else branch of each block. cmd is ByRef because the plane writes replace
        ''' it, and the caller continues from the replaced command. An exception is shown in a
        ''' warning box and not rethrown. Commands written before the failure stay in the part
        ''' program.
        ''' </summary>
        Public Sub Schreibe_VWG_Dunkelgruen(ByRef cmd As PCDLRN.Command, curCSVFeature As ClsCSVFeature, ByRef AsyncBackgroundWorker As BackgroundWorker)

            ' Caption for every warning box of this method; it reads "ClsSchreibeVWGDunkelgruen -
            ' Schreibe_VWG_Dunkelgruen".
            Dim sFunctionName As String = $"{NameOf(ClsSchreibeVWGDunkelgruen)} - {NameOf(Schreibe_VWG_Dunkelgruen)}"

            Try

                ' Walks up the PCDLRN object tree from cmd. The parent of cmd is the command
                ' collection, and two levels above that is the part-programs collection.
                Dim cmds As PCDLRN.Commands = cmd.Parent
                Dim pps As PCDLRN.IPartPrograms = cmds.Parent.Parent
                Dim pp = pps.Parent
                ' Moves the insertion point behind cmd, so every command written below lands
                ' directly after it, in the order the stages write them.
                cmds.InsertionPointAfter(cmd)

                '#Region "Deklaration der benötigten Klassen"

                Dim curClsSchreibeSuchlauf As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)

                '#End Region 'Deklaration der benötigten Klassen

                '#Region "Berechnungen der MELLETOR Punkte für das aktuelle Feature bzgl. der aktuellen Wahl Schritte"

                'Achtung: die Koordinatopwerte können gerneralOff=true oder false sein, dies wird in ClsVWLochmessung.Berechne_AlleVWLochPunkteInCADReference berücksichtigt

                Dim VWMes As ClsVWLochMessung = Berechne_AlleVWLochPunkteInCADReference(curCSVFeature, cmd)

                '#End Region

                '####################### Add Progress bar two for CB Norm ##################################################
                'progressbar
                curCSVFeature.AsyncBackgroundWorker = AsyncBackgroundWorker
                ' The second progress bar is sized to the number of MELLETOR norm steps. The
                ' maximum is set on both the status info and the bar itself.
                curCSVFeature.StatusBarInfoTwo = New ClsStatusBarInfo
                curCSVFeature.StatusBarInfoTwo.PGBMaximum = curCSVFeature.GetStepsForVWNorm
                ' Marks this status info as belonging to the second progress bar.
                curCSVFeature.StatusBarInfoTwo.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.TWO
                curCSVFeature.StatusBarInfoTwo.Visibility = Visibility.Visible

                ' The bar object is taken from the status info and set up directly, in addition to
                ' the values already set on the info. Finally hides both again, on success and on
                ' failure.
                Dim Progressbar = curCSVFeature.StatusBarInfoTwo.ProgressbarTwo
                Progressbar.Maximum = curCSVFeature.GetStepsForVWNorm
                Progressbar.Visibility = Visibility.Visible

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''Schreiben der MELLETOR Codes

                Dim listofComments As New List(Of String)

                Select Case curCSVFeature.EnumVWMP

                    Case ProcessINSFile.ENUM_VWMP.CB

                        If curCSVFeature.IsDurchmesserGGZehn Then
                            listofComments.Add($"Beginn der Schrittfolge für CB gemäß MELLETOR 10126-3-1: 2018-02 Seite 33")
                            listofComments.Add("4.3.3.2 Messung Rundloch größer als 10 mm Durchmesser")
                        Else
                            listofComments.Add($"Beginn der Schrittfolge für CB gemäß MELLETOR 10126-3-1: 2018-02 Seite 30")
                            listofComments.Add("4.3.3.1 Messung Rundloch bis 10 mm Durchmesser")
                        End If
                    Case ProcessINSFile.ENUM_VWMP.DH

                        ' DH splits on IsLangesLangloch into the long-slot and short-slot
                        ' sequences. Only the heading differs here; the evaluation below does not
                        ' test this flag again.
                        If curCSVFeature.IsLangesLangloch Then
                            listofComments.Add($"Beginn der Schrittfolge für DH gemäß MELLETOR 10126-3-2: 2018-02 Seite 27")
                            listofComments.Add("4.2.3.1 Messung langes Langloch")
                        Else
                            listofComments.Add($"Beginn der Schrittfolge für DH gemäß MELLETOR 10126-3-2: 2018-02 Seite 31")
                            listofComments.Add("4.2.3.2 Messung kurzes Langloch")
                        End If

                    Case ProcessINSFile.ENUM_VWMP.EH

                        ' EH splits on IsLangesRechteckloch. The same flag later chooses between
                        ' the full projection sequence and the short-hole branch of the
                        ' evaluation.
                        If curCSVFeature.IsLangesRechteckloch Then
                            listofComments.Add($"Beginn der Schrittfolge für EH gemäß MELLETOR 10126-3-3: 2018-02 Seite 31")
                            listofComments.Add("4.2.3.1 Langes Reckeckloch")
                        Else
                            listofComments.Add($"Beginn der Schrittfolge für EG gemäß MELLETOR 10126-3-3: 2018-02 Seite 35")
                            listofComments.Add("4.2.3.2 Kurzes Reckeckloch")
                        End If

                    Case ProcessINSFile.ENUM_VWMP.GB
                        ' GB uses the same diameter flag as CB, here applied to the diameter
                        ' enclosed by the N-sided hole.
                        If curCSVFeature.IsDurchmesserGGZehn Then
                            listofComments.Add($"Beginn der Schrittfolge für GB gemäß MELLETOR 10126-3-3: 2018-02 Seite 89")
                            listofComments.Add("4.5.3.2 N-Eckloch mit eingeschlossenem Durchmesser ≥ 10 mm")
                        Else
                            listofComments.Add($"Beginn der Schrittfolge für GB gemäß MELLETOR 10126-3-3: 2018-02 Seite 86")
                            listofComments.Add("4.5.3.1 N-Eckloch mit eingeschlossenem Durchmesser < 10 mm")
                        End If

                    Case ProcessINSFile.ENUM_VWMP.HB
                        Dim MeasuredInDirection = "entgegen Durchzugsrichtung"
                        If curCSVFeature.IsMeasuredInDurchzugsRichtung Then MeasuredInDirection = "in Durchzugsrichtung"

                        If curCSVFeature.IsDurchmesserGGZehn Then
                            listofComments.Add($"Beginn der Schrittfolge für HB gemäß MELLETOR 10126-3-1: 2018-02 Seite 89")
                            listofComments.Add($"{"4.6.3.2 Kragenrundloch größer 10 mm Durchmesser"} {MeasuredInDirection}")
                        Else
                            listofComments.Add($"Beginn der Schrittfolge für HB gemäß MELLETOR 10126-3-1: 2018-02 Seite 79")
                            listofComments.Add($"{"4.6.3.1 Kragenrundloch bis 10 mm Durchmesser"} {MeasuredInDirection}")
                        End If
                End Select

                ' Writes only when a standard type has filled the list, so other types get no
                ' heading. Unlike the step comments further down, this call passes the arm
                ' assignment instead of the feature and a step value.
                If listofComments.Count > 0 Then
                    Schreibe_KommentarNoReport(cmd, listofComments.ToArray, curCSVFeature.ArmAssignment)
                End If

                '################################################################################################

                Dim wanddicke = curCSVFeature.ThicknessOffset
                ' Starts empty and is passed to the shaft-probing search run below.
                Dim zusamenfassungSL1 As String = String.Empty

                '#Region "Lochfeature als Sollfeature verschieben"

                Schreibe_NPVerschiebungInDenSollmittelpunktDesFeatures(cmd, curCSVFeature)

                '#End Region

                '#Region "Eindrehen ÜberWinkel Soll-NP --> Loch-Soll"

                Select Case curCSVFeature.EnumVWMP

                    ' The empty Case makes the five standard types skip the angle rotation from
                    ' the CAD system onto the feature system. Other types rotate here, and only
                    ' when IsEinDrehenUeberWinkel is set.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                          ProcessINSFile.ENUM_VWMP.DH,
                          ProcessINSFile.ENUM_VWMP.EH,
                          ProcessINSFile.ENUM_VWMP.GB,
                          ProcessINSFile.ENUM_VWMP.HB

                    Case Else

                        If My.Settings.IsEinDrehenUeberWinkel Then
                            ' Rotates from m_CADKS onto m_FeatureKS. These matrices, the recall
                            ' flag and the m_ IDs assigned below are shared values not declared in
                            ' this class, so each later rotation depends on the earlier ones
                            ' having run first.
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_CADKS, m_FeatureKS, curCSVFeature, Nothing)
                        End If

                End Select

                '#End Region

                '#Region "Offset Feature durchführen"

                Select Case curCSVFeature.EnumVWMP

                    ' Standard types write no offset here. Other types apply the thickness offset
                    ' only when the feature is marked for a flipped vector.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB,
                         ProcessINSFile.ENUM_VWMP.HB

                    Case Else

                        If curCSVFeature.IsMarkedForFlipVector Then

                            Dim IsOffsetFeatureViaTransformationDMISLikeImUhrzeigersinn As Boolean = False
                            Dim IsOffsetDieQualitätsmerkmaleTudA As Boolean = True
                            ' This first offset call passes True as its third argument and True
                            ' for the quality-feature flag. The matching call after the hole
                            ' points passes False for both, so the two calls enclose the hole
                            ' measurement with different settings.
                            Schreibe_Ausrichtung_Offset_Thickness(cmd, curCSVFeature, True, IsOffsetFeatureViaTransformationDMISLikeImUhrzeigersinn, IsOffsetDieQualitätsmerkmaleTudA)

                        End If
                End Select

                '#End Region

                '#Region "Eindrehen Richtung bzw. Nebenachsrichtung --> F z-Achse senkrecht auf Blech, F x-Richtung (Nebenachse) in Schrägrichtung"

                'Lochachse in Richtung Lochmodell-Normale ist NICHT Loch-Nebenachse, daher nicht eindrehen !!!

                Select Case curCSVFeature.EnumVWMP

                    ' Round holes CB and HB get only the rotation onto the nominal surface
                    ' direction; DH, EH and GB below also get the secondary-axis rotation. In the
                    ' part-program coordinate system only a step 3 comment is written and the
                    ' alignment stays unchanged. FeatureCoordinateSystem and Referenzsystem both
                    ' rotate.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.HB

                        Select Case curCSVFeature.CSVSettings.Koordinatensystem

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.PartProgramCoordinateSystem
                                'Messung erfolgt in lokalen PP Koordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_03)

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.FeatureCoordinateSystem, ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.Referenzsystem
                                'Messung erfolgt in lokalen CAD Koordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems",
                                                               "in Soll-Richtung der Fläche"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_03)
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFläche(cmd)
                        End Select

                    Case ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB

                        Select Case curCSVFeature.CSVSettings.Koordinatensystem

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.PartProgramCoordinateSystem
                                'Messung erfolgt in lokalen PP Koordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Messung erfolgt in lokalen CAD Koordinatensystem"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_03)

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.FeatureCoordinateSystem, ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.Referenzsystem
                                'Messung erfolgt in lokalen CAD Koordinatensystem
                                Schreibe_KommentarNoReport(cmd, {"Schritt 3: Optional: Ausrichtung der Raumachse des aktuellen Koordinatensystems",
                                                               "in Soll-Richtung der Fläche"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_03)
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFläche(cmd)
                                ' For the non-round shapes DH, EH and GB, the secondary-axis
                                ' rotation is written right after the main-axis rotation, in this
                                ' order.
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollrichtungDerFlächeNebenachse(cmd)

                        End Select

                    Case Else

                        '#Region "Eindrehen ÜberWinkel Loch-Soll ---> BlechSoll  bzw. Feature-Soll ---> BlechSoll"

                        If My.Settings.IsEinDrehenUeberWinkel Then
                            ' The recall flag is cleared so that this rotation from m_FeatureKS
                            ' onto m_PlaneKS computes its matrices anew. The reverse rotation
                            ' after the hole-centre search sets the flag to True to reuse them.
                            IsRecallThePreviousComputedMatrixes = False
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_FeatureKS, m_PlaneKS, curCSVFeature, Nothing)
                        Else
                            ' Without the angle setting, the alignment onto the plane is built
                            ' from generic features instead of from the stored matrices.
                            Schreibe_Ausrichtung_EindrehenÜberGenericFeaturesAufPlane_DMISLike(cmd, curCSVFeature)
                        End If

                        '#End Region

                End Select

                '#End Region

                '#Region "1. Verfahrbewegung zum Lochzentrum"

                Dim point_FeatZentrum_trans As Math.WAI.Point = Nothing

                Select Case curCSVFeature.EnumVWMP

                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB,
                         ProcessINSFile.ENUM_VWMP.HB

                        ' For the five standard types the approach point comes from the
                        ' precomputed MELLETOR hole points and depends on the flip state. For
                        ' every other type point_FeatZentrum_trans stays Nothing. Only the
                        ' standard branches move to it later.
                        point_FeatZentrum_trans = CType(VWMes.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent(), Math.WAI.Point).ToLocalCoordinates(cmd)

                        'Alternativ, wenn NC-Align Feature im PP vorhanden und recalled ist:
                        'Fahre zum Punkt im Loch
                        'Lochtyp 2: Punkt 5
                        'Lochtyp 6: Mittelpunkt zwischen Punkt 5 und 6
                        'Lochtyp 10 und 14: ebenso, Mittelpunkt zwischen Punkt 5 und 6


                        point_FeatZentrum_trans.WriteMoveCommand(cmd)

                    Case Else
                        ' Other types approach the feature centre along the plane normal, using
                        ' the arm assignment of the feature.
                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)

                End Select

                '#End Region

                '#Region "Eindrehen auf Normalenrichtung CAD Fläche nicht mehr unterstützt"
                'Wird nicht mehr als Norm angesehen

                '#End Region

                Dim IsSuchlaufe1ViaCNC = True

                '###########################################
                'Suchlauf 1 schreiben
                '###########################################
                SchreibeSuchlauf1.Schreibe_Suchlauf1_VariableSL1(cmd, curCSVFeature, False)

                '################################################################
                ' Schreiben der MELLETOR Codes
                '================================================================

                Select Case curCSVFeature.EnumVWMP

                    ' Standard types run the first search through the norm helper. Other types run
                    ' the manual move into the hole centre with IsSuchlaufe1ViaCNC set to True.
                    ' Either result becomes m_AlignmentID_SL1_1. The shaft-probing run that
                    ' follows is written for every type.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                       ProcessINSFile.ENUM_VWMP.DH,
                       ProcessINSFile.ENUM_VWMP.EH,
                       ProcessINSFile.ENUM_VWMP.GB,
                       ProcessINSFile.ENUM_VWMP.HB

                        m_AlignmentID_SL1_1 = curClsSchreibeSuchlauf.SchreibeSuchlauf.Suchlauf1(cmd)

                    Case Else
                        m_AlignmentID_SL1_1 = SchreibeSuchlauf1.Schreibe_Suchlauf1_ManuelleInLochmitteFahren(cmd, curCSVFeature, IsSuchlaufe1ViaCNC)
                End Select


                '#Region "Suchlauf2"

                m_AlignmentID_SL1_2 = SchreibeSuchlauf1.Schreibe_Suchlauf1_Schaftantastung(cmd, curCSVFeature, zusamenfassungSL1, IsSuchlaufe1ViaCNC)

                '#End Region

                '#Region "Messung von Ebene 1 im Soll Plane KS"

                Select Case curCSVFeature.EnumVWMP

                    ' The standard branches differ only in point count, step numbers and comment
                    ' text. Each one measures actual plane 1, rotates onto it, and then overwrites
                    ' m_IDMeasPlane with the plane that EbeneInRichtungEbene writes. The
                    ' line-plane intersections in the evaluation stage use this second ID.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.GB
                        'With 3 Points to steel material

                        Schreibe_KommentarNoReport(cmd,
                               {"Schritt 18: Messung der Ebene mit 3 Punkten im Abstand zum Lochrand von 3 mm"},
                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_18)

                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, {"Schritt 19: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1",
                                               "Schritt 20: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_19)
                        curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        ' Replaces the ID returned by MessungIstEbene1 two lines above, so every
                        ' later reference to m_IDMeasPlane points to this plane.
                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)
                    ' DH measures actual plane 1 with four points and numbers these steps 16 to
                    ' 18, two lower than CB and HB.
                    Case ProcessINSFile.ENUM_VWMP.DH
                        'with 4 Points bei Lochtype 6
                        'Lochtyp 6: Messung von ISTEbene1 auf Feature TOP Seite mit 4 Punkten (Abstand zum Lochrand ist jedoch in Schritt 16 aufgeführt)

                        Schreibe_KommentarNoReport(cmd,
                               {"Schritt 16: Messung der Ebene mit 4 Punkten im Abstand zum Soll-Lochrand von 3 mm"},
                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_16)

                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, {"Schritt 17: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1",
                                               "Schritt 18: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_17)
                        curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        ' As for CB and GB, the plane from EbeneInRichtungEbene replaces the
                        ' measured plane in m_IDMeasPlane.
                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                    ' EH numbers the same plane steps 23 to 25, since its rectangle search comes
                    ' first in the norm sequence.
                    Case ProcessINSFile.ENUM_VWMP.EH
                        'Messung von ISTEbene 1 mit 4 Punkten bei Lochtyp 10 in Schritt 23, Abstand Lochrand 3 mm

                        Schreibe_KommentarNoReport(cmd,
                               {"Schritt 23: Messung einer Ebene mit 4 Punkten im Abstand zum Lochrand von 3 mm"},
                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_23)

                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, {"Schritt 24: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1",
                                               "Schritt 25: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_25)
                        curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                    ' HB keeps the CB step numbers 18 to 20, but the plane points are placed
                    ' relative to the radius run-out of the collar instead of the hole edge.
                    Case ProcessINSFile.ENUM_VWMP.HB

                        Schreibe_KommentarNoReport(cmd,
                               {"Schritt 18: Messung einer Ebene mit 3 Punkten im Abstand von 3 mm vom",
                                "Radienauslauf der Lochung"},
                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_18)

                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibePlane.MessungIstEbene1(cmd)
                        Schreibe_KommentarNoReport(cmd, {"Schritt 19: Ausrichtung der Raumachse des aktuellen KS in Normalenrichtung der Istebene 1",
                                               "Schritt 20: Verschiebung des aktuellen KS in die Istebene 1 in Richtung der Raumachse"}, curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_19)
                        curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufIstebene1(cmd)
                        m_IDMeasPlane = curClsSchreibeSuchlauf.SchreibeGenericFeature.EbeneInRichtungEbene(cmd)

                    ' Other types measure the plane with the shared feature writer. Here
                    ' m_IDMeasPlane is assigned only once.
                    Case Else
                        'Ebene messen
                        m_IDMeasPlane = ClsSharedSchreibeFeature.Messung_Ebene(cmd, curCSVFeature)

                End Select

                '#End Region

                '#Region "Lochmittelpunkt finden"
                'After Nominal move is already done befor measuring the Plane, dependent by the type of Hole

                Select Case curCSVFeature.EnumVWMP
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB,
                         ProcessINSFile.ENUM_VWMP.HB

                        ' Recomputes the approach point from cmd at this position, after the plane
                        ' alignments above, and stores it again. CB, DH and GB move back to this
                        ' stored value during evaluation; EH computes it once more there.
                        point_FeatZentrum_trans = CType(VWMes.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent(), Math.WAI.Point).ToLocalCoordinates(cmd)

                        'Alternativ, wenn NC-Align Feature im PP vorhanden und recalled ist:
                        'Fahre zum Punkt im Loch
                        'Lochtyp 2: Punkt 5
                        'Lochtyp 6: Mittelpunkt zwischen Punkt 5 und 6
                        'Lochtyp 10 und 14: ebenso, Mittelpunkt zwischen Punkt 5 und 6

                        point_FeatZentrum_trans.WriteMoveCommand(cmd)

                    Case Else
                        'Grundanfahrt senkrecht von Lochmittelpunkt zu ISTEbene1
                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)

                End Select

                ' Every type, standard or not, then runs the CNC search for the hole centre.
                Schreibe_Suchlauf2_CNCSucheLochmitte_DMISLike(cmd, curCSVFeature)

                '#End Region

                '#Region "Eindrehen Richtung bzw. Nebenachsrichtung --> F z-Achse senkrecht auf Blech, F x-Richtung (Nebenachse) in Lochrichtung"

                Select Case curCSVFeature.EnumVWMP

                    ' Unlike step 3, the rotation onto the nominal hole direction is written only
                    ' for FeatureCoordinateSystem. Referenzsystem and the part-program system get
                    ' neither a comment nor a rotation here.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.HB

                        Select Case curCSVFeature.CSVSettings.Koordinatensystem

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.FeatureCoordinateSystem
                                Schreibe_KommentarNoReport(cmd,
                                       "Ausrichtung der Raumachse des aktuellen Koordinatensystems in Soll-Richtung des Rundlochs",
                                       curCSVFeature.ArmAssignment)
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                        End Select

                    Case ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB

                        Select Case curCSVFeature.CSVSettings.Koordinatensystem

                            Case ProcessINSFile.oCSVSettings.ENUM_KOORDINATENSYSTEM.FeatureCoordinateSystem
                                Schreibe_KommentarNoReport(cmd,
                                       "Ausrichtung der Raumachse des aktuellen Koordinatensystems in Soll-Richtung des Rechteckloches",
                                       curCSVFeature.ArmAssignment)
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollLochrichtung(cmd)
                                ' The non-round types again add the secondary axis, this time
                                ' along the nominal hole direction after the main axis.
                                curClsSchreibeSuchlauf.SchreibeVWAusrichtung.EindrehenAufSollLochrichtungNebenachse(cmd)
                        End Select

                    Case Else
                        If My.Settings.IsEinDrehenUeberWinkel Then
                            ' The recall flag is True only around this reverse rotation from
                            ' m_PlaneKS back to m_FeatureKS, so it reuses the matrices computed
                            ' earlier. It is cleared right after, so that later rotations compute
                            ' fresh matrices.
                            IsRecallThePreviousComputedMatrixes = True
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_PlaneKS, m_FeatureKS, curCSVFeature, Nothing)
                            IsRecallThePreviousComputedMatrixes = False
                        Else
                            ' Without the angle setting, the feature system is built as a
                            ' DMIS-like alignment instead.
                            Schreibe_Ausrichtung_ErstelleFeatureKS_DMISLike(cmd, curCSVFeature)
                        End If
                End Select

                '#End Region

                '#Region "Loch-Nebenachse einzeichnen bzw. auf Loch-Soll ausrichten"

                Select Case curCSVFeature.EnumVWMP
                    ' DH and EH skip the hole secondary-axis alignment. All other types, standard
                    ' or not, write it only when VWMes has at least one align hit; with an empty
                    ' AlignHits list nothing is written.
                    Case ProcessINSFile.ENUM_VWMP.DH, ProcessINSFile.ENUM_VWMP.EH

                    Case Else
                        If VWMes.AlignHits.Count > 0 Then
                            'Achtung:
                            'Lochnebenachse einzeichnen bzw. auf Loch-Soll ausrichten
                            Module_Ausrichtung_Lochnebenachse.Schreibe_Ausrichtung_Lochnebenachse(cmd, curCSVFeature)
                        End If

                End Select

                '#End Region

                '#Region "Erzeugung der Loch-Istpunkte"

                'Messung NOM Punkt N
                Dim ID_Circle1_Start As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE)
                ' Stays empty for every type except EH, where it receives the ID returned by the
                ' rectangle measurement. The short-rectangle branch later builds its line from it.
                Dim ID_Rechteck1_Start As String = String.Empty

                Select Case curCSVFeature.EnumVWMP

                    ' Hole points: CB, GB and HB use the same single-point circle routine and
                    ' differ only in their step comments. DH and EH use the slot and rectangle
                    ' routines. Other types use the DMIS-like hole measurement.
                    Case ProcessINSFile.ENUM_VWMP.CB
                        'Verfahren zu durchmesser Loch und ISTebene 1

                        Schreibe_KommentarNoReport(cmd,
                               {"Schritt 21: Messung von 4 Punkten in der Lochung bei einer Eintauchtiefe von",
                                "0,3 mm bei Stahl, 0,5 mm bei Aluminium "},
                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_21)

                        curClsSchreibeSuchlauf.SchreibeMeasCircle.MessungNachVW10126MitEinzelpunkten(cmd)


                    Case ProcessINSFile.ENUM_VWMP.DH
                        'Lochtyp 6: Potenzielle Langlochmessung (DH)

                        curClsSchreibeSuchlauf.SchreibeLangloch.MessungNachVW10126DH(cmd)

                    Case ProcessINSFile.ENUM_VWMP.EH
                        ' Lochtyp 10 (EH)

                        ID_Rechteck1_Start = curClsSchreibeSuchlauf.SchreibeRechteckloch.MessungNachVW10126(cmd)

                    Case ProcessINSFile.ENUM_VWMP.GB
                        'Define the N points and remember its IDS

                        Schreibe_KommentarNoReport(cmd,
                                                   {"Schritt 21: Messung des N-Eckloches mit N Punkten in der Lochung, immer in der Mitte der jeweiligen Seite,",
                                                    "bei einer Eintauchtiefe von 0,3 mm bei Stahl, 0,5 mm bei Aluminium"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_21)

                        curClsSchreibeSuchlauf.SchreibeMeasCircle.MessungNachVW10126MitEinzelpunkten(cmd)


                    Case ProcessINSFile.ENUM_VWMP.HB

                        Schreibe_KommentarNoReport(cmd,
                                                   {"Schritt 21: Messung von 4 Punkten in der Lochung bei einer Eintauchtiefe von",
                                                    "ca. 0,5 mm vom Radienauslauf (in Eintauchrichtung)"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_21)

                        curClsSchreibeSuchlauf.SchreibeMeasCircle.MessungNachVW10126MitEinzelpunkten(cmd)
                    Case Else

                        'Verfahrvorgang zu den Lochpunkten
                        'Define the N points and remember its IDS
                        'Measure the N points
                        Schreibe_FeatureMessungLochDunkelgruen_DMISLike(cmd, curCSVFeature)

                End Select

                '#End Region

                '#Region "Eindrehen auf Wanddickerichtung"

                Select Case curCSVFeature.EnumVWMP

                    ' Standard types skip both the second thickness offset and the constructed
                    ' alignment plane.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB,
                         ProcessINSFile.ENUM_VWMP.HB

                    Case Else

                        If curCSVFeature.IsMarkedForFlipVector Then

                            Dim IsOffsetFeatureViaTransformationDMISLikeImUhrzeigersinn As Boolean = False
                            Dim IsOffsetDieQualitätsmerkmaleTudA As Boolean = False
                            ' Second offset call, with False for the third argument and for both
                            ' flags. It is followed by the constructed plane alignment, and both
                            ' are written only for features marked for a flipped vector.
                            Schreibe_Ausrichtung_Offset_Thickness(cmd, curCSVFeature, False, IsOffsetFeatureViaTransformationDMISLikeImUhrzeigersinn, IsOffsetDieQualitätsmerkmaleTudA)

                            Schreibe_ConstructedAlignment_Plane(cmd, curCSVFeature)

                        End If

                End Select

                '#End Region

                '#Region "Eindrehen Wanddickerichtung auf Normale Loch-Istebene 1"

                Select Case curCSVFeature.EnumVWMP

                    ' Only non-standard types return to the evaluation system at this point.
                    ' Standard types do so inside their evaluation sequence, at the step that
                    ' activates the evaluation coordinate system.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.DH,
                         ProcessINSFile.ENUM_VWMP.EH,
                         ProcessINSFile.ENUM_VWMP.GB,
                         ProcessINSFile.ENUM_VWMP.HB

                    Case Else

                        If My.Settings.IsEinDrehenUeberWinkel Then
                            ' The recall flag is False here, so this rotation from m_FeatureKS
                            ' onto m_PlaneKS does not reuse the matrices of the reverse rotation
                            ' above.
                            IsRecallThePreviousComputedMatrixes = False
                            Schreibe_Ausrichten_EindrehenÜberWinkelVonMatrix1AufMatrix2_DMISLike(cmd, m_FeatureKS, m_PlaneKS, curCSVFeature, Nothing)
                        Else
                            ' Otherwise the plane system is built from m_IDMeasPlane, the plane
                            ' measured earlier for these types.
                            Schreibe_Ausrichtung_ErstellePlaneKS_DMISLike(cmd, m_IDMeasPlane, curCSVFeature)
                        End If

                        '#Region "Ausrichten Loch-Istebene 1 auf Loch-Sollebene, Parket Loch IST auf Plane IST zeichnen, Parket Loch SOLL auf Plane SOLL zeichnen, beide PArketts verbinden, so daß die Differenz durch Winkel zwischen Loch-Normale IST und Loch-Normale SOLL gebildet wird, Achs-Translation von Loch-Istebene 1 auf Loch-Sollebene"

                        Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVector(cmd, curCSVFeature.ArmAssignment, curCSVFeature)

                        ' An extra move by My.Settings.MoveDistance along the plane normal follows
                        ' only when IsMoveAfter is set.
                        If My.Settings.IsMoveAfter Then
                            Schreibe_MoveCommandToFeatureCenterAlongPlaneNormalVectorWithDistance(cmd, My.Settings.MoveDistance, curCSVFeature.ArmAssignment)
                        End If

                        ' Recalls the evaluation alignment before the evaluation stage below.
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        '#End Region

                End Select

                '#End Region

                Dim ID_Circle2_Projektion As String = String.Empty
                ' Assigned only in the DH branch. EH stores its rectangle ID in
                ' ID_Circle2_Projektion instead.
                Dim ID_Langloch2_Projektion As String = String.Empty
                ' Reserves the plane ID for nominal plane 1, and each standard branch writes its
                ' generic plane under this ID. The Case Else branch does not write that plane and
                ' replaces the value with the ID of nominal plane 2.
                Dim ID_Plane2 As String = GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)

                '#Region "Lochtyp 2 (CB)"

                '#Region "Runde Neminale passen zum CByl"

                Select Case curCSVFeature.EnumVWMP

                    ' Round-hole evaluation for CB and HB, steps 22 to 29. Nominal plane 1 is
                    ' placed through the hole centre and the hole points are projected into it. A
                    ' circle is fitted to them, and a line through its centre, perpendicular to
                    ' plane 1, is intersected with actual plane 1. Nominal plane 2 is placed
                    ' through that point, parallel to plane 1, and the circle projected onto plane
                    ' 2 is the result that gets dimensioned.
                    Case ProcessINSFile.ENUM_VWMP.CB,
                         ProcessINSFile.ENUM_VWMP.HB
                        'HB: Rundloch aber Achtung: Projektion auf ISTEbene 2 erfolgt Durchmesser automatisch eingeschrumpft

                        '#Region "Verfahren zu durchmesser Loch und parallel zu ISTEbene 1"

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 22: Erzeugung einer Sollebene im Lochmittelpunkt, normal zur Soll-Lochrichtung"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_22)

                        ' The line along the nominal hole direction is converted to local
                        ' coordinates at cmd and written as a plane named ID_Plane2. The command
                        ' returned by the write becomes the new cmd, so the next commands are
                        ' written after this plane.
                        cmd = curCSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.ToLocalCoordinates(cmd).WriteGenericPlane(cmd, ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                                             {"Schritt 23: Projektion der Istpunkte 6 bis 9 auf die Sollebene 1"},
                                                             curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_23)

                        ' Projects the hits at measuring depth, chosen by flip state, into nominal
                        ' plane 1.
                        curClsSchreibeSuchlauf.SchreibeProjection.PunkteInEbene(cmd,
                                                                                VWMes.GetFeatureHitsAtMeasureDepthFlipDependent.HitsList,
                                                                                ID_Plane2)

                        Schreibe_KommentarNoReport(cmd, {
                                            "Schritt 24: Erzeugung eines Kreises aus den Projektionspunkten 1 bis 4"},
                                            curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_24)

                        'Drucken Kreisausgleich
                        ID_Circle2_Projektion = Schreibe_ConstructedCircle_Festfit3D(cmd,
                                                   GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE),
                                                   curCSVFeature,
                                                   VWMes.GetProjectedFeatureHits)

                        Schreibe_KommentarNoReport(cmd,
                                                     {"Schritt 25: Erzeugung einer Linie durch den Kreismittelpunkt des Projektionskreises 1",
                                                      "und senkrecht zur Sollebene 1"},
                                                     curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_25)

                        ' The line runs through the centre of the fitted circle and is
                        ' perpendicular to nominal plane 1.
                        Dim ConstLine1 = curClsSchreibeSuchlauf.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, ID_Circle2_Projektion, ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                                   {"Schritt 26: Verschneidung der Linie 1 mit der Istebene 1"},
                                                   curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_26)

                        ' Intersects with m_IDMeasPlane, which holds the plane from
                        ' EbeneInRichtungEbene. Only the ID of the constructed point is kept.
                        Dim Schnittpkt1 = curClsSchreibeSuchlauf.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, ConstLine1.ID, m_IDMeasPlane, False).ID

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 27: Erzeugung einer Sollebene im Schnittpunkt 1, normal zur Soll-Lochrichtung"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_27)

                        Dim Plane2 = curClsSchreibeSuchlauf.SchreibeConstPlane.InElementParallelZuEbene(cmd, Schnittpkt1, ID_Plane2)

                        ' Moves back to the approach point computed before the hole-centre search.
                        point_FeatZentrum_trans.WriteMoveCommand(cmd)

                        Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 28: Aktivierung des Auswertekoordinatensystems"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_28)

                        ' Step 28 activates the evaluation alignment, so the projection onto plane
                        ' 2 and the dimension are written in that system.
                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd,
                                                 {"Schritt 29: Projektion des Projektionskreises 1 auf die Sollebene 2 und",
                                                  "Ausgabe Kreismittelpunkt sowie optional Durchmesser des Projektionskreises 2"},
                                                 curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_29)

                        ' Projects the fitted circle onto plane 2. The quality criterion for the
                        ' CSV feature is written right after this projection.
                        curClsSchreibeSuchlauf.SchreibeProjection.KreisInEbene(cmd,
                                                                                    ID_Circle2_Projektion, Plane2.ID, True)

                        ' Written with output type DIM_BOTH, as in every other branch of this
                        ' Select.
                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
                    '#End Region

                    Case ProcessINSFile.ENUM_VWMP.DH
                        'Lochtyp 6 Langlochmerkmal

                        '#Region "Verfahren auf Lochgrenze und parallel zu ISTEbene 1"

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 35: Erzeugung einer Sollebene im Lochmittelpunkt, normal zur Soll-Lochrichtung"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_35)

                        ' DH repeats the CB sequence as steps 35 to 42, but the projected points
                        ' are fitted to a round slot and the slot is projected onto plane 2.
                        cmd = curCSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.ToLocalCoordinates(cmd).WriteGenericPlane(cmd, ID_Plane2)


                        Schreibe_KommentarNoReport(cmd,
                                                {"Schritt 36: Projektion der Istpunkte 10, 11, 12 und 13, 14, 15 auf die Sollebene 1"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_36)

                        curClsSchreibeSuchlauf.SchreibeProjection.PunkteInEbene(cmd,
                                                                                VWMes.GetFeatureHitsAtMeasureDepthFlipDependent.HitsList,
                                                                                ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 37: Erzeugung eines Langloches aus den Projektionspunkten 1 bis 6"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_37)

                        ' The slot gets a new SLOT-type ID, and its ID is kept in
                        ' ID_Langloch2_Projektion for the line and for the final projection.
                        ID_Langloch2_Projektion = Schreibe_ConstructedRoundSlot_Festfit3D(cmd,
                                                   GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT),
                                                   curCSVFeature,
                                                   VWMes.GetProjectedFeatureHits())

                        Schreibe_KommentarNoReport(cmd,
                                                  {"Schritt 38: Erzeugung einer Linie durch den Mittelpunkt von Langloch 1 und senkrecht zur Sollebene 1"},
                                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_38)

                        Dim ConstLine2DHLangloch = curClsSchreibeSuchlauf.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, ID_Langloch2_Projektion, ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 39: Verschneidung der Istlinie 2 mit der Istebene 1"},
                                          curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_39)

                        ' As in the circle branches, the intersection is made with the plane from
                        ' EbeneInRichtungEbene, and only its ID is kept.
                        Dim Schnittpkt1 = curClsSchreibeSuchlauf.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, ConstLine2DHLangloch.ID, m_IDMeasPlane, False).ID

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 40: Erzeugung einer Sollebene im Schnittpunkt 1, normal zur Soll-Lochrichtung "},
                                        curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_40)

                        Dim Plane2 = curClsSchreibeSuchlauf.SchreibeConstPlane.InElementParallelZuEbene(cmd, Schnittpkt1, ID_Plane2)

                        ' Uses the approach point computed before the hole-centre search.
                        point_FeatZentrum_trans.WriteMoveCommand(cmd)

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 41: Aktivierung des Auswertekoordinatensystems"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_41)

                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd,
                                                  {"Schritt 42: Projektion von Langloch 1 auf die Sollebene 2 und",
                                                  "Ausgabe Langlochmittelpunkt, sowie optional Länge und Breite"},
                                                  curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_42)
                        ' Uses the slot projection in place of the circle projection used for
                        ' round holes.
                        curClsSchreibeSuchlauf.SchreibeProjection.LanglochInEbene(cmd,
                                                                                  ID_Langloch2_Projektion, Plane2.ID, True)

                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)

                    '#End Region

                    Case ProcessINSFile.ENUM_VWMP.EH
                        ' Lochtyp 10 Rechteckloch

                        '#Region "Verfahren auf Lochgrenze und parallel zu ISTEbene 1"

                        Schreibe_KommentarNoReport(cmd,
                                           {"Schritt 37: Erzeugung einer Sollebene im Lochmittelpunkt, normal zur Soll-Lochrichtung"},
                                           curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_37)

                        ' Plane 1 is written for both EH variants; the long/short split comes
                        ' after it.
                        cmd = curCSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.ToLocalCoordinates(cmd).WriteGenericPlane(cmd, ID_Plane2)

                        ' Long rectangle: the full projection sequence, steps 38 to 44, like DH
                        ' but with a square-slot fit. Its ID is kept in ID_Circle2_Projektion.
                        If curCSVFeature.IsLangesRechteckloch Then

                            Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 38: Projektion der Istpunkte 12 bis 17 auf die Sollebene 1"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_38)

                            curClsSchreibeSuchlauf.SchreibeProjection.PunkteInEbene(cmd,
                                                                                    VWMes.GetFeatureHitsAtMeasureDepthFlipDependent.HitsList,
                                                                                    ID_Plane2)

                            Schreibe_KommentarNoReport(cmd, {
                                            "Schritt 39: Erzeugung eines Rechteckloches aus den Projektionspunkten 1 bis 6"},
                                            curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_39)

                            ID_Circle2_Projektion = Schreibe_ConstructedSquareSlot_Festfit3D(cmd,
                                                       GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT),
                                                       curCSVFeature,
                                                       VWMes.GetProjectedFeatureHits)

                            Schreibe_KommentarNoReport(cmd,
                                                                    {"Schritt 40: Erzeugung einer Linie senkrecht zur Sollebene 1 und durch den Mittelpunkt von Rechteck 1"},
                                                                    curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_40)

                            Dim ConstLine1 = curClsSchreibeSuchlauf.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, ID_Circle2_Projektion, ID_Plane2)

                            Schreibe_KommentarNoReport(cmd,
                                                                  {"Schritt 41: Verschneidung der Istlinie 3 mit der Istebene 1"},
                                                                  curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_41)

                            ' Here the whole point result is kept, and its ID is read where plane
                            ' 2 is built.
                            Dim Schnittpkt1 = curClsSchreibeSuchlauf.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, ConstLine1.ID, m_IDMeasPlane, False)

                            Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 42: Erzeugung einer Sollebene im Schnittpunkt 1, normal zur Soll-Lochrichtung"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_42)

                            Dim Plane2 = curClsSchreibeSuchlauf.SchreibeConstPlane.InElementParallelZuEbene(cmd, Schnittpkt1.ID, ID_Plane2)

                            ' EH recomputes the approach point at this position instead of reusing
                            ' the value from before the hole-centre search.
                            point_FeatZentrum_trans = CType(VWMes.MP.Moves.GetCentralMoveToApproachFeatureFlipDependent(), Math.WAI.Point).ToLocalCoordinates(cmd)
                            point_FeatZentrum_trans.WriteMoveCommand(cmd)

                            Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 43: Aktivierung des Auswertekoordinatensystems"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_43)

                            Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                            Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 44: Projektion von Rechteck 1 auf die Sollebene 2 und",
                                               "Ausgabe Rechtecklochmittelpunkt, sowie optional Länge und Breite"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_44)

                            ' The rectangle is projected onto plane 2 with the slot projection
                            ' routine.
                            curClsSchreibeSuchlauf.SchreibeProjection.LanglochInEbene(cmd,
                                                                                  ID_Circle2_Projektion, Plane2.ID,
                                                                                      True)

                            Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)

                        Else

                            ' Short rectangle: no projection and no plane 2. The line starts at
                            ' the rectangle ID from the hole measurement, its intersection with
                            ' actual plane 1 is written, and the dimension follows after the
                            ' recall.
                            Schreibe_KommentarNoReport(cmd,
                                                                  {"Wenn die Definition kurzes Langloch zutrifft, dann weiter mit Schritt 40."},
                                                                  curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_40)

                            Schreibe_KommentarNoReport(cmd,
                                             {"Schritt 40: Erzeugung einer Linie senkrecht zur Sollebene 1 und durch den Symmetriepunkt 6"},
                                          curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_40)

                            ' ID_Rechteck1_Start is set only in the EH measurement branch, and
                            ' this line is reached only for EH, so it holds the ID returned by
                            ' that measurement.
                            Dim ConstLine1 = curClsSchreibeSuchlauf.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, ID_Rechteck1_Start, ID_Plane2)

                            Schreibe_KommentarNoReport(cmd,
                                          {"Schritt 41: Verschneidung der Istlinie 3 mit der Istebene 1"},
                                          curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_41)

                            ' Passes True as the last argument, unlike every other intersection in
                            ' this method, and its result is not kept.
                            curClsSchreibeSuchlauf.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, ConstLine1.ID, m_IDMeasPlane, True)

                            Schreibe_KommentarNoReport(cmd,
                                                                    {"Wenn die Definition kurzes Langloch zutrifft, dann weiter mit Schritt 43"},
                                                                    curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_42)

                            Schreibe_KommentarNoReport(cmd,
                                                  {"Schritt 43: Aktivierung des Auswertekoordinatensystems"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_43)

                            Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                            Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 44: Ausgabe Schnittpunkt 1 (Rechtecklochmittelpunkt)"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_44)


                            Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)

                        End If
                    '#End Region

                    Case ProcessINSFile.ENUM_VWMP.GB
                        'N-Eckloch ähnlich wie DGZ_General

                        '#Region "Verfahren auf N-Eckmitten und parallel zu ISTEbene 1"

                        Schreibe_KommentarNoReport(cmd,
                                               {"Schritt 22: Erzeugung einer Sollebene im Lochmittelpunkt, normal zur Soll-Lochrichtung"},
                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_22)

                        ' The N-sided hole repeats the CB steps 22 to 29. Its N projected points
                        ' are fitted to a circle.
                        cmd = curCSVFeature.MathAttibutesMTA.LineInSolllochRichtungCAD.ToLocalCoordinates(cmd).WriteGenericPlane(cmd, ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                            {"Schritt 23: Schritt 23: Projektion der Istpunkte 6 bis X auf die Sollebene 1"},
                                            curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_23)

                        curClsSchreibeSuchlauf.SchreibeProjection.PunkteInEbene(cmd,
                                                                                VWMes.GetFeatureHitsAtMeasureDepthFlipDependent.HitsList,
                                                                                ID_Plane2)

                        Schreibe_KommentarNoReport(cmd, {
                                          "Schritt 24: Erzeugung eines Kreises aus den Projektionspunkten 1 bis N"},
                                         curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_24)

                        'Drucken Kreisausgleich
                        ID_Circle2_Projektion = Schreibe_ConstructedCircle_Festfit3D(cmd,
                                                    GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE),
                                                    curCSVFeature,
                                                    VWMes.GetProjectedFeatureHits)

                        Schreibe_KommentarNoReport(cmd,
                                                                 {"Schritt 25: Erzeugung einer Linie durch den Kreismittelpunkt des Projektionskreises 1 und senkrecht zur Sollebene 1"},
                                                                 curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_25)


                        Dim ConstLine1 = curClsSchreibeSuchlauf.SchreibeConstGerade.InElementSenkrechtZuEbene(cmd, ID_Circle2_Projektion, ID_Plane2)

                        Schreibe_KommentarNoReport(cmd,
                                                               {"Schritt 26: Verschneidung der Linie 1 mit der Istebene 1"},
                                                               curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_26)

                        Dim Schnittpkt1 = curClsSchreibeSuchlauf.SchreibeConstPunkt.SchnittpunktLineMitEbene(cmd, ConstLine1.ID, m_IDMeasPlane, False).ID

                        Schreibe_KommentarNoReport(cmd,
                                              {"Schritt 27: Erzeugung einer Sollebene im Schnittpunkt 1, normal zur Soll-Lochrichtung"},
                                              curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_27)

                        Dim Plane2 = curClsSchreibeSuchlauf.SchreibeConstPlane.InElementParallelZuEbene(cmd, Schnittpkt1, ID_Plane2)

                        ' Uses the approach point computed before the hole-centre search, as CB
                        ' and DH do.
                        point_FeatZentrum_trans.WriteMoveCommand(cmd)

                        Schreibe_KommentarNoReport(cmd,
                                           {"Schritt 28: Aktivierung des Auswertekoordinatensystems"},
                                           curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_28)

                        Schreibe_RecallAlignment_RücksprungInsAKS_DMISLike(cmd, curCSVFeature)

                        Schreibe_KommentarNoReport(cmd,
                                                 {"Schritt 29: Projektion des Projektionskreises 1 auf die Sollebene 2 und",
                                                  "Ausgabe Kreismittelpunkt sowie optional Durchmesser des Projektionskreises 2"},
                                                 curCSVFeature, ProcessINSFile.ENUM_SCHRITT.Schritt_29)

                        curClsSchreibeSuchlauf.SchreibeProjection.KreisInEbene(cmd,
                                                                                    ID_Circle2_Projektion, Plane2.ID, True)

                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
                    '#End Region

                    Case Else

                        ' Other types project the hole points into the nominal plane, with the
                        ' given text as the report prefix. CircleHits is then used to define
                        ' nominal plane 2.
                        Dim CircleHits = Schreibe_ProjektionDerLochGruenPunkteInSollebene(
                                                    cmd, "$$ PUNKTPROJEKTION IN SOLLEBENE FUER",
                                                    curCSVFeature,
                                                    VWMes.FeatHits,
                                                    Nothing)

                        Dim StrategyName As String = curCSVFeature.MST.StrategyName

                        ' The projected hits are fitted as a round slot under a new SLOT ID,
                        ' whatever the hole shape.
                        ID_Circle2_Projektion = Schreibe_ConstructedRoundSlot_Festfit3D(cmd,
                                                                                        GetID.GetNextID(curCSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT),
                                                                                        curCSVFeature,
                                                                                        VWMes.GetProjectedFeatureHits)

                        ' ID_Plane2 now holds the ID returned for nominal plane 2, and the VWG_IH
                        ' projection below uses that ID.
                        ID_Plane2 = Schreibe_Sollebene2Festlegen(cmd, ID_Circle2_Projektion, CircleHits, curCSVFeature, Nothing)

                        Dim StrategyName1 As String = curCSVFeature.MST.StrategyName

                        ' Only the strategy named exactly "VWG_IH" adds a second projection of the
                        ' same hits onto plane 2, followed by a slot fit named after the CSV
                        ' feature itself. Any other strategy name goes straight to the quality
                        ' criterion.
                        If StrategyName1 = "VWG_IH" Then

                            'Schreibe auch die Projektionspunkte un Variante IH auf Ebene2
                            Dim CircleHits2 = Schreibe_ProjektionDerLochGruenPunkteInSollebene(
                                                    cmd, "$$ PUNKTPROJEKTION IN SOLLEBENE2 FUER",
                                                    curCSVFeature,
                                                    VWMes.FeatHits,
                                                     ID_Plane2)

                            Dim ID_Circle2_Projektion2 = Schreibe_ConstructedRoundSlot_Festfit3D(cmd,
                                                                                            curCSVFeature.CSVFeatureName,
                                                                                        curCSVFeature,
                                                                                        VWMes.GetProjectedFeatureHits)

                        End If

                        ' Written after the optional second fit, so for VWG_IH it follows the slot
                        ' named after the CSV feature.
                        Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, PCDLRN.ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)


                End Select

                '#End Region

                '#End Region

            Catch ex As Exception
                ' The exception ends the sequence at the failing stage. The Finally block still
                ' runs before the method returns.
                MessageBox.Show(ex.Message, sFunctionName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally

                'last done progress
                curCSVFeature.StatusBarInfoTwo.Visibility = Visibility.Hidden
                ' Runs on success and on failure. It hides the second bar's status and reports -1
                ' through the background worker with the status info as user state; when no worker
                ' is set, the report is skipped.
                curCSVFeature.AsyncBackgroundWorker?.ReportProgress(-1, curCSVFeature.StatusBarInfoTwo)

                ' Also hides the bar object itself and sends the same status info through the
                ' feature's progress reporter. When that reporter is Nothing, nothing is sent.
                curCSVFeature.StatusBarInfoTwo.ProgressbarTwo.Visibility = Visibility.Hidden
                curCSVFeature.Progress?.Report(curCSVFeature.StatusBarInfoTwo)

            End Try

        End Sub

    End Class


End Namespace
