Imports System.ComponentModel
Imports PCDLRN
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessThePPCommands.ProcessThePPCommands

''' <summary>
''' State shared by all writers of this part: the open program, the IPD templates, the
''' probe values and the coordinate systems of the feature that is being written.
''' </summary>
Public Module Module_GlobalDeclarations

    ''' <summary>
    ''' Module fields are shared by every caller in the process, so they hold the state of one
    ''' program and one feature at a time; a writer that runs later sees whatever the previous one
    ''' left here.
    ''' </summary>
    Public m_Pcd As PCDLRN.Application
    Public m_Pp As PartProgram
    Public m_Cmds As Commands
    Public m_AsyncWorker As BackgroundWorker
    Public m_XMLTextWriter As System.Xml.XmlTextWriter

    ''' <summary>
    ''' These are declared without New, so each template stays Nothing until some code assigns it.
    ''' </summary>
    Public m_DefAutoLine As PCDAutoLine
    Public m_DefAutoPlane As PCDAutoPlane
    Public m_DefAutoCircle As PCDAutoCircle
    Public m_DefAutoCylinder As PCDAutoCylinder
    Public m_DefAutoEdge As PCDAutoEdge
    Public m_DefAutoRoundSlot As PCDAutoRoundSlot
    Public m_DefAutoSphere As PCDAutoSphere
    Public m_DefAutoSquareSlot As PCDAutoSquareSlot
    Public m_DefAutoSurfacePoint As PCDAutoSurfacePoint
    Public m_DefAutoVectorPoint As PCDAutoVectorPoint
    Public m_DefAutoPolygon As PCDAutoPolygon

    Public m_IsWriteLabels As Boolean
    Public m_IsWriteCSVGroup As Boolean
    Public m_IsXMLFileAskedFor As Boolean
    Public m_Language As String = String.Empty
    Public m_AllCSVFeatures As ClsCSVFeatures
    Public m_CSVFeaturesToWrite As ClsCSVFeatures
    Public m_ArmAssignment As ENUM_ARMASSIGNMENT

    ''' <summary>
    ''' These values default to 0 until they are set, and the two flags default to False.
    ''' </summary>
    Public m_Retract As Double
    Public m_Prehit As Double
    Public m_TheoProbeRad As Double
    Public m_IsPrehitWasSetToASmalerValue As Boolean
    Public m_IsRetractWasSetToASmalerValue As Boolean

    ''' <summary>
    ''' The matrices are Nothing until assigned, so any read before that point gets Nothing.
    ''' </summary>
    Public m_StartAlnCmd As Command
    Public m_STARTM2PKS As DmisMatrix
    Public m_CurM2PKS As DmisMatrix
    Public m_CadToPartDMISMatrix As DmisMatrix
    ''' <summary>CAD-to-part matrices of the CAD system, the feature system and the plane system.</summary>
    Public m_CADKS As DmisMatrix
    Public m_FeatureKS As DmisMatrix
    Public m_PlaneKS As DmisMatrix

    ''' <summary>
    ''' ClsSchreibeGenericFeature calls Initialize_GlobalObjects before it reads m_FeatureCenter and
    ''' the normal vectors, so reads of these fields should follow that call for the current
    ''' feature.
    ''' </summary>
    Public m_FeatureCenter As Point
    Public m_FeatureNormalVector As Vektor3
    Public m_FeatureOrientVector As Vektor3
    Public m_PlaneNormalVector As Vektor3
    Public m_PlaneOrientVector As Vektor3
    Public m_FeaturePCDLevelAxis As AXIS_TYPE
    Public m_VW_PointsForFeatureMeasurement As List(Of ClsVWEdgePoint)

    ''' <summary>
    ''' The ID strings start as String.Empty rather than Nothing.
    ''' </summary>
    Public m_IDMeasPlane As String = String.Empty
    Public m_AlignmentID_LearnMode As String = String.Empty
    Public m_AlignmentID_SL1_1 As String = String.Empty
    Public m_AlignmentID_SL1_2 As String = String.Empty
    Public m_RefAlignmentID_SL1 As String = String.Empty
    ''' <summary>
    ''' These objects are created when the module loads, so they are never Nothing unless some code
    ''' replaces them.
    ''' </summary>
    Public m_LastAlignmentUID As New ClsUID()
    Public m_PCDCmdAddedUID As New ClsUID()
    Public m_AddedFeatures As New List(Of oCmdUid)
    ''' <summary>
    ''' Defaults to False.
    ''' </summary>
    Public IsRecallThePreviousComputedMatrixes As Boolean

End Module
