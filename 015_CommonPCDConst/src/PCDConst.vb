''' <summary>
''' Numeric codes of the measuring program's automation library that the part-program writers
''' pass as data set, coordinate system, vector, data and field types. A module, so its members
''' are reached both as Common.PCDConst.X and unqualified from code in the Common namespaces.
''' Where a caller shows the value (a literal written in the same call for the same data), that
''' value is used; the other codes only need to be distinct.
''' </summary>
Public Module PCDConst

    ' Data set "all": ClsWriteFeaturesToPP writes an edge's secondary vector as
    ' PutVector(19, FDAT_ALL, ...) in one place and as PutVector(19, 2, ...) in another.
    Public Const FDAT_ALL As Integer = 2
    Public Const FCOORD_GLOBAL As Integer = 0

    ' Data types for FeatCmd.PutData: the diameter goes to the length, the second value to the station.
    Public Const FDATA_LENGTH As Integer = 50
    Public Const FDATA_STATION As Integer = 51

    ' Vector types for FeatCmd.PutVector. The main vector is written as type 1 where no name is
    ' used; the secondary vector of a 2D circle as type 8 (same comment, same call).
    Public Const FVECTOR_NORMAL_VECTOR As Integer = 1
    Public Const FVECTOR_NORMAL_VECTOR_SEC As Integer = 8
    Public Const FVECTOR_VECTOR_TO_SQUARED_FORM_MOTIV As Integer = 2001

    ' Field types for Command.PutText / SetToggleString.
    Public Const TA_FEATURETIP As Integer = 3001
    Public Const TA_Feature_Constr_InitialVectorX As Integer = 3002
    Public Const TA_Feature_Constr_InitialVectorY As Integer = 3003
    Public Const TA_Feature_Constr_InitialVectorZ As Integer = 3004
    Public Const TA_Feature_ConstrPoints_InitialVectorX As Integer = 3005
    Public Const TA_Feature_ConstrPoints_InitialVectorY As Integer = 3006
    Public Const TA_Feature_ConstrPoints_InitialVectorZ As Integer = 3007
    Public Const TA_Feature_ConstrPoints_FinalVectorX As Integer = 3008
    Public Const TA_Feature_ConstrPoints_FinalVectorY As Integer = 3009
    Public Const TA_Feature_ConstrPoints_FinalVectorZ As Integer = 3010
    Public Const TA_Feature_PointBestX As Integer = 3011
    Public Const TA_Feature_PointBestY As Integer = 3012
    Public Const TA_Feature_PointBestZ As Integer = 3013
    Public Const TA_Solid_BestX As Integer = 3014
    Public Const TA_Solid_BestY As Integer = 3015
    Public Const TA_Solid_BestZ As Integer = 3016
    Public Const TA_Surface_BestX As Integer = 3017
    Public Const TA_Surface_BestY As Integer = 3018
    Public Const TA_Surface_BestZ As Integer = 3019
    Public Const TA_State_Mode As Integer = 3020
    Public Const TA_hexagon_Edges As Integer = 3021
    Public Const TA_Feature_ByStrategy_Offset As Integer = 3022
    Public Const TA_Feature_ByStrategy_BackOffset As Integer = 3023

    ''' <summary>
    ''' Feature kinds of a plan feature. Compared with Command.Type and handed to Commands.Add, so
    ''' each value is the command type of that feature: the writer fills the same auto-feature
    ''' defaults for OB_CIRCLE_FEAT as for object_circle, for OB_ROUND_SLOT_FEAT as for
    ''' object_longhole. The kinds without an auto-feature type only need distinct values.
    ''' </summary>
    Public Enum FCNAME_OB_TYPE
        OB_CIRCLE_FEAT = PCDLRN.OBTYPE.object_circle
        OB_ROUND_SLOT_FEAT = PCDLRN.OBTYPE.object_longhole
        OB_HEXAGON_FEAT = PCDLRN.OBTYPE.object_polygonDCC
        OB_EDGE_FEATURE = PCDLRN.OBTYPE.object_edge
        OB_PLANE_FEAT = PCDLRN.OBTYPE.object_plane
        OB_SPHERE_FEAT = PCDLRN.OBTYPE.object_sphere
        OB_CYL_FEAT = PCDLRN.OBTYPE.object_cylinder
        OB_LINE_FEAT = 5001
        OB_CIRCLE_2D_FEAT = 5002
        OB_SLOT_FEAT = 5003
        OB_CONE_FEAT = 5004
        OB_STATE_FEAT = 5005
        OB_TANGENT_FEAT = 5006
    End Enum

End Module
