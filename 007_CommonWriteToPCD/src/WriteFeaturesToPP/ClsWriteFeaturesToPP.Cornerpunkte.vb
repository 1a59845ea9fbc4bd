' Generates PCDLRN commands for corner points and for a tolerance check loop. Each new command is
' inserted right after the current command held in the shared cmd field of the collection cmds,
' and then becomes cmd itself, so the order of calls fixes the order in the measurement program.
' The two public corner writers take three or two measured features and write them through
' SchreibeAutoElementKoordinatenUndVektor, cross-referenced in fields 524 to 526, each followed by
' comment lines and quality criteria. They then build PLANE_ commands, a LINE_ command joining two
' of them, and finally the corner point that names LINE_ and PLANE_ of the corner. Every method
' catches its exceptions and passes them to GenericExeptionMessage with its own name, so a failure
' ends that method but not its caller.
Option Strict Off
Option Explicit On

Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile

Namespace WriteFeaturesToPP
Partial Public Class ClsWriteFeaturesToPP
    ''' <summary>
    ''' Plan settings whose ZweiarmProgrammJaNein flag is forwarded to every element, comment and
    ''' quality-criterion writer here and also decides the arm for the corner comment block; this
    ''' file only reads it and never assigns it.
    ''' </summary>
    Dim myVALVIVIAPlanProperties As AudiplanProperties

#Region "Corners"

    ''' <summary>
    ''' Schreiben der vier Cornerpunkt Elementen
    ''' </summary>
    ''' <param name="RMeasFeatures"></param>
    ''' <param name="Cornerpunkt"></param>
    ''' <remarks></remarks>
    Public Sub SchreibenDerVierCornerpunktElemente(ByVal RMeasFeatures As PMPFeatures, ByVal Cornerpunkt As PMPFeature)
        ' Works only when exactly three features are passed: item 0 and item 2 are written once
        ' each, item 1 is written twice (as a VAP_ copy and as itself), and the vectors of items 1
        ' and 2 define the corner. With any other count only the comment block written before the
        ' check appears.
        Try
            Dim i As Integer = 0
            ' Receives item 1's position, vector, ID and PCDFeaturetyp only; its other properties
            ' keep whatever New gives them.
            Dim VapFeature As New PMPFeature

            'Kommentarzeile einfügen
            SchreibeKommentarZeilenCornerpunkt(RMeasFeatures.Item(0))

            '**** corner ****
            If RMeasFeatures.Count = 3 Then
                i += 1

                '**** Elemente einfügen ****
                '**** VAP-Element einfügen ****
                SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(0), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                '**** Eckpunkt einfügen ****
                VapFeature.XVal = RMeasFeatures.Item(1).XVal
                VapFeature.YVal = RMeasFeatures.Item(1).YVal
                VapFeature.ZVal = RMeasFeatures.Item(1).ZVal

                VapFeature.XVec = RMeasFeatures.Item(1).XVec
                VapFeature.YVec = RMeasFeatures.Item(1).YVec
                VapFeature.ZVec = RMeasFeatures.Item(1).ZVec

                ' The VAP_ prefix keeps the copy's name distinct from item 1, so both commands can
                ' exist and be referenced by name; for example, an item 1 ID of K1 gives VAP_K1.
                VapFeature.ID = "VAP_" & RMeasFeatures.Item(1).ID
                VapFeature.PCDFeaturetyp = RMeasFeatures.Item(1).PCDFeaturetyp

                '*** VAP-Element einfügen ***  
                SchreibeAutoElementKoordinatenUndVektor(VapFeature, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                'Den Bezug zu VAP Feature einfügen in dem ersten Corner-Element 
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' All three fields get the same ID every time this pattern appears. The target is
                ' whichever command cmd refers to after the write just before.
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                '**** Element: Ebene über dritten Punkt einfügen Corner2 ****
                SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(2), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                'Den Bezug zu VAP Feature einfügen im zweitn Corner-Element
                cmd.PutText(VapFeature.ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' Runs after item 2 is written, so the VAP_ copy of item 1 is referenced from the
                ' command current at that point.
                cmd.PutText(VapFeature.ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(VapFeature.ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                ' The texts are redrawn before the comment lines and quality criteria for item 2
                ' are inserted behind this command.
                cmd.ReDraw()
                SchreibeKommentareZeile(RMeasFeatures.Item(2), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '*** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(2), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)

                '**** Plane_1 und Plane_2 ****
                SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                'Den Bezug zum Plane_1 einfügen im zweiten Punktelemten
                cmd.PutText(RMeasFeatures.Item(2).ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' Item 1 is written here a second time, now as itself after its VAP_ copy, and is
                ' linked to item 2 by ID.
                cmd.PutText(RMeasFeatures.Item(2).ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(RMeasFeatures.Item(2).ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                cmd.ReDraw()
                SchreibeKommentareZeile(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '*** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)


                '**** Cornerpunkt ****
                'Ebene mit Normalvektor in Cornerpunkt
                Dim v1 As New Vektor3, v2 As New Vektor3, v3 As New Vektor3

                ' The corner's direction is derived only from the vectors of items 1 and 2, the
                ' same two features whose planes form the line below.
                v1.I = RMeasFeatures.Item(1).XVec
                v1.J = RMeasFeatures.Item(1).YVec
                v1.K = RMeasFeatures.Item(1).ZVec

                v2.I = RMeasFeatures.Item(2).XVec
                v2.J = RMeasFeatures.Item(2).YVec
                v2.K = RMeasFeatures.Item(2).ZVec

                ' A cross product of two plane normals is perpendicular to both; for example,
                ' normals (1,0,0) and (0,1,0) give (0,0,1).
                v3 = Structures.Vektor3.Cross(v1, v2)

                ' Only the corner's vector is replaced. Its position stays as the caller passed it
                ' and is written later as the point coordinates.
                Cornerpunkt.XVec = v3.I
                Cornerpunkt.YVec = v3.J
                Cornerpunkt.ZVec = v3.K


                ' PLANE_ commands for items 1 and 2 are inserted first because the LINE_ command
                ' below refers to them by name.
                SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(1))
                SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(2))
                ' Insert after cmd, then make the new command cmd: this yields the order plane,
                ' plane, line, corner plane, corner point.
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(546, PCDLRN.OBTYPE), True)
                cmd.Marked = True
                ' LINE_ plus the corner ID is the exact name the corner point puts into its field
                ' 3 later.
                cmd.ID = "LINE_" & Cornerpunkt.ID
                'Verweise auf Schnittelemente
                cmd.PutText("PLANE_" & RMeasFeatures.Item(1).ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1) 'Spalte 3
                ' Field 3 index 1 holds item 1's plane and index 2 holds item 2's plane.
                cmd.PutText("PLANE_" & RMeasFeatures.Item(2).ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2) 'Spalte 3

                ' Toggles 39, 50 and 794 are set to 1 here, and the corner point below repeats
                ' these same three settings.
                cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39
                cmd.SetToggleString(1, CType(50, PCDLRN.ENUM_FIELD_TYPES), 0) '50 
                cmd.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) '794 
                cmd.ReDraw()

                ' The corner's own PLANE_ takes the cross-product vector assigned above, so that
                ' assignment has to come before this call.
                SchreibeAbhängigeEbeneImElement(Cornerpunkt)

                '******************************************************************************************************************
                'Befehl : Punkt aufnehmen
                '******************************************************************************************************************
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(515, PCDLRN.OBTYPE), True)
                cmd.Marked = True

                ' The point keeps the bare corner ID, while its line and plane carry the LINE_ and
                ' PLANE_ prefixes, so the three names never collide.
                cmd.ID = Cornerpunkt.ID
                cmd.SetToggleString(1, CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
                With cmd.FeatureCommand
                    ' Vector and point both go into data set 100. The position comes from the
                    ' caller and the vector from the cross product.
                    .PutVector(CType(1, PCDLRN.FVECTOR_TYPES), CType(100, PCDLRN.FDATA_DATASET), Cornerpunkt.XVec, Cornerpunkt.YVec, Cornerpunkt.ZVec)
                    .PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(100, PCDLRN.FDATA_DATASET), Cornerpunkt.XVal, Cornerpunkt.YVal, Cornerpunkt.ZVal)
                End With
                ' Index 1 names the line and index 2 the corner plane; both were inserted just
                ' before, so they precede this command.
                cmd.PutText("LINE_" & Cornerpunkt.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1) 'Spalte 3
                cmd.PutText("PLANE_" & Cornerpunkt.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2) 'Spalte 3

                cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39
                cmd.SetToggleString(1, CType(50, PCDLRN.ENUM_FIELD_TYPES), 0) '50 
                cmd.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) '794 
                cmd.ReDraw()
                ' The corner point gets comment lines and quality criteria just as items 1 and 2
                ' did.
                SchreibeKommentareZeile(Cornerpunkt, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(Cornerpunkt, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)
            End If


        Catch ex As Exception
            ' Commands already inserted before a failure remain in the program; only the error is
            ' reported.
            GenericExeptionMessage(ex, "SchreibenDerVierCornerpunktElemente")
        End Try
    End Sub

    ''' <summary>
    ''' Two-feature variant. Items 0 and 1 each get a VAP_ copy, then each is written itself, and
    ''' their vectors give the corner vector. Unlike the three-feature variant, the corner's PLANE_
    ''' is filled field by field here instead of through SchreibeAbhängigeEbeneImElement. The
    ''' comment block is written before the count check, so any count other than two produces only
    ''' that block; if Item(0) throws, the catch reports it.
    ''' </summary>
    Public Sub SchreibenDerDreiCornerpunktElemente(ByVal RMeasFeatures As PMPFeatures, ByVal Cornerpunkt As PMPFeature)
        Try

            'Kommentarzeile einfügen
            SchreibeKommentarZeilenCornerpunkt(RMeasFeatures.Item(0))
            Dim i As Integer = 0
            Dim VapFeature As New PMPFeature
            Dim VapFeature2 As New PMPFeature

            ' Every later Item call uses index 0 or 1, matching the required count of two.
            If RMeasFeatures.Count = 2 Then
                i += 1

                '**** Hilfspunkte berechnen ****
                Dim P2 As New Vektor3
                Dim p3 As New Vektor3
                Dim p31 As New Vektor3

                P2.I = RMeasFeatures.Item(0).XVal
                P2.J = RMeasFeatures.Item(0).YVal
                P2.K = RMeasFeatures.Item(0).ZVal

                p3.I = Cornerpunkt.XVal
                p3.J = Cornerpunkt.YVal
                p3.K = Cornerpunkt.ZVal

                Dim p21 As New Vektor3

                p21 = P2 - p3

                p21 = p21.Normalize()
                p31 = P2 + 2.8 * p21

                VapFeature.XVal = p31.I
                VapFeature.YVal = p31.J
                VapFeature.ZVal = p31.K
                '**** Elemente einfügen ****
                '**** VAP-Element einfügen ****
                VapFeature.XVal = RMeasFeatures.Item(0).XVal
                VapFeature.YVal = RMeasFeatures.Item(0).YVal
                VapFeature.ZVal = RMeasFeatures.Item(0).ZVal

                VapFeature.XVec = RMeasFeatures.Item(0).XVec
                VapFeature.YVec = RMeasFeatures.Item(0).YVec
                VapFeature.ZVec = RMeasFeatures.Item(0).ZVec

                ' The VAP_ copies of both items are written one after another, before either item
                ' itself.
                VapFeature.ID = "VAP_" & RMeasFeatures.Item(0).ID
                VapFeature.PCDFeaturetyp = RMeasFeatures.Item(0).PCDFeaturetyp

                '*** VAP-Element einfügen ***  
                SchreibeAutoElementKoordinatenUndVektor(VapFeature, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                VapFeature2.XVal = RMeasFeatures.Item(1).XVal
                VapFeature2.YVal = RMeasFeatures.Item(1).YVal
                VapFeature2.ZVal = RMeasFeatures.Item(1).ZVal

                VapFeature2.XVec = RMeasFeatures.Item(1).XVec
                VapFeature2.YVec = RMeasFeatures.Item(1).YVec
                VapFeature2.ZVec = RMeasFeatures.Item(1).ZVec

                VapFeature2.ID = "VAP_" & RMeasFeatures.Item(1).ID
                VapFeature2.PCDFeaturetyp = RMeasFeatures.Item(1).PCDFeaturetyp

                '*** VAP-Element einfügen ***  
                SchreibeAutoElementKoordinatenUndVektor(VapFeature2, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)

                'Den Bezug zu VAP Feature einfügen 
                cmd.PutText(VapFeature.ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' Runs after VapFeature2 has been written, so VapFeature's ID lands in the command
                ' current after that write, linking the two copies.
                cmd.PutText(VapFeature.ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(VapFeature.ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                '**** Element: Ebene über dritten Punkt einfügen ****
                SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(0), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                'Den Bezug zu VAP Feature einfügen 
                cmd.PutText(VapFeature2.ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' Item 0's element is written first and then linked to the copy of item 1.
                cmd.PutText(VapFeature2.ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(VapFeature2.ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                SchreibeKommentareZeile(RMeasFeatures.Item(0), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '*** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(0), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)

                '**** Plane_1 und Plane_2 ****
                '**** Element: Ebene über zweiten Punkt einfügen ****
                SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                'Den Bezug zum ersten Element einfügen
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 524
                ' Item 1 refers to item 0 by ID, so item 0 must already be in the program at this
                ' point.
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 525
                cmd.PutText(RMeasFeatures.Item(0).ID, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 526

                cmd.ReDraw()
                SchreibeKommentareZeile(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '*** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(1), myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)

                '**** Cornerpunkt ****
                'Ebene mit Normalvektor in Cornerpunkt
                Dim v1 As New Vektor3, v2 As New Vektor3, v3 As New Vektor3

                ' In this variant the corner vector comes from items 0 and 1, whose planes also
                ' form the line below.
                v1.I = RMeasFeatures.Item(0).XVec
                v1.J = RMeasFeatures.Item(0).YVec
                v1.K = RMeasFeatures.Item(0).ZVec

                v2.I = RMeasFeatures.Item(1).XVec
                v2.J = RMeasFeatures.Item(1).YVec
                v2.K = RMeasFeatures.Item(1).ZVec

                ' Same cross-product step as in the three-feature variant: the result is
                ' perpendicular to both feature vectors.
                v3 = Structures.Vektor3.Cross(v1, v2)

                Cornerpunkt.XVec = v3.I
                Cornerpunkt.YVec = v3.J
                Cornerpunkt.ZVec = v3.K

                ' Both planes must exist before the LINE_ command that names them in field 3.
                SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(0))
                SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(1))

                '**** Cornerpunkt ****
                'Linie von Cornerpunkt
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(546, PCDLRN.OBTYPE), True)
                cmd.Marked = True
                ' This name must match the LINE_ reference the corner point writes into field 3
                ' index 1.
                cmd.ID = "LINE_" & Cornerpunkt.ID

                cmd.PutText("PLANE_" & RMeasFeatures.Item(0).ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1) 'Spalte 3
                cmd.PutText("PLANE_" & RMeasFeatures.Item(1).ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2) 'Spalte 3

                cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39
                cmd.SetToggleString(1, CType(50, PCDLRN.ENUM_FIELD_TYPES), 0) '50 
                cmd.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) '794 
                cmd.ReDraw()

                '**** Cornerpunkt ****
                'Befehle : Ebene aufnehmen
                cmds.InsertionPointAfter(cmd)
                ' The corner plane is a separate command type whose values go in as field texts
                ' rather than through FeatureCommand vectors.
                cmd = cmds.Add(CType(597, PCDLRN.OBTYPE), True)
                cmd.Marked = True

                ' PLANE_ plus the corner ID must match the reference in field 3 index 2 of the
                ' point below. Each value is turned to text with ToString, which uses the current
                ' culture's number format, so the decimal separator written depends on the
                ' machine's settings.
                cmd.ID = "PLANE_" & Cornerpunkt.ID
                'PUNKTKOORDINATEN SCHREIBEN
                cmd.PutText(Cornerpunkt.XVal.ToString, CType(7, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 7
                cmd.PutText(Cornerpunkt.YVal.ToString, CType(8, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 8
                cmd.PutText(Cornerpunkt.ZVal.ToString, CType(9, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 9

                'VEKTORKOMPONENTEN SCHREIBEN
                cmd.PutText(Cornerpunkt.XVec.ToString, CType(16, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 16
                cmd.PutText(Cornerpunkt.YVec.ToString, CType(17, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 17
                cmd.PutText(Cornerpunkt.ZVec.ToString, CType(18, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 18

                'PUNKTKOORDINATEN Wiederholen SCHREIBEN
                cmd.PutText(Cornerpunkt.XVal.ToString, CType(22, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 22
                ' Fields 22 to 24 and 25 to 27 repeat the same point and vector already written to
                ' 7 to 9 and 16 to 18; both sets are always filled together.
                cmd.PutText(Cornerpunkt.YVal.ToString, CType(23, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 23
                cmd.PutText(Cornerpunkt.ZVal.ToString, CType(24, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 24

                'VEKTORKOMPONENTEN Wiederholen SCHREIBEN
                cmd.PutText(Cornerpunkt.XVec.ToString, CType(25, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 25
                cmd.PutText(Cornerpunkt.YVec.ToString, CType(26, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 26
                cmd.PutText(Cornerpunkt.ZVec.ToString, CType(27, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 27

                'Measure INIT-, DYN- und SCN-File
                cmd.SetToggleString(2, CType(63, PCDLRN.ENUM_FIELD_TYPES), 0)
                'spiegeln
                cmd.SetToggleString(1, CType(64, PCDLRN.ENUM_FIELD_TYPES), 0)
                cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39

                ''***** PUNKT AUFNEHMEN AN PLANE ******
                cmds.InsertionPointAfter(cmd)
                ' The point follows the corner plane directly, so both of its field 3 references,
                ' LINE_ and PLANE_, already precede it.
                cmd = cmds.Add(CType(515, PCDLRN.OBTYPE), True)
                cmd.Marked = True

                cmd.ID = Cornerpunkt.ID
                cmd.SetToggleString(1, CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
                With cmd.FeatureCommand
                    .PutVector(CType(1, PCDLRN.FVECTOR_TYPES), CType(100, PCDLRN.FDATA_DATASET), Cornerpunkt.XVec, Cornerpunkt.YVec, Cornerpunkt.ZVec)
                    .PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(100, PCDLRN.FDATA_DATASET), Cornerpunkt.XVal, Cornerpunkt.YVal, Cornerpunkt.ZVal)
                End With
                cmd.PutText("LINE_" & Cornerpunkt.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 1) 'Spalte 3
                cmd.PutText("PLANE_" & Cornerpunkt.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 2) 'Spalte 3

                cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39
                cmd.SetToggleString(1, CType(50, PCDLRN.ENUM_FIELD_TYPES), 0) '50 
                cmd.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) '794 
                cmd.ReDraw()
                SchreibeKommentareZeile(Cornerpunkt, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein)
                '** Qualitätskriterien schreiben
                SchreibeZugehörendesQualitätskriterium(Cornerpunkt, myVALVIVIAPlanProperties.ZweiarmProgrammJaNein, False)
            End If

        Catch ex As Exception
            GenericExeptionMessage(ex, "SchreibenDerDreiCornerpunktElemente")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one comment command after cmd and makes it current, titled with the feature's
    ''' RMEASFeatureIDs. Both corner writers call it with item 0 before they check the feature
    ''' count.
    ''' </summary>
    Private Sub SchreibeKommentarZeilenCornerpunkt(ByVal oEl As PMPFeature)
        Try
            cmds.InsertionPointAfter(cmd)
            cmd = cmds.Add(CType(170, PCDLRN.OBTYPE), True)
            cmd.SetMasterArm()
            ' VB's And evaluates both sides. The slave arm is chosen only when YVal is strictly
            ' above 0 and the two-arm flag is on, so a YVal of 0 or any negative Y stays on the
            ' master arm set just before.
            If oEl.YVal > 0 And myVALVIVIAPlanProperties.ZweiarmProgrammJaNein Then cmd.SetSlaveArm()

            ' For IDs A and B the result is "Cornerpunkt (A, B)". The same text serves as the
            ' command ID, the comment ID and the comment's second line.
            cmd.ID = "Cornerpunkt (" & String.Join(", ", oEl.RMEASFeatureIDs) & ")"

            With cmd.CommentCommand
                .ID = "Cornerpunkt (" & String.Join(", ", oEl.RMEASFeatureIDs) & ")"
                .CommentType = CType(3, PCDLRN.ENUM_PCD_COMMENT_TYPES)
                cmd.SetToggleString(1, CType(165, PCDLRN.ENUM_FIELD_TYPES), 0) '165
                Dim kommentar As String = String.Join(",", oEl.RMEASFeatureIDs)

                ' The comment body has three lines: the title framed by two separator lines of
                ' dashes.
                .SetLine(1, "-----------------------------------------------------------------------------")
                .SetLine(2, "Cornerpunkt (" & String.Join(", ", oEl.RMEASFeatureIDs) & ")")
                .SetLine(3, "-----------------------------------------------------------------------------")

            End With

        Catch ex As Exception
            GenericExeptionMessage(ex, "SchreibeKommentarZeilenCornerpunkt")
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a plane named PLANE_ plus the feature ID after cmd, holding the feature's vector and
    ''' point in data set 100, and leaves it as cmd. The corner writers rely on this so the planes
    ''' come before the LINE_ command that names them.
    ''' </summary>
    Private Sub SchreibeAbhängigeEbeneImElement(ByVal curEl As PMPFeature)
        Try
            '******************************************************************************************************************
            'Befehl : Ebene aufnehmen
            '******************************************************************************************************************
            cmds.InsertionPointAfter(cmd)
            cmd = cmds.Add(CType(574, PCDLRN.OBTYPE), True)
            cmd.Marked = True

            cmd.ID = "PLANE_" & curEl.ID
            With cmd.FeatureCommand
                cmd.SetToggleString(1, CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
                .PutVector(CType(1, PCDLRN.FVECTOR_TYPES), CType(100, PCDLRN.FDATA_DATASET), curEl.XVec, curEl.YVec, curEl.ZVec)
                .PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(100, PCDLRN.FDATA_DATASET), curEl.XVal, curEl.YVal, curEl.ZVal)
            End With
            ' Field 3 index 0 points back to the feature itself; for example, feature X gives
            ' plane PLANE_X referring to X.
            cmd.PutText(curEl.ID, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0) 'Spalte 3
            cmd.SetToggleString(1, CType(39, PCDLRN.ENUM_FIELD_TYPES), 0) '39
            ' Sets toggles 39, 185 and 794 to 1. No ReDraw is issued here, because callers go on
            ' inserting further commands.
            cmd.SetToggleString(1, CType(185, PCDLRN.ENUM_FIELD_TYPES), 0) '185
            cmd.SetToggleString(1, CType(794, PCDLRN.ENUM_FIELD_TYPES), 0) '794

        Catch ex As Exception
            GenericExeptionMessage(ex, "SchreibeAbhängigeEbeneImElement")
        End Try
    End Sub

    ''' <summary>
    ''' When bcheckFeature is True, appends a sequence after cmd, each command becoming cmd in turn:
    ''' one CHK_ assignment per axis whose f or h adjust flag is set, an IF on that variable,
    ''' CHK_H_RPS_CHG set to 1, a command labelled with the feature ID, and one further command.
    ''' When bcheckFeature is False, nothing is inserted.
    ''' </summary>
    Public Sub SchreibeWiederHolschleifeFürHilfRPSPunkte(ByVal elPmp As PMPFeature, ByVal bcheckFeature As Boolean)
        Try
            If bcheckFeature Then
                ' Or evaluates both flags, and either the f flag or the h flag of an axis is
                ' enough to enable that axis.
                If elPmp.AlnInfo.AdjustFeature_f.X = True Or elPmp.AlnInfo.AdjustFeature_h.X = True Then
                    '******************************************************************************************************************
                    'Schleife-X
                    '******************************************************************************************************************
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(195, PCDLRN.OBTYPE), True)
                    With cmd.FlowControlCommand()
                        .SetLeftSideOfAssignment("CHK_" & elPmp.ID)
                        ' OUTTOL true yields 0 and false yields 1; for example, an X dimension out
                        ' of tolerance sets CHK_ to 0, which is the value the IF below tests for.
                        .SetRightSideOfAssignment("If(" & elPmp.PCD_DimensionID & ".X.OUTTOL,0,1)")
                    End With
                    cmd.Marked = True
                End If

                If elPmp.AlnInfo.AdjustFeature_f.Y = True Or elPmp.AlnInfo.AdjustFeature_h.Y = True Then
                    '******************************************************************************************************************
                    'Schleife-Y
                    '******************************************************************************************************************
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(195, PCDLRN.OBTYPE), True)
                    With cmd.FlowControlCommand()
                        .SetLeftSideOfAssignment("CHK_" & elPmp.ID)
                        .SetRightSideOfAssignment("If(" & elPmp.PCD_DimensionID & ".Y.OUTTOL,0,1)")
                    End With
                    cmd.Marked = True
                End If

                If elPmp.AlnInfo.AdjustFeature_f.Z = True Or elPmp.AlnInfo.AdjustFeature_h.Z = True Then
                    '******************************************************************************************************************
                    'Schleife-Z
                    '******************************************************************************************************************
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(195, PCDLRN.OBTYPE), True)
                    With cmd.FlowControlCommand()
                        .SetLeftSideOfAssignment("CHK_" & elPmp.ID)
                        .SetRightSideOfAssignment("If(" & elPmp.PCD_DimensionID & ".Z.OUTTOL,0,1)")
                    End With
                    cmd.Marked = True
                End If

                '******************************************************************************************************************
                'Befehl : if Punkt al im Toleranzbereich
                '******************************************************************************************************************
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(89, PCDLRN.OBTYPE), True)
                ' The condition is true when CHK_ holds 0, which the assignments above produce for
                ' an axis reported out of tolerance.
                cmd.FlowControlCommand.Expression = "CHK_" + elPmp.ID + " == 0"
                cmd.Marked = True
                cmd.ReDraw()
                '******************************************************************************************************************
                'Setzen Chk-h-rps.Chg=1
                '******************************************************************************************************************
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(195, PCDLRN.OBTYPE), True)
                Dim lpFDC As PCDLRN.FlowControlCmd
                lpFDC = cmd.FlowControlCommand()
                ' The variable name is fixed rather than per feature, so every feature that passes
                ' through here sets the same flag to 1.
                lpFDC.SetLeftSideOfAssignment("CHK_H_RPS_CHG")
                lpFDC.SetRightSideOfAssignment("1")
                cmd.Marked = True
                cmd.ReDraw()
                '******************************************************************************************************************
                'Befehl : do-until Punkt al im Toleranzbereich
                '******************************************************************************************************************
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(CType(73, PCDLRN.OBTYPE), True)
                ' The label is the feature ID plus _DO; for example, ID X gives X_DO, so each
                ' feature gets its own label.
                cmd.FlowControlCommand.Label = elPmp.ID & "_DO"
                cmd.Marked = True
                cmd.ReDraw()

                '******************************************************************************************************************
                'Befehl : anpass. mit Einsatzdimension
                '******************************************************************************************************************
                cmds.InsertionPointAfter(cmd)
                ' This last command stays in cmd, so whatever the caller inserts next is placed
                ' after it.
                cmd = cmds.Add(CType(82, PCDLRN.OBTYPE), True)
                cmd.Marked = True
                cmd.ReDraw()

            End If

        Catch ex As Exception
            ' Commands inserted before a failure remain in place, and the error is reported under
            ' this method's name.
            GenericExeptionMessage(ex, "SchreibeWiederHolschleifeFürHilfRPSPunkte")
        End Try
    End Sub


#End Region 'Corners
End Class
End Namespace
