Imports System.ComponentModel
Imports PCDLRN
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP

Namespace NS_WritePCDCommandsFromCSVFeature

''' <summary>
''' The building blocks for one CSV feature: the writers of NS_WritePCDCommandsFromOPR,
''' the measured features per VW 10126 and the label, comment, dimension and tracefield.
''' </summary>
Public Class ClsWritePCDCommandsFromCSVFeature

    Public ReadOnly Property CSVFeature As ClsCSVFeature
    Public ReadOnly Property SchreibeMove As oMove
    Public ReadOnly Property SchreibeProjection As oProjektion
    Public ReadOnly Property SchreibePlane As clsWritePlane
    Public ReadOnly Property SchreibeSuchlauf As clsWriteSuchlaufCommandsForVW
    Public ReadOnly Property SchreibeVWAusrichtung As ClsWriteAlignment
    Public ReadOnly Property SchreibeConstGerade As oConstLine
    Public ReadOnly Property SchreibeConstPlane As oConstPlane
    Public ReadOnly Property SchreibeConstPunkt As oConstPunkt
    Public ReadOnly Property SchreibeGenericFeature As ClsSchreibeGenericFeature
    Public ReadOnly Property SchreibeMeasCircle As ClsSchreibeMeasCircle
    Public ReadOnly Property SchreibeLangloch As ClsSchreibeLangloch
    Public ReadOnly Property SchreibeRechteckloch As ClsSchreibeRechteckloch
    Public ReadOnly Property SchreibeHexagon As ClsSchreibeHexagon

    ''' <summary>
    ''' Builds every writer once for a single CSV feature, and all of them share that same feature.
    ''' curAsyncWorker is accepted but is not stored here.
    ''' </summary>
    Public Sub New(curCSVFeature As ClsCSVFeature, curAsyncWorker As BackgroundWorker)
        CSVFeature = curCSVFeature
        SchreibeMove = New oMove(curCSVFeature)
        SchreibeProjection = New oProjektion(curCSVFeature)
        SchreibePlane = New clsWritePlane(curCSVFeature)
        ' Me is passed while later properties are still unset. That works because the Suchlauf
        ' writer only stores the reference and reads SchreibeMove and SchreibeVWAusrichtung when
        ' its methods run.
        SchreibeSuchlauf = New clsWriteSuchlaufCommandsForVW(curCSVFeature, Me)
        SchreibeVWAusrichtung = New ClsWriteAlignment(curCSVFeature)
        SchreibeConstGerade = New oConstLine(curCSVFeature)
        SchreibeConstPlane = New oConstPlane(curCSVFeature)
        SchreibeConstPunkt = New oConstPunkt(curCSVFeature)
        SchreibeGenericFeature = New ClsSchreibeGenericFeature(curCSVFeature)
        SchreibeMeasCircle = New ClsSchreibeMeasCircle(curCSVFeature)
        SchreibeLangloch = New ClsSchreibeLangloch(curCSVFeature)
        SchreibeRechteckloch = New ClsSchreibeRechteckloch(curCSVFeature)
        SchreibeHexagon = New ClsSchreibeHexagon(curCSVFeature)
    End Sub

    ''' <summary>
    ''' The auto feature the feature's PCD type names (a vector point for a point) at its nominal. As
    ''' ClsWriteFeaturesToPP.AutoElementParameter fills CSV auto features, the diameter or slot length (Var1) goes to the
    ''' length, the slot width (Var2) to the station and the slot's main axis (I1 J1 K1) to the second normal.
    ''' </summary>
    Public Function Schreibe_AutoFeature(ByRef cmd As Command) As Command
        Dim p As Point = CSVFeature.Point
        Dim v As Vektor3 = CSVFeature.Vector
        Dim obType As OBTYPE
        ' Only the exact values "CIRCLE", "SLOT" and "POLYGON" get a dedicated auto feature. Any
        ' other value, including Nothing, falls through to the vector-point branch.
        Select Case CSVFeature.PCDType
            Case "CIRCLE" : obType = OBTYPE.object_circle
            Case "SLOT" : obType = OBTYPE.object_longhole
            Case "POLYGON" : obType = OBTYPE.object_polygonDCC
            ' Returns early with a vector point at the nominal point and vector. None of the Var1,
            ' Var2 or orient-vector steps below apply on this path.
            Case Else : Return Schreibe_AutoVectorFeature(CSVFeature, cmd, p.X, p.Y, p.Z, v.I, v.J, v.K, String.Empty, CSVFeature.CSVFeatureName)
        End Select
        ' The shared helper creates the feature with the IPD defaults. Its feature command is then
        ' filled in below.
        Dim f As FeatCmd = ClsSharedSchreibeFeature.Schreibe_FeatureWithIPDefaults(CSVFeature, obType, cmd).FeatureCommand
        ' Only the X component carries the value. For example, a Var1 that converts to 8.5 is
        ' written as the point (8.5, 0, 0) into the length slot.
        f.PutData(New Point(ClsCSVFeatures.ToDouble(CSVFeature.Var1), 0, 0).ToPCDPointData, FDATA_LENGTH, FDAT_ALL, FCOORD_GLOBAL)
        ' The station is written only when Var2 has text. A circle with an empty Var2 therefore
        ' keeps the station from the defaults.
        If Not String.IsNullOrEmpty(CSVFeature.Var2) Then f.PutData(New Point(ClsCSVFeatures.ToDouble(CSVFeature.Var2), 0, 0).ToPCDPointData, FDATA_STATION, FDAT_ALL, FCOORD_GLOBAL)
        Dim o As Vektor3 = CSVFeature.OrientVector
        ' Only slots get the second normal. Circles and polygons read the orient vector but do not
        ' use it.
        If obType = OBTYPE.object_longhole Then f.PutVector(FVECTOR_NORMAL_VECTOR_SEC, FDAT_ALL, o.I, o.J, o.K)
        ' Returns cmd exactly as the helper left it.
        Return cmd
    End Function

    Public Function Schreibe_FeatureLabel(ByRef cmd As Command) As Command
        ' The label writer returns the command to continue from. It is stored back into the ByRef
        ' cmd so the caller follows it.
        cmd = New oLabel(CSVFeature).SchreibeLabels(cmd)
        Return cmd
    End Function

    ''' <summary>A framed comment with the CSV input line of the feature.</summary>
    Public Function Schreibe_FeatureComment(ByRef cmd As Command) As Command
        ' cmd is used as the new comment right after this call, so NewCmd hands the new command
        ' back through cmd.
        NewCmd(cmd, OBTYPE.CO_COMMENT, CSVFeature.ArmAssignment)
        cmd.CommentCommand.CommentType = ENUM_PCD_COMMENT_TYPES.RECTANGULAR_FRAME
        cmd.CommentCommand.SetLine(1, Common.ProcessThePPCommands.SharedPattern.SharedStrings.CSVFidesLineIndicator & " " & CSVFeature.CSVInputLine)
        Return Done(cmd)
    End Function

    Public Function Schreibe_DimensionComment(ByRef cmd As Command) As Command
        ' For a feature named H12, the comment text is "$$ MERKMAL H12".
        Return Schreibe_KommentarNoReport(cmd, "$$ MERKMAL " & CSVFeature.CSVFeatureName, CSVFeature.ArmAssignment)
    End Function

    ''' <summary>A tracefield carrying the feature name into the report.</summary>
    Public Function Schreibe_Tracefield(ByRef cmd As Command) As Command
        NewCmd(cmd, OBTYPE.CO_TRACEFIELD, CSVFeature.ArmAssignment)
        ' The field name is always "CSV_FEATURE", and its value is the feature name.
        cmd.PutText("CSV_FEATURE", ENUM_FIELD_TYPES.TEXT_FIELD_NAME, 0)
        cmd.PutText(CSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.FIELD_TEXT3, 0)
        Return Done(cmd)
    End Function

    ''' <summary>Location dimension of the feature from its tolerances (the quality criterion); cmd ends on the end command.</summary>
    Public Function Schreibe_Dimension(ByRef cmd As Command) As Command
        ' Output goes to both targets (DIM_BOTH). The two Nothing arguments are passed on
        ' unchanged.
        Return Schreibe_ZugehörendesQualitätskriteriumFürCSVFeature(cmd, CSVFeature, Nothing, ENUM_DIM_OUTPUTTYPE.DIM_BOTH, Nothing)
    End Function

    Public Function Schreibe_DimensionIppDMS(ByRef cmd As Command) As Command
        ' Behaves the same as Schreibe_Dimension.
        Return Schreibe_Dimension(cmd)
    End Function

    ''' <summary>A radius/tangential location dimension with no output; the start command is returned.</summary>
    Public Function Schreibe_RTDimensionToOutputNone(ByRef cmd As Command) As Command
        ' cmdStart is filled through the optional ByRef parameter of LocationDimension. After the
        ' call, cmd is left on the end command.
        Dim cmdStart As Command = Nothing
        ' For feature H12, the ID is "RT_H12", and the dimension has a single RT axis. Nothing
        ' converts to output type 0, so the toggle step is skipped.
        LocationDimension(cmd, "RT_" & CSVFeature.CSVFeatureName, {OBTYPE.DIMENSION_RT_LOCATION}, Nothing, cmdStart)
        Return cmdStart
    End Function

    Public Function Schreibe_ProfileDimensionsFürFRM(ByRef cmd As Command) As Command
        ' ID "FRM_" plus the feature name; the reference ID is the feature itself.
        NewCmd(cmd, OBTYPE.obTCFORMDIFF, CSVFeature.ArmAssignment)
        cmd.PutText("FRM_" & CSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.ID, 0)
        cmd.PutText(CSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.REF_ID, 1)
        Return Done(cmd)
    End Function

    ''' <summary>
    ''' Writes a start command, then one command per entry of axes in array order, then an end
    ''' command. Each NewCmd is closed by Done before the next one, so the commands follow one
    ''' another.
    ''' </summary>
    Private Function LocationDimension(ByRef cmd As Command, sID As String, axes As OBTYPE(), OutputType As ENUM_DIM_OUTPUTTYPE, Optional ByRef cmdStart As Command = Nothing) As Command
        Dim arm As ENUM_ARMASSIGNMENT = CSVFeature.ArmAssignment
        ' cmdStart keeps the start command, while cmd moves on to the axes and the end.
        cmdStart = NewCmd(cmd, OBTYPE.DIMENSION_START_LOCATION, arm)
        cmd.PutText(sID, ENUM_FIELD_TYPES.ID, 0)
        cmd.PutText(CSVFeature.CSVFeatureName, ENUM_FIELD_TYPES.REF_ID, 1)
        ' An output type of 0 (or Nothing) leaves the toggle at its default.
        If OutputType <> 0 Then cmd.SetToggleString(CInt(OutputType), ENUM_FIELD_TYPES.FIELD_TOGGLES6, 0)
        Done(cmd)
        ' An empty axes array puts the end command directly after the start.
        For Each ax As OBTYPE In axes
            NewCmd(cmd, ax, arm)
            Done(cmd)
        Next
        NewCmd(cmd, OBTYPE.DIMENSION_END_LOCATION, arm)
        ' The return value is Done's result for the end command.
        Return Done(cmd)
    End Function

End Class

''' <summary>Common part of the measured holes: hits as vector points, then the fitted feature.</summary>
Public MustInherit Class ClsSchreibeMessungBase
    ''' <summary>
    ''' Set once in the constructor; every derived writer works on this feature only.
    ''' </summary>
    Protected ReadOnly CSVFeature As ClsCSVFeature

    Public Sub New(curCSVFeature As ClsCSVFeature)
        CSVFeature = curCSVFeature
    End Sub

    ''' <summary>
    ''' Writes one vector point per hit, in the order of the hits, each converted to local
    ''' coordinates against cmd. The returned IDs are in that same order, and an empty hit set gives
    ''' an empty list.
    ''' </summary>
    Protected Function HitsAsPoints(ByRef cmd As Command, hits As ClsVWHits) As List(Of String)
        Dim ids As New List(Of String)
        For Each h As ClsVWHit In hits
            ' cmd is passed ByRef, so each point is written after the previous one.
            ids.Add(ClsSharedSchreibeFeature.ContactVectorPoint(cmd, h.VP.ToLocalCoordinates(cmd), CSVFeature.ArmAssignment, h.ID).ID)
        Next
        Return ids
    End Function

    ''' <summary>Measures the feature hits and fits the feature type; the feature takes sID or the next ID of its kind (circle or slot).</summary>
    Protected Function Messung(ByRef cmd As Command, obType As OBTYPE, Optional sID As String = Nothing) As String
        Dim ids As List(Of String) = HitsAsPoints(cmd, CSVFeature.Hitpattern.VWLochMessung.FeatHits)
        ' When no ID is given, the circle counter is used only for CONCIRCLE. Round and square
        ' slots both draw from the slot counter.
        If sID Is Nothing Then sID = GetID.GetNextID(CSVFeature, If(obType = OBTYPE.CONCIRCLE, GetID.ENUM_GETNEXTID_TYPE.CIRCLE, GetID.ENUM_GETNEXTID_TYPE.SLOT))
        ' Unlike Vorausrichtung, the last argument here is True.
        Schreibe_CONST_FEATURE(cmd, obType, ids, CSVFeature.ArmAssignment, sID, CSVFeature, Nothing, True)
        ' Returns the ID of the command that cmd is left on after the constructed feature.
        Return cmd.ID
    End Function

    ''' <summary>Pre-alignment per VW 10126: the position hits (or the hits given) give a feature whose centre becomes the origin.</summary>
    Protected Function Vorausrichtung(ByRef cmd As Command, obType As OBTYPE, Optional hits As ClsVWHits = Nothing) As String
        ' The given hits are used unless they are Nothing; in that case the position hits are
        ' used.
        Dim ids As List(Of String) = HitsAsPoints(cmd, If(hits, CSVFeature.Hitpattern.VWLochMessung.LagebestHits))
        ' The ID always comes from the circle counter, whatever obType is.
        Dim sFeat As String = Schreibe_CONST_FEATURE(cmd, obType, ids, CSVFeature.ArmAssignment, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE), CSVFeature, Nothing, False).ID
        ' The hit uses the nominal point and vector and carries the ID of the feature just
        ' constructed.
        Dim hit As New ClsVWHit(CSVFeature.Point, CSVFeature.Vector, sFeat)
        ' CIRCLE_MODE is passed for every obType. The string the helper returns is passed back
        ' unchanged.
        Return Module_AusrichtungTransOffset_VW_HIT.Schreibe_AusrichtungTransOffset_VW_HIT(cmd, CSVFeature, hit, Module_AusrichtungTransOffset_VW_HIT.TRANS_OFFSET_MODE.CIRCLE_MODE)
    End Function

    ''' <summary>Blue holes (*K): the VW edge points are measured; the caller builds the feature from their IDs.</summary>
    Protected Function MessungEdgePoints(ByRef cmd As Command) As String
        ' The helper moves cmd forward; the ID of the command it ends on is returned.
        Schreibe_VWEdgePointMessung_DMISLike(cmd, CSVFeature)
        Return cmd.ID
    End Function

    Protected Function BestFit(ByRef cmd As Command, obType As OBTYPE, ids As List(Of String)) As Command
        ' Always the slot counter and True, both for round and for square slots.
        Return Schreibe_CONST_FEATURE(cmd, obType, ids, CSVFeature.ArmAssignment, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT), CSVFeature, Nothing, True)
    End Function
End Class

''' <summary>
''' Thin wrappers over the base class. The Einzelpunkten variant differs only in drawing its circle
''' ID before the hits are written instead of after.
''' </summary>
Public Class ClsSchreibeMeasCircle
    Inherits ClsSchreibeMessungBase
    Public Sub New(curCSVFeature As ClsCSVFeature)
        MyBase.New(curCSVFeature)
    End Sub
    Public Function MessungNachVW10126(ByRef cmd As Command) As String
        Return Messung(cmd, OBTYPE.CONCIRCLE)
    End Function
    Public Function MessungNachVW10126HK(ByRef cmd As Command) As String
        Return MessungEdgePoints(cmd)
    End Function
    Public Function MessungNachVW10126MitEinzelpunkten(ByRef cmd As Command) As String
        Return Messung(cmd, OBTYPE.CONCIRCLE, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.CIRCLE))
    End Function
    ''' <summary>
    ''' The GA, GK, HA and HK variants always use the position hits. Only this one accepts other
    ''' hits.
    ''' </summary>
    Public Function VorausrichtungNachVW10126(ByRef cmd As Command, Optional hits As ClsVWHits = Nothing) As String
        Return Vorausrichtung(cmd, OBTYPE.CONCIRCLE, hits)
    End Function
    Public Function VorausrichtungNachVW10126GA(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONCIRCLE)
    End Function
    Public Function VorausrichtungNachVW10126GK(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONCIRCLE)
    End Function
    Public Function VorausrichtungNachVW10126HA(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONCIRCLE)
    End Function
    Public Function VorausrichtungNachVW10126HK(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONCIRCLE)
    End Function
End Class

''' <summary>
''' Slot wrappers. DH differs from DG only in drawing its slot ID before the hits are written.
''' </summary>
Public Class ClsSchreibeLangloch
    Inherits ClsSchreibeMessungBase
    Public Sub New(curCSVFeature As ClsCSVFeature)
        MyBase.New(curCSVFeature)
    End Sub
    Public Function BestFitRoundSlot(ByRef cmd As Command, ids As List(Of String)) As Command
        Return BestFit(cmd, OBTYPE.CONROUND_SLOT, ids)
    End Function
    Public Function MessungNachVW10126DG(ByRef cmd As Command) As String
        Return Messung(cmd, OBTYPE.CONROUND_SLOT)
    End Function
    Public Function MessungNachVW10126DH(ByRef cmd As Command) As String
        Return Messung(cmd, OBTYPE.CONROUND_SLOT, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.SLOT))
    End Function
    Public Function MessungNachVW10126DK(ByRef cmd As Command) As String
        Return MessungEdgePoints(cmd)
    End Function
    Public Function VorausrichtungLanglochNachVW10126MitVierPunkten(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONROUND_SLOT)
    End Function
End Class

''' <summary>
''' Square-slot wrappers. The pre-alignment here still uses the circle counter and CIRCLE_MODE, as
''' in the base class.
''' </summary>
Public Class ClsSchreibeRechteckloch
    Inherits ClsSchreibeMessungBase
    Public Sub New(curCSVFeature As ClsCSVFeature)
        MyBase.New(curCSVFeature)
    End Sub
    Public Function BestFitSquareSlot(ByRef cmd As Command, ids As List(Of String)) As Command
        Return BestFit(cmd, OBTYPE.CONSQUARE_SLOT, ids)
    End Function
    Public Function MessungNachVW10126(ByRef cmd As Command) As String
        Return Messung(cmd, OBTYPE.CONSQUARE_SLOT)
    End Function
    Public Function MessungNachVW10126EK(ByRef cmd As Command) As String
        Return MessungEdgePoints(cmd)
    End Function
    Public Function VorausrichtungNachVW10126(ByRef cmd As Command) As String
        Return Vorausrichtung(cmd, OBTYPE.CONSQUARE_SLOT)
    End Function
    ''' <summary>Projects the measured rectangular hole into the measured plane 1.</summary>
    Public Function ProjektionAufIstebene1(ByRef cmd As Command, sFeatureID As String, sPlaneID As String) As String
        ' Constructs a square slot from the feature and plane IDs, in that order. The result takes
        ' the CSV feature name as its ID instead of a generated one.
        Schreibe_CONST_FEATURE(cmd, OBTYPE.CONSQUARE_SLOT, New List(Of String) From {sFeatureID, sPlaneID}, CSVFeature.ArmAssignment, CSVFeature.CSVFeatureName, CSVFeature, Nothing, True)
        Return cmd.ID
    End Function
End Class

''' <summary>
''' Only the edge-point measurement is offered here.
''' </summary>
Public Class ClsSchreibeHexagon
    Inherits ClsSchreibeMessungBase
    Public Sub New(curCSVFeature As ClsCSVFeature)
        MyBase.New(curCSVFeature)
    End Sub
    ''' <summary>Hexagon (GK): its edge points; the circle is fitted from their projections by the caller.</summary>
    Public Function MessungNachVW10126GK(ByRef cmd As Command) As String
        Return MessungEdgePoints(cmd)
    End Function
End Class

''' <summary>Generic planes through the feature centre, in the nominal hole direction or the plane direction.</summary>
Public Class ClsSchreibeGenericFeature
    ''' <summary>
    ''' Set once in the constructor.
    ''' </summary>
    Private ReadOnly CSVFeature As ClsCSVFeature

    Public Sub New(curCSVFeature As ClsCSVFeature)
        CSVFeature = curCSVFeature
    End Sub

    ''' <summary>The generic plane through the feature centre, normal to the nominal hole direction (Line.WriteGenericPlane).</summary>
    Public Function EbeneInSollLochrichtung(ByRef cmd As Command, sID As String) As Command
        ' Must run first, because m_FeatureCenter and m_FeatureNormalVector are read from the
        ' module right after.
        Initialize_GlobalObjects(CSVFeature, cmd)
        ' Only Nothing gets the next plane ID. An empty string is kept as given.
        Return New Line(m_FeatureCenter, m_FeatureNormalVector).ToLocalCoordinates(cmd).WriteGenericPlane(cmd, If(sID, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)))
    End Function

    Public Function EbeneInRichtungEbene(ByRef cmd As Command) As String
        Initialize_GlobalObjects(CSVFeature, cmd)
        ' The centre and the plane normal are converted against cmd, and the input list is empty.
        ' Returns the ID of the new plane.
        Return Schreibe_CONST_FEATURE_2(cmd, OBTYPE.CO_FEATURE, m_FeatureCenter.ToLocalCoordinates(cmd), m_PlaneNormalVector.ToLocalCoordinates(cmd), New List(Of String), CSVFeature.ArmAssignment, GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE), CSVFeature, Nothing, False).ID
    End Function
End Class

End Namespace
