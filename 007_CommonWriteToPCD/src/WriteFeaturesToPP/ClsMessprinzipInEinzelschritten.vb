#Region "Option Statements"
Option Explicit On
Option Strict On
Option Infer Off
#End Region

#Region "Imports"
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature

Imports IppDMSServiceLibraryNS
Imports PCDLRN
#End Region

Namespace WriteFeaturesToPP
''' <summary>
''' Writes one CSV feature into the part program step by step. One writer object per measuring
''' strategy group is created once and reused for every feature.
''' </summary>
Public Class ClsMessprinzipInEinzelschritten

    Private Const ConstClassName As String = "ClsMessprinzipInEinzelschritten"

    Private ReadOnly SchreibeVWGHellgruen As ClsSchreibeVWGHellgruen
    Private ReadOnly SchreibeVWGBlau As ClsSchreibeVWGBlau
    Private ReadOnly SchreibeVWGDunkelgruen As ClsSchreibeVWGDunkelgruen
    Private ReadOnly SchreibeStandardpart As ClsSchreibeStandardpart
    Private ReadOnly SchreibeVWG_ZZDmisLike As ClsSchreibeDmisLikeVWG

    Private ReadOnly Progress As IProgress(Of ClsStatusBarInfo)

    ''' <summary>
    ''' If one writer fails to construct, the error is only shown. That field and every field
    ''' assigned after it stay Nothing.
    ''' </summary>
    Sub New(_Progress As IProgress(Of ClsStatusBarInfo))
        Const Nach_CONSTRUCTOR As String = ClsMessprinzipInEinzelschritten.ConstClassName & " - " & "Sub New()"

        Try
            Progress = _Progress

            SchreibeVWGHellgruen = New ClsSchreibeVWGHellgruen(Progress)
            SchreibeVWGBlau = New ClsSchreibeVWGBlau(Progress)
            SchreibeVWGDunkelgruen = New ClsSchreibeVWGDunkelgruen(Progress)
            SchreibeStandardpart = New ClsSchreibeStandardpart
            SchreibeVWG_ZZDmisLike = New ClsSchreibeDmisLikeVWG

        Catch ex As Exception
            Dim ErrorMsg As String = ex.Message
            MessageBox.Show(ErrorMsg, Nach_CONSTRUCTOR, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one CSV feature after cmd and returns True only if the feature can be found in the
    ''' part program afterwards. cmd is ByRef and is moved to the last command written, so the
    ''' caller continues inserting from there. Every exception is caught, shown and turned into
    ''' False.
    ''' </summary>
    Public Function InEinzelschritten(ByRef cmd As Command,
                                      ByVal curCSVFeature As ClsCSVFeature,
                                      ByRef wCommandFeature As ClsCommandWrapper,
                                      ByVal AsyncBackgroundWorker As BackgroundWorker) As Boolean
        Const NACH As String = ClsMessprinzipInEinzelschritten.ConstClassName & " - " & "InEinzelschritten"

        Dim RC As Boolean = False

        Try
            Dim Parent As Commands = cmd.Parent
            ' All following commands are inserted directly after cmd. This must stay before the
            ' first avoidance move, or the move would land at the previous insertion point.
            Parent.InsertionPointAfter(cmd)

            ' The company decides below whether the strategy based writers are used or the generic
            ' auto feature path.
            Dim Firma As ENUM_COMPANIES = curCSVFeature.Parent.CSVSettings.Firma

            If curCSVFeature.IsFeatureSupported = False Then
                ' The feature is collected for the end report only when the list object exists.
                ' The throw then goes to the catch below, so nothing is written for it.
                m_CSVFeaturesToWrite?.allNotYetSupportedFeaturesAndOperations.Add(curCSVFeature)
                Throw New Exception(String.Concat("IsSupportedFeature = False", vbCrLf, vbCrLf, curCSVFeature.CSVFeatureName))
            End If

            ' ###########################################################################################################################################################
            ' - Bei bestimmten Messprinzipien (Punkt, Gerade, Kreis) die Vektoren "FLIPPEN" 
            '   Tritt das Problem auf, das die Punkte in der CSV-Datei doppelt vorkommen und der Vektor 180° verdreht 
            '   geschrieben ist. Die Software subtrahiert automatisch die Istlage von den Sollpunkten, dann würde in PP ein falscher Messwert eingetragen werden.
            '   Deshalb wird hier der Vektor "geflippt"           
            ' ###########################################################################################################################################################
            Dim bFLIPPEN As Boolean = False

            ' Only strategies whose enum value lies from 1 to 24 keep their vector. Every other
            ' value, including values outside any named member, is flipped.
            Select Case CInt(curCSVFeature.EnumVWMP)
                Case 1 To 24
                    ''' Diese Messprinzipien: Den Vektor nicht flippen

                Case Else
                    bFLIPPEN = True

            End Select

            If curCSVFeature.IsFeatureWrittenAsPCDAutoFeature Then
                ''' inehralb WriteFeatureForFirma.. For fx:: curCSVFeature.Process_INSFile() all vectors that were marked with IsMarkedForFlip have already been flipped
                ''' Here we have to take to opposite action and undo the flip
                ''' Because we are not using these coords in the generation of this R-point feature
                bFLIPPEN = True
            End If

            If bFLIPPEN AndAlso curCSVFeature.IsMarkedForFlipVector Then
                curCSVFeature.I = CStr(-CDbl(curCSVFeature.IUnflipped))
                curCSVFeature.J = CStr(-CDbl(curCSVFeature.JUnflipped))
                curCSVFeature.K = CStr(-CDbl(curCSVFeature.KUnflipped))
            End If

            ' Called after the vector flip and before any command is written, so it works on the
            ' final vector.
            Schreibe_DMISLikeToPP.Initialize_GlobalObjects(curCSVFeature, cmd)

            ' ###########################################################################################################################################################
            ' - Freihalteweg an Anfang des Features einfügen (Normalerweise Freihalteweg DAVOR fahren, nur bei VWG-Features dahinter). 
            '   Es macht keinen Unterschied ob der Freihalteweg davor oder dahinter gefahren wird. Die Koordinaten im Programmcode sind identisch.
            ' - Damit der Freihalteweg VOR dem Feature in der PP-Datei platziert wird - VOR dem Feature einfügen.
            ' ###########################################################################################################################################################
            ClsWriteFeaturesToPP.Write_AvoidanceMove(cmd, curCSVFeature, ENUM_AUTOMOVE.CABEFORE)

            Dim CSV As oCSVSettings = curCSVFeature.Parent.CSVSettings
            ' The local copy is changed by the group setting and by RPS features; the settings
            ' object itself is not modified.
            Dim bCreateDimensions As Boolean = CSV.CreateDimensions

            ' ###########################################################################################################################################################
            ' - UserInterface fügt Abfrage ein (CheckBox "Create Dimensions" uncheckable) und blenden dann nur die "Master"-Dimensionsnamen aus. (keine Vorschau in CSV2PCD Fenster)
            ' - Wird CheckBox "Create Diemnsions" nicht abgefragt, dann kann die "Master"-Dimension am Ende nicht eingeblendet werden.
            ' ###########################################################################################################################################################
            Dim bWriteGroups As Boolean = False
            ' Writing groups always turns dimensions on, even when CreateDimensions is off in the
            ' settings.
            If CSV.IsWriteGroups = True Then
                bCreateDimensions = True
                bWriteGroups = True
            End If

            ' IPP-DMS features are written from the database object. The CSV based branch below
            ' only runs when there is none.
            If curCSVFeature.IppDmsFeature Is Nothing = False Then
                ' ###########################################################################################################################################################
                ' - UserInterface fügt Abfrage ein (CheckBox "Create Dimensions" uncheckable) und blenden dann nur die "Master"-Dimensionsnamen aus. (keine Vorschau in CSV2PCD Fenster)
                ' - Wird CheckBox "Create Diemnsions" nicht abgefragt, dann kann die "Master"-Dimension am Ende nicht eingeblendet werden.
                ' ###########################################################################################################################################################
                If CSV.IsWriteGroups = True Then
                    bCreateDimensions = True
                    bWriteGroups = True
                End If

                ''' It is a IPP-DMS Feature (IPELine, IPECircle, ... but not a IPE_PointSimpel or IPE_AlignmentPointSimpel
                Dim cLocal As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)

                ''' Do not write feature if already present in PP
                If curCSVFeature.IsInReplaceByFeatureMode = False AndAlso
                    VerifyIf.IsFeaturePresentInActivePP(CSV.Firma, Parent, curCSVFeature.CSVFeatureName, Nothing) Then
                    ' The feature is already in the part program and not being replaced. Label,
                    ' comment and feature are skipped, and only dimensions are written.
                    ' wCommandFeature is left as the caller passed it in this case.
                    GoTo NextStepCreateDimensions
                ElseIf curCSVFeature.IsInReplaceByFeatureMode = False AndAlso
                    CSV.IsWriteGroups = False Then
                    ' In replace mode, and when groups are written, the cursor is not
                    ' repositioned, and the feature follows cmd directly.
                    cmd = PositionCursor.BasedOnSettings(Parent, CSV, PositionCursor.ENUM_FOR.FEATURE)
                End If

                ''' Feature Labelcommand schreiben
                cmd = cLocal.Schreibe_FeatureLabel(cmd)
                ''' FeatureComment schreiben
                cmd = cLocal.Schreibe_FeatureComment(cmd)

                ' Calculated elements are built from already written operands. The other branches
                ' write the element directly.
                If curCSVFeature.IppDmsFeature.IPESingle.CalculatedElement = True Then
                    Dim LocalAccObjectNames As New List(Of String)
                    Dim Local_List_IPPDMSFeaturesDictionary As Dictionary(Of String, String) = curCSVFeature.Parent.IPPDMSFeaturesDictionary
                    ' Operand names are looked up by the super uuid of their first geometric
                    ' reference. Unknown uuids and empty names are dropped silently, so
                    ' LocalAccObjectNames can hold fewer names than there are operands.
                    Dim Operands As IppDmsNS.Operand() = CType(curCSVFeature.IppDmsFeature.IPESingle.Calculation_NominalElement.FirstOrDefault, IppDmsNS.Calculation).Operand
                    If Operands Is Nothing = False Then
                        For Each curOp As IppDmsNS.Operand In Operands
                            ''' Get the superuuid of the ele_Master part
                            Dim superuuid As String = CType(curOp.IPE_Geometric_ref.First, IppDmsNS.SuperID).uuid
                            Dim ObjectName As String = String.Empty
                            If Local_List_IPPDMSFeaturesDictionary.TryGetValue(superuuid, ObjectName) Then
                                If String.IsNullOrEmpty(ObjectName) = False Then
                                    LocalAccObjectNames.Add(ObjectName)
                                End If
                            End If
                        Next
                    End If

                    ' The operation is upper-cased so the match below ignores case; "ipp_symmetry"
                    ' selects the IPP_SYMMETRY branch.
                    Dim Operation As String = CType(curCSVFeature.IppDmsFeature.IPESingle.Calculation_NominalElement.FirstOrDefault, IppDmsNS.Calculation).Operation.ToUpper

                    Select Case Operation
                        Case "MDM_FORMLINK"
                            cmd = curCSVFeature.Schreibe.Feature.ConstFeature(cmd,
                                                                              OBTYPE.PTYP_FORMLINK,
                                                                              LocalAccObjectNames,
                                                                              curCSVFeature.ID)
                        Case "IPP_SYMMETRY"
                            cmd = curCSVFeature.Schreibe.Feature.ConstFeature(cmd,
                                                                              OBTYPE.PTYP_SYMMETRY,
                                                                              LocalAccObjectNames,
                                                                              curCSVFeature.ID)
                        ' These operations are written as auto features, since the database holds
                        ' no alignment reference for them.
                        Case "IPP_LIESON", "IPP_BEAM"
                            ' #########################################################################################################
                            ' The IppDMS-Database that is exported by Catia does not contain the "alignment reference" (fore x-direction) 
                            ' for this feature.
                            ' #########################################################################################################
                            cmd = cLocal.Schreibe_AutoFeature(cmd)

                        ' The line is constructed from the operand features named in
                        ' LocalAccObjectNames.
                        Case "IPP_CONSTRUCT_IPE_LINE"
                            ' #########################################################################################################
                            ' 3 DMS-Beads are giving you a direction.
                            ' #########################################################################################################
                            cmd = curCSVFeature.Schreibe.Feature.ConstFeature(cmd,
                                                                              OBTYPE.PTYP_LINCO,
                                                                              LocalAccObjectNames,
                                                                              curCSVFeature.ID)
                        Case Else

                            ' An unknown operation ends in the catch below, and the feature is
                            ' reported as not written.
                            Throw New Exception("This operation type is not yet supported: " & Operation)
                    End Select
                Else
                    Dim cIPELine As IppDmsNS.IPE_Line = curCSVFeature.IppDmsFeature.IPELine
                    If cIPELine Is Nothing = False Then
                        ' #########################################################################################################
                        ' We cannot determine the statrpoint of the vector and therefore the lenght of the vector
                        ' The IppDMS-Database that is exported by Catia does not contain this value.            
                        ' #########################################################################################################
                        Dim cLine As New Common.Math.WAI.Line(New Point(cIPELine.Origin.x,
                                                                        cIPELine.Origin.y,
                                                                        cIPELine.Origin.z),
                                                              New Vektor3(cIPELine.MainAxis.x,
                                                                          cIPELine.MainAxis.y,
                                                                          cIPELine.MainAxis.z)) With {.Length = 100.0}

                        cmd = cLine.WriteGenericLine(cmd, cIPELine.name)

                    Else
                        ' #########################################################################################################
                        ' The IppDMS-Database that is exported by Catia does not contain the "alignment reference" (fore x-direction) 
                        ' for this feature.
                        ' It also does not contain the "Localsystem" for any formfeature (IPECone, IPECircle, IPESphere, ....)
                        ' #########################################################################################################
                        cmd = cLocal.Schreibe_AutoFeature(cmd)

                    End If
                End If

                ''' Write the information for the new command that will be written into PP file
                ''' Required for COMMAND LOOPBACK in PositionCursor.BasedOnSettings()
                wCommandFeature = New ClsCommandWrapper(cmd,
                                                        Parent,
                                                        Parent.IndexOf(cmd),
                                                        New ClsUID(cmd))

' Reached both after writing a new feature and when the feature was already present. Dimensions
' are therefore written in either case.
NextStepCreateDimensions:
                If bCreateDimensions Then
                    ' With groups, the dimension follows the feature at the current insertion
                    ' point instead of the position chosen by the settings.
                    If bWriteGroups = False Then
                        cmd = PositionCursor.BasedOnSettings(Parent, CSV, PositionCursor.ENUM_FOR.DIMENSION)
                    End If

                    ' ###########################################################################################################################################################
                    ' - Eine "Tracefiled"-Unterbefehl schreiben. Für den FangweglernMode immer hinzufügen!!! Aber woher bekommen wir richtige Messwerte?
                    '   Weitere Beschreibung: siehe im Modul curCSVFeature.Schreibe.Feature.Tracefiled(cmd, curEnumFeatureType, "")
                    ' - "Tracefiled"-Unterbefehler werden für jeden dieser Befehle geschrieben:
                    '   AXISMOVE(), AXISROT(), PKTAPP(), VECTPNT(), CIRCLE(), CONE(), CYLNDR(), PLANE(), POINT(), SPHERE(), SPLINE()
                    '
                    ' ###########################################################################################################################################################
                    ''' Kommentar zum Feature schreiben
                    cmd = cLocal.Schreibe_Tracefield(cmd)

                    ''' Kommenar zur Dimension schreiben
                    cmd = cLocal.Schreibe_DimensionComment(cmd)

                    ''' Dimension zum Feature schreiben
                    cmd = cLocal.Schreibe_DimensionIppDMS(cmd)

                End If

            End If

            ' Not an IPP-DMS feature: the strategy is taken from the CSV data instead.
            If curCSVFeature.IppDmsFeature Is Nothing Then

                ' ###########################################################################################################################################################
                ' - Hole das Messprinzip (= MeasureStrategy) aus Standard- oder Referenzteil. (Nur für VW-Standardteil notwendig.)
                ' - Ersetze das StandardMessprinzip, wenn "InitialStrategy" aus dem Referenzteil einen anderen Wert enthält als das StandardMessprinzip. 
                ' ###########################################################################################################################################################
                If Firma = ENUM_COMPANIES.Teltara OrElse
                   Firma = ENUM_COMPANIES.Seat OrElse
                   Firma = ENUM_COMPANIES.Valvivia Then

                    ' The original strategy name from the CSV, before any substitution from the
                    ' standard part.
                    Dim MessprinzipFU As String = curCSVFeature.GetOriginalMessStrategyName

                    ' #######################################################################################################################################################
                    ' - Bei den Messprinzipien VW_II, VWG_DI, VWG_CD, VWG_HD, VWG_GD, .. kann man nur einen Einzelpunkt messen, es handelt eich um eine 3PP-Ebene, etc.
                    ' #######################################################################################################################################################
                    Select Case MessprinzipFU
                        Case "VWG_CA", "VWG_DG", "VWG_EG", "VWG_HA", "VWG_IG",
                             "VWG_CB", "VWG_DH", "VWG_EH", "VWG_HB", "VWG_IH",
                             "VWG_CD", "VWG_DI", "VWG_EI", "VWG_HD", "VWG_II",
                             "VWG_LA", "VWG_LB", "VWG_LC", "VWG_LD", "VWG_LE", "VWG_LF", "VWG_LG",
                             "VWG_CO",
                             "VWG_CK", "VWG_DK", "VWG_EK", "VWG_GK", "VWG_HK", "VWG_IK"
                            ' The substitute name from the standard part replaces MessprinzipFU
                            ' before the laser and strategy Select blocks. Those blocks therefore
                            ' match the substituted name, not the name read from the CSV.
                            ' MST.StrategyName is updated as well, so the writers called below see
                            ' the same strategy.
                            MessprinzipFU = curCSVFeature.Get_MessStrategyFromStandardPart
                            curCSVFeature.MST.StrategyName = MessprinzipFU
                    End Select

                    ' ###########################################################################################################################################################
                    ' - Laser-Punkte holen
                    ' ###########################################################################################################################################################
                    If VerifyIf.IsLaserProbeActive(cmd) Then
                        Select Case MessprinzipFU
                            Case "VWG_AA", "VWG_AC"
                                Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(curCSVFeature,
                                                                                                   cmd,
                                                                                                   CDbl(curCSVFeature.X), CDbl(curCSVFeature.Y), CDbl(curCSVFeature.Z),
                                                                                                   CDbl(curCSVFeature.I), CDbl(curCSVFeature.J), CDbl(curCSVFeature.K),
                                                                                                   "<Current Alignment>",
                                                                                                   Nothing)
                                ' The ID is set to the CSV feature name before the quality
                                ' criterion is written. The criterion and the final presence check
                                ' both find the feature by this name.
                                cmd.ID = curCSVFeature.CSVFeatureName
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_CA", "VWG_HA"
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_PLN3PT, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_DG", "VWG_IG"
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_SPHERE, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_EG"
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_SPLINE, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_GA"
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_TORUS, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_LD"
                                ' Standard part variables are written ahead of the feature only
                                ' when a Normteil is attached; otherwise only the feature is
                                ' written.
                                If curCSVFeature.Normteil Is Nothing = False Then Schreibe_DMISLikeToPP.Schreibe_Variable_VWGStandardPart(cmd, curCSVFeature)
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_CYLINDER, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_LC"
                                If curCSVFeature.Normteil Is Nothing = False Then Schreibe_DMISLikeToPP.Schreibe_Variable_VWGStandardPart(cmd, curCSVFeature)
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_LINE3P, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_LE"
                                If curCSVFeature.Normteil Is Nothing = False Then Schreibe_DMISLikeToPP.Schreibe_Variable_VWGStandardPart(cmd, curCSVFeature)
                                ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(curCSVFeature, OBTYPE.PTYP_PLN3PT, cmd)
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_ZZ"
                                SchreibeVWG_ZZDmisLike.SchreibeZZ(cmd, curCSVFeature)

                            Case Else
                                ' Unsupported laser strategies only show a message and write
                                ' nothing. The final presence check then reports the feature a
                                ' second time.
                                MessageBox.Show("Feature was not written: " & curCSVFeature.CSVFeatureName & vbCrLf & vbCrLf & "Laser feature extraction is not supported for Messprinzip: " & MessprinzipFU, "Module_MessprinzipInEinzelschritten - InEinzelschritten()", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        End Select

                    ElseIf curCSVFeature.IsFeatureWrittenAsPCDAutoFeature Then
                        ''' The entire content arrives as PCDAutoFeature
                        Dim cLocal As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)
                        ' The quality criterion is written after the auto feature, so it follows
                        ' the feature in the part program.
                        cmd = cLocal.Schreibe_AutoFeature(cmd)
                        Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                    Else

                        ' ###########################################################################################################################################################
                        ' - Abhängig vom Messprinzip das ergonimische Ziehen des richtigen PP-Features einleiten. Messinfo vom Messprinzip holen und je nach Firma anders scheiben.
                        ' - Normteil-Variablen in der Datei gesetzt
                        ' ###########################################################################################################################################################
                        Select Case MessprinzipFU
                            ' A False result from the Blau or Hellgruen writer returns at once.
                            ' That skips the avoidance move after the feature, the reset of I, J,
                            ' K and the final presence check. The Dunkelgruen and standard part
                            ' writers return nothing here, so their outcome is only judged by the
                            ' presence check at the end.
                            Case "VWG_CK", "VWG_CD", "VWG_DI", "VWG_DK", "VWG_GD", "VWG_GK", "VWG_II",
                                 "VWG_HD", "VWG_HK", "VWG_EI", "VWG_EK", "VWG_IK"
                                ' ############################################################################################################################
                                ' - Projektziel: 	Schreiben des Punktes $
                                ' ############################################################################################################################
                                If SchreibeVWGBlau.Schreibe_VWG_Blau(cmd, curCSVFeature, AsyncBackgroundWorker) = True Then
                                    ' OK, kein Fehler
                                Else
                                    Return False ' Fehler, gehe zum nächsten Feature
                                End If

                            ' The result of this writer is not checked here; the presence check at
                            ' the end decides RC.
                            Case "VWG_CB", "VWG_DH", "VWG_GB", "VWG_IH", "VWG_HB", "VWG_EH"
                                ' ############################################################################################################################
                                ' - Projektziel: 	Schreiben des Punktes #
                                ' ############################################################################################################################
                                SchreibeVWGDunkelgruen.Schreibe_VWG_Dunkelgruen(cmd, curCSVFeature, AsyncBackgroundWorker)

                            Case "VWG_DG", "VWG_EG", "VWG_CA", "VWG_GA", "VWG_HA", "VWG_IG", "VWG_LE"
                                ' ############################################################################################################################
                                ' - Projektziel: 	Schreiben der Messpunkte oder der Flächen D, G, H, I und VWG_EG
                                ' ############################################################################################################################
                                If SchreibeVWGHellgruen.Schreibe_VWG_Hellgruen(cmd, curCSVFeature, AsyncBackgroundWorker) = True Then
                                    ' OK, kein Fehler
                                Else
                                    Return False ' Fehler, gehe zum nächsten Feature
                                End If

                            ' Standard part strategies are written without a check of the result.
                            Case "VWG_LA", "VWG_LB", "VWG_LC", "VWG_LD", "VWG_LF", "VWG_LG"
                                ' ############################################################################################################################
                                ' - Projektziel: 	Schreiben der Normteile
                                ' ############################################################################################################################
                                SchreibeStandardpart.Schreibe_VWG_Standardpart(cmd, curCSVFeature)

                            ' Same writing as for a laser probe, but reached only when no laser
                            ' probe is active.
                            Case "VWG_AA", "VWG_AC"
                                Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(curCSVFeature,
                                                                                                   cmd,
                                                                                                   CDbl(curCSVFeature.X), CDbl(curCSVFeature.Y), CDbl(curCSVFeature.Z),
                                                                                                   CDbl(curCSVFeature.I), CDbl(curCSVFeature.J), CDbl(curCSVFeature.K),
                                                                                                   "<Current Alignment>",
                                                                                                   Nothing)
                                cmd.ID = curCSVFeature.CSVFeatureName
                                Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)

                            Case "VWG_ZZ"
                                SchreibeVWG_ZZDmisLike.SchreibeZZ(cmd, curCSVFeature)

                            Case "VWG_CO" ' ACHTUNG: Dieses Feature sollte nur Kreis oder Zylinder innen messen (VWG_00) oder Kreis oder Zylinder außen (VWG_02)! Wird dann nicht verwendet!

                                Dim LocalMitIPPObject As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)

                                ''' Rückwärtskompatibel, nur ausführen, wenn es nicht in der PP-Datei ist
                                If curCSVFeature.IsInReplaceByFeatureMode OrElse
                                    VerifyIf.IsFeaturePresentInPP(Parent, curCSVFeature) = False Then
                                    cmd = LocalMitIPPObject.Schreibe_AutoFeature(cmd)
                                    cmd.ID = curCSVFeature.CSVFeatureName
                                    Schreibe_DMISLikeToPP.Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, curCSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.PCD_BOTH, Nothing)
                                End If

                            Case "VWG_HM"
                                ' ############################################################################################################################
                                ' - Projektziel:   Send the features to the PP-File
                                ' ############################################################################################################################
                                ClsSharedSchreibeFeature.Schreibe_VWG_Hutmutter(cmd, curCSVFeature)

                        End Select
                    End If

                Else
                    If curCSVFeature.AlnAxis Is Nothing = False Then
                        ' Dimensions are switched off for a calculated THREEPLANE feature. This
                        ' only affects the dimension block below, not the feature itself.
                        If curCSVFeature.AlnAxis.IsRPSFeature Then
                            ' ###########################################################################################################################################################
                            ' - Deactivate Dimensions for a calculated THREEPLANE feature - is not supported by IppMST
                            ' ###########################################################################################################################################################
                            bCreateDimensions = False
                        End If
                    End If

                    ' ###########################################################################################################################################################
                    ' - Für alle anderen Features diese leere "ElseCase"-Routine bestehen lassen und hier einfügen. Aktuell sollen keine Änderungungen gemacht werden.
                    ' - Hier werden nur die Information zusammengetragen und die Parameter festgelegt. NICHT AUFRUFEN und eigene Sub-Funktion aufrufen.
                    ' ###########################################################################################################################################################
                    ''' Kommentar zum Feature schreiben
                    Dim LocalInEinzelschritten As New ClsWritePCDCommandsFromCSVFeature(curCSVFeature, AsyncBackgroundWorker)
                    ' Label, comment and feature are written only when replacing or when the
                    ' feature is missing from the part program. Dimensions below still depend only
                    ' on bCreateDimensions and TG.
                    If curCSVFeature.IsInReplaceByFeatureMode OrElse
                        VerifyIf.IsFeaturePresentInPP(Parent, curCSVFeature) = False Then
                        If curCSVFeature.IsInReplaceByFeatureMode = False AndAlso
                            CSV.IsWriteGroups = False Then
                            ' The cursor moves only when not replacing and not writing groups, as
                            ' in the IPP-DMS branch.
                            cmd = PositionCursor.BasedOnSettings(Parent, CSV, PositionCursor.ENUM_FOR.FEATURE)
                        End If
                        ' Feature Overview Command
                        cmd = LocalInEinzelschritten.Schreibe_FeatureLabel(cmd)
                        cmd = LocalInEinzelschritten.Schreibe_FeatureComment(cmd)
                        cmd = LocalInEinzelschritten.Schreibe_AutoFeature(cmd)
                    End If

                    ' No TG means no dimension can be written, regardless of the settings.
                    If bCreateDimensions = True AndAlso curCSVFeature.TG Is Nothing = False Then
                        ' With groups, the dimension stays at the insertion point after the
                        ' feature.
                        If bWriteGroups = False Then
                            cmd = PositionCursor.BasedOnSettings(Parent, CSV, PositionCursor.ENUM_FOR.DIMENSION)
                        End If

                        ' ###########################################################################################################################################################
                        ' - Eine "Tracefiled"-Unterbefehl schreiben. Für den FangweglernMode immer hinzufügen!!! Aber woher bekommen wir richtige Messwerte?
                        '   Weitere Beschreibung: siehe im Modul curCSVFeature.Schreibe.Feature.Tracefiled(cmd, curEnumFeatureType, "")
                        ' - "Tracefiled"-Unterbefehler werden für jeden dieser Befehle geschrieben:
                        '   AXISMOVE(), AXISROT(), PKTAPP(), VECTPNT(), CIRCLE(), CONE(), CYLNDR(), PLANE(), POINT(), SPHERE(), SPLINE()
                        ' ###########################################################################################################################################################
                        ''' Kommentar zum Feature schreiben
                        cmd = LocalInEinzelschritten.Schreibe_Tracefield(cmd)

                        ''' Kommenar zur Dimension schreiben
                        cmd = LocalInEinzelschritten.Schreibe_DimensionComment(cmd)

                        ''' Dimension zum Feature schreiben
                        cmd = LocalInEinzelschritten.Schreibe_Dimension(cmd)

                    End If

                End If
            End If

            ' This pairs with the CABEFORE move at the start. It is written after the last command
            ' of the feature or its dimensions.
            ClsWriteFeaturesToPP.Write_AvoidanceMove(cmd, curCSVFeature, ENUM_AUTOMOVE.CAAFTER)

            ' I, J and K are reset from the unflipped values whether or not they were flipped
            ' above, so the CSV feature leaves this method with its original vector strings. The
            ' early Return False paths and the catch block skip this reset.
            If curCSVFeature.IsMarkedForFlipVector Then
                curCSVFeature.I = curCSVFeature.IUnflipped
                curCSVFeature.J = curCSVFeature.JUnflipped
                curCSVFeature.K = curCSVFeature.KUnflipped
            End If

            ' RC comes only from whether a command named after the CSV feature now exists in the
            ' part program. A writer that reports success without producing it still gives False,
            ' and a feature that was already present gives True.
            If VerifyIf.IsFeaturePresentInPP(Parent, curCSVFeature) Then
                RC = True
            Else
                MessageBox.Show("Feature was not written: " & curCSVFeature.CSVFeatureName, NACH, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ' Any failure shows the message with the feature name and returns False. Commands
            ' already inserted before the error stay in the part program.
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & curCSVFeature.CSVFeatureName, NACH, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return RC

    End Function

End Class
End Namespace
