Imports Common.Math.WAI
Imports Common.ProcessINSFile.VWLochmessung

' The parts of the feature model that the writers (Common.WriteToPCD) use beyond reading a CSV file.
' Vectors: Vector (I,J,K) is already flip dependent (reversed when IsMarkedForFlipVector), UnflippedVector as read.
Partial Public Module ProcessINSFile

    Partial Public Class oCSVSettings
        ''' <summary>The coordinate system features are written in (several spellings of one value are aliases).</summary>
        Public Enum ENUM_KOORDINATENSYSTEM
            UNDEFINED = 0
            Werkstuck = 1
            WerkstückKS = 1
            PartProgramCoordinateSystem = 1
            [GLOBAL] = 1
            LokalesCADKoordinatensystem = 2
            FeatureCoordinateSystem = 2
            LOKAL = 2
            NCSCHNITTPUNKTE = 3
            Referenzsystem = 4
        End Enum

        Public Enum ENUM_SUCHLAUF
            SuchlaufEins = 1
            SuchlaufZwei = 2
        End Enum

        Public Property CreateDimensions As Boolean
        Public Property IsWriteGroups As Boolean
        Public Property IsWriteCSVGroup As Boolean
        Public Property IsWriteLabels As Boolean
        Public Property IsWriteTip As Boolean
        Public Property IsXMLFileAskedFor As Boolean
        Public Property IsResetTheFeatureCounters As Boolean
        Public Property IsAssignArmEnvironmentDuringImport As Boolean
        Public Property SelectedLanguage As String
        Public Property Suchlauf1 As ENUM_SUCHLAUF = ENUM_SUCHLAUF.SuchlaufEins
        Public Property Koordinatensystem As ENUM_KOORDINATENSYSTEM
        Public Property LangesLochAusrichten As ENUM_JANEIN
    End Class

    Partial Public Class oCSV_MST
        Public Property StrategyName As String
    End Class

    ''' <summary>A pair of an operation: the role a feature plays in it.</summary>
    Public Class oPair
        Public Property RoleName As String
        Public Property FeatureName As String
        Public Property CSVFeature As ClsCSVFeature
    End Class

    Partial Public Class CSV_OPR
        Public Property Features As New List(Of String)
        Public Property Pairs As New List(Of oPair)
        Public Property ArmAssignment As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.arm1
        Public Property IsBerechnungsElement As Boolean
        Public Property IsAbstandDeltaA As Boolean
        ''' <summary>The commands written for the operation in the last run.</summary>
        Public Property RecentAddedCommandsList As New ObjectModel.ObservableCollection(Of Common.PCDWrapper.ClsCommandWrapper) Implements ICSVFeature.RecentAddedCommandsList
    End Class

    Partial Public Class CSV_SET
        Public Property Features As New List(Of ClsCSVFeature)
        Public Property OperationsOrFeatures As New List(Of ICSVFeature)
    End Class

    ''' <summary>The geometry of a hole in CAD coordinates (MTA attributes).</summary>
    Public Class ClsMathAttributesMTA
        Public Property FeatureCenterCAD As Point
        Public Property FeatureVektorCAD As Vektor3
        Public Property FeatureOrientVektorCAD As Vektor3
        Public Property PlaneVektorCAD As Vektor3
        Public Property PlaneOrientVektorCAD As Vektor3
        Public Property LineInSolllochRichtungCAD As Line
        Public Property IsDefiniertInDurchzugsrichtung As Boolean
    End Class

    ''' <summary>The standard part (Normteil) set in a feature.</summary>
    Public Class ClsNormteil
        Public Class ClsZylinder
            Public Property D As Double
        End Class
        Public Class ClsHutmutter
            Public Property H2 As Double
        End Class
        Public Property Typ As NORMTEILTYP
        Public Property Zylinder As New ClsZylinder
        Public Property Hutmutter As New ClsHutmutter

        ''' <summary>The standard part of a feature: Typ as named (a NORMTEILTYP, else Schaft), cylinder diameter Var1, cap nut height Var2.</summary>
        Public Shared Function FromFeature(ByVal F As ClsCSVFeature, Optional ByVal Typ As String = Nothing) As ClsNormteil
            Dim n As New ClsNormteil With {.Zylinder = New ClsZylinder With {.D = ClsCSVFeatures.ToDouble(F.Var1)}, .Hutmutter = New ClsHutmutter With {.H2 = ClsCSVFeatures.ToDouble(F.Var2)}}
            [Enum].TryParse(Typ, True, n.Typ)
            Return n
        End Function
    End Class

    ''' <summary>NORRALOR attributes: whether the feature is a form element or a locating pin, and its pins.</summary>
    Public Class oNORRALORAttributes
        Public Enum ENUM_FORMELEMENTTYP
            FORMELEMENT
            ELEMENTSTIFT
        End Enum
        Public Property Formelementtyp As ENUM_FORMELEMENTTYP
        Public Property ElementstiftCollection As New List(Of ICSVFeature)
    End Class

    Public Class ClsFordIDAttributes
        Public Property DirectionOfCheck As String
    End Class

    ''' <summary>The hit pattern computed for a feature.</summary>
    Public Class ClsHitpattern
        Public Property VWLochMessung As ClsVWLochMessung
    End Class

    Partial Public Class ClsCSVFeature
        Private _IDFullNameInPP As String
        ''' <summary>The full ID the feature is written under (its ID until one is set); with cmds, its name when a command of that program carries it.</summary>
        Public Property IDFullNameInPP(Optional ByVal cmds As PCDLRN.Commands = Nothing) As String
            Get
                If cmds IsNot Nothing AndAlso cmds.Item(CSVFeatureName) IsNot Nothing Then Return CSVFeatureName
                Return If(_IDFullNameInPP, ID)
            End Get
            Set(value As String)
                _IDFullNameInPP = value
            End Set
        End Property
        ''' <summary>The ID the feature stands under in the part program it is written to: the full ID it is written under.</summary>
        Public ReadOnly Property IDInAttachPP As String
            Get
                Return IDFullNameInPP
            End Get
        End Property
        Public Property CSVInputLine As String
        Public Property CSVSettings As oCSVSettings
        Public Property ArmAssignment As ENUM_ARMASSIGNMENT = ENUM_ARMASSIGNMENT.arm1
        Public Property PCDFeatureType As PCDLRN.OBTYPE
        Public Property Hitpattern As New ClsHitpattern
        Public Property FeatureMoves As ClsFeatureMoves
        Public Property MathAttibutesMTA As ClsMathAttributesMTA
        Public Property Normteil As ClsNormteil
        Public Property NorralorAttributes As oNORRALORAttributes
        Public Property FordIDAttributes As New ClsFordIDAttributes
        Public Property ImportDictionary As New Dictionary(Of String, String)
        Public Property DThick As Double
        Public Property ThicknessOffset As Double
        Public Property MeasureDepth As Double
        Public Property AutoMoveDistance As Double
        Public Property AutoMoveType As ENUM_AUTOMOVE
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
        Public Property IsFeatureSupported As Boolean = True Implements ICSVFeature.IsFeatureSupported
        Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
        Public Property IsVectorPointAlreadyPresentInPP As Boolean Implements ICSVFeature.IsVectorPointAlreadyPresentInPP
        Public Property IsFeatureWrittenAsPCDAutoFeature As Boolean
        Public Property IsInReplaceByFeatureMode As Boolean
        Public Property IsLangesLangloch As Boolean
        Public Property IsLangesRechteckloch As Boolean
        Public Property IsDurchmesserGGZehn As Boolean
        Public Property IsMeasuredInDurchzugsRichtung As Boolean
        Public Property IsVWPlungedHole As Boolean
        ''' <summary>Set while a writer runs: the program's commands, the progress of the feature's steps and the worker.</summary>
        Public Property Cmds As PCDLRN.Commands
        Public Property StatusBarInfoTwo As Common.BasisKlassen.ClsStatusBarInfo
        Public Property Progress As IProgress(Of Common.BasisKlassen.ClsStatusBarInfo)
        Public Property AsyncBackgroundWorker As System.ComponentModel.BackgroundWorker
        ''' <summary>The elements measured while the feature was written, by role ("Istebene1", "Lesepunkt", "KreisSuchlauf1").</summary>
        Public Property GemesseneElementeDictionary As New Dictionary(Of String, Object)
        Public Property RecentAddedCommandsList As New ObjectModel.ObservableCollection(Of Common.PCDWrapper.ClsCommandWrapper) Implements ICSVFeature.RecentAddedCommandsList

        Public ReadOnly Property DirectionOfCheck As String
            Get
                Return FordIDAttributes?.DirectionOfCheck
            End Get
        End Property

        ''' <summary>The measuring principle from the method code: "CK" is ENUM_VWMP.CK, "CA" is VWMP_CA; UNKNOWN otherwise.</summary>
        Public ReadOnly Property EnumVWMP As ENUM_VWMP
            Get
                Dim e As ENUM_VWMP
                If String.IsNullOrEmpty(VWMP) Then Return ENUM_VWMP.UNKNOWN
                If [Enum].TryParse(VWMP, True, e) OrElse [Enum].TryParse("VWMP_" & VWMP, True, e) Then Return e
                Return ENUM_VWMP.UNKNOWN
            End Get
        End Property

        Public ReadOnly Property Point As Point
            Get
                Return New Point(ClsCSVFeatures.ToDouble(X), ClsCSVFeatures.ToDouble(Y), ClsCSVFeatures.ToDouble(Z))
            End Get
        End Property

        Public ReadOnly Property Vector As Vektor3
            Get
                Return New Vektor3(ClsCSVFeatures.ToDouble(I), ClsCSVFeatures.ToDouble(J), ClsCSVFeatures.ToDouble(K))
            End Get
        End Property

        Public ReadOnly Property UnflippedVector As Vektor3
            Get
                Return New Vektor3(ClsCSVFeatures.ToDouble(IUnflipped), ClsCSVFeatures.ToDouble(JUnflipped), ClsCSVFeatures.ToDouble(KUnflipped))
            End Get
        End Property

        ''' <summary>The surface normal as read (the feature lies in the surface).</summary>
        Public ReadOnly Property UnflippedSurfaceVector As Vektor3
            Get
                Return UnflippedVector
            End Get
        End Property

        Public ReadOnly Property FeatureVector As Vektor3
            Get
                Return Vector
            End Get
        End Property

        ''' <summary>The main axis of a slot or polygon (I1, J1, K1).</summary>
        Public ReadOnly Property OrientVector As Vektor3
            Get
                Return New Vektor3(ClsCSVFeatures.ToDouble(I1), ClsCSVFeatures.ToDouble(J1), ClsCSVFeatures.ToDouble(K1))
            End Get
        End Property

        ''' <summary>The normal of the plane the feature lies in: the reference vector (I2, J2, K2) when given, else the feature vector.</summary>
        Public ReadOnly Property PlaneVector As Vektor3
            Get
                If String.IsNullOrEmpty(I2) AndAlso String.IsNullOrEmpty(J2) AndAlso String.IsNullOrEmpty(K2) Then Return Vector
                Return New Vektor3(ClsCSVFeatures.ToDouble(I2), ClsCSVFeatures.ToDouble(J2), ClsCSVFeatures.ToDouble(K2))
            End Get
        End Property

        Public Function GetFeatureCenterFlipDependent() As Point
            Return Point
        End Function

        Public Function GetVectorFlipDependent() As Vektor3
            Return Vector
        End Function

        Public Function GetPlaneVectorFlipDependent() As Vektor3
            Return PlaneVector
        End Function

        ''' <summary>The strategy given in the file (MST), else the one from the method code.</summary>
        Public Function GetOriginalMessStrategyName() As String
            If Not String.IsNullOrEmpty(MST?.StrategyName) Then Return MST.StrategyName
            Return GetMessStrategyName()
        End Function

        ''' <summary>The ID the feature has in the part program: its name when a command carries it, else the full name it was written under.</summary>
        Public Function Get_CurrentIDFromPartProgram(ByVal cmds As PCDLRN.Commands) As String
            Return IDFullNameInPP(cmds)
        End Function

        ''' <summary>The strategy of a standard part feature (VWG_L*), as for any feature the one given in the file or from the method code.</summary>
        Public Function Get_MessStrategyFromStandardPart() As String
            Return GetOriginalMessStrategyName()
        End Function

        Public Function Clone() As Object
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>The alignment data of a feature: the coordinate system its nominals are given in.</summary>
    Public Class ClsAlignmentMatrix
        ''' <summary>CAD-to-part matrix of the nominal feature's coordinate system; Nothing leaves the coordinates as they are.</summary>
        Public Property NominalFeatureKS As PCDLRN.DmisMatrix
    End Class

    Public Class ClsBMWAttributes
        Public Property FeatureAttributes As Dictionary(Of String, String)
    End Class

    ''' <summary>The element of the IPP-DMS database a feature stands for.</summary>
    Public Class ClsIppDmsFeature
        Public Property IPESingle As IppDMSServiceLibraryNS.IppDmsNS.IPE_Single
        Public Property IPELine As IppDMSServiceLibraryNS.IppDmsNS.IPE_Line
    End Class

    ''' <summary>Writers that work from the feature alone (curCSVFeature.Schreibe.Feature).</summary>
    Public Class ClsSchreibe
        Public ReadOnly Property Feature As New ClsSchreibeFeature
    End Class

    Public Class ClsSchreibeFeature
        ''' <summary>Writes a constructed feature of ObType named ID from the input features behind cmd; cmd is then the new command.</summary>
        Public Function ConstFeature(ByRef cmd As PCDLRN.Command, ByVal ObType As PCDLRN.OBTYPE, ByVal InputFeatures As List(Of String), ByVal ID As String) As PCDLRN.Command
            Dim cmds As PCDLRN.Commands = cmd.Parent
            cmds.InsertionPointAfter(cmd)
            cmd = cmds.Add(ObType, True)
            cmd.ID = ID
            cmd.FeatureCommand.AddInputFeatures(InputFeatures.ToArray)
            Return cmd
        End Function
    End Class

    Partial Public Class ClsCSVFeature
        Public Property AlignmentMatrix As New ClsAlignmentMatrix
        Public Property AlnAxis As PMPAlnAxis
        Public Property BMWAttributes As ClsBMWAttributes
        Public Property IppDmsFeature As ClsIppDmsFeature
        Public ReadOnly Property Schreibe As New ClsSchreibe

        ''' <summary>The number of steps of the VW norm sequence (the last ENUM_SCHRITT), the maximum of its progress bar.</summary>
        Public Function GetStepsForVWNorm() As Integer
            Return [Enum].GetValues(GetType(ENUM_SCHRITT)).Cast(Of Integer).Max
        End Function

        ''' <summary>The height of the standard part set in the feature (cap nut H2); 0 without one.</summary>
        Public Function Get_NormteilLänge() As Double
            Return If(Normteil?.Hutmutter?.H2, 0)
        End Function

        ''' <summary>The feature's orient vector (I1, J1, K1) turned by Angle degrees about its vector, as point data (I, J, K).</summary>
        Public Shared Function GetRotatedVectorForHexagon(ByVal Feature As ClsCSVFeature, ByVal Angle As Double) As PCDLRN.PointData
            Dim k As Vektor3 = Vektor3.Normalize(Feature.Vector), v As Vektor3 = Feature.OrientVector
            Dim a As Double = Angle * System.Math.PI / 180
            Return (System.Math.Cos(a) * v + System.Math.Sin(a) * Vektor3.Cross(k, v) + ((1 - System.Math.Cos(a)) * Vektor3.Dot(k, v)) * k).ToPCDPointData
        End Function

        ''' <summary>
        ''' The feature's VW hole hit pattern (CAD coordinates), computed once (ClsVWLochMessung.Berechne); sets the
        ''' feature's moves from it and its MTA attributes from the feature as it stands (vector flip dependent).
        ''' </summary>
        Public Function Berechne_AlleVWLochPunkteInCADReference(ByVal Cmd As Common.PCDWrapper.ClsCommandWrapper) As ClsVWLochMessung
            If Hitpattern.VWLochMessung Is Nothing Then Hitpattern.VWLochMessung = ClsVWLochMessung.Berechne(Me)
            FeatureMoves = Hitpattern.VWLochMessung.MP.Moves
            MathAttibutesMTA = New ClsMathAttributesMTA With {.FeatureCenterCAD = Point, .FeatureVektorCAD = Vector, .FeatureOrientVektorCAD = OrientVector,
                .PlaneVektorCAD = PlaneVector, .PlaneOrientVektorCAD = OrientVector, .LineInSolllochRichtungCAD = New Line(Point, Vector),
                .IsDefiniertInDurchzugsrichtung = Not IsMarkedForFlipVector}
            Return Hitpattern.VWLochMessung
        End Function
    End Class

End Module
