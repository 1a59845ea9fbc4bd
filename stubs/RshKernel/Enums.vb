' STAND-IN for the outside RshKernel SDK (enumerations). Only the names the project uses; the
' values are the stand-in's own, except where the project's code fixes them (see the comments).
Namespace RshKernel.Feature

    Public Enum MComputationMethod
        VWMM_CM_FROM_MEASID = 1
    End Enum

    ''' <summary>
    ''' Keys of the tolerance settings. The project passes them as integer literals and names no
    ''' member; an Enum needs one.
    ''' </summary>
    Public Enum MSettingKey
        VWMP_TOL_X = 3
    End Enum

End Namespace

Namespace RshKernel.Feature.VWMM

    Public Enum MProcessingName
        VWMM_PM_SP_3D = 1
        ''' <summary>
        ''' 2: the BFC import compares the feature type with the literal 2 for a projection point.
        ''' </summary>
        VWMM_PM_XPL_PROJECTION = 2
        VWMM_PM_2EDGEPIT
        VWMM_PM_2FLATEDGE
        VWMM_PM_2PEAKEDGE
        VWMM_PM_2PEAKPIT
        VWMM_PM_BLOCK_CIRCLE
        VWMM_PM_BLOCK_RSL
        VWMM_PM_BLOCK_SQS
        VWMM_PM_CIRCLE_BL_COMBI
        VWMM_PM_COMPASS
        VWMM_PM_CONE_AXIS
        VWMM_PM_CONE_AXIS_DB
        VWMM_PM_CYL_AXIS
        VWMM_PM_CY_BL
        VWMM_PM_EDGE_DETECTION_DIRECTION
        VWMM_PM_ELLIPSE_BLOCK
        VWMM_PM_ELLIPSE_CENTER
        VWMM_PM_ELLIPSE_FOCI
        VWMM_PM_FF_CIRCLE
        VWMM_PM_FF_RSL
        VWMM_PM_FF_SQS
        VWMM_PM_LSC
        VWMM_PM_LSRS
        VWMM_PM_LSRS_MLAREF
        VWMM_PM_MULTIPOINTS
        VWMM_PM_PEAK_DETECTION_DIRECTION
        VWMM_PM_PIT_DETECTION_DIRECTION
        VWMM_PM_PPOLAR
        VWMM_PM_RPOLYGON
        VWMM_PM_RPOLYGON_BL
        VWMM_PM_RPOLYGON_DB
        VWMM_PM_SPHERE_CENTERPOINT
        VWMM_PM_SPOT_LENS
        VWMM_PM_SURFACE_EDGE
        VWMM_PM_SURFACE_PEAK
        VWMM_PM_WEIGHTED_CIRCLE
    End Enum

    ''' <summary>
    ''' Input slots of an extended surface point.
    ''' </summary>
    Public Enum MSurfacePointTypeId
        VWMM_PM_CONTOUR_START
        VWMM_PM_CONTOUR_END
        VWMM_SP_2DLINECUT
        VWMM_SP_CONTACT_POINT_1
        VWMM_SP_CONTACT_POINT_2
        VWMM_SP_CONTACT_POINT_CORNER
        VWMM_SP_CONTACT_POINT_CORNER_PLAN
        VWMM_SP_CONTACT_POINT_CORNER_TANGENTE
        VWMM_SP_CUTTING_POINT
        VWMM_SP_EDGEMIDPT
        VWMM_SP_FORMA_3D
        VWMM_SP_FORMB_3D
        ''' <summary>
        ''' The section plane is the second form input: the project writes it under this name and
        ''' reads it back under VWMM_SP_FORMB_3D.
        ''' </summary>
        VWMM_SECTION_PLANE = VWMM_SP_FORMB_3D
        VWMM_SP_FORMING_POINT
        VWMM_SP_MIDDLE_POINT
        VWMM_SP_MIDDLE_POINT_RENAME
        VWMM_SP_MIDDLE_TANGENT_POINT_RENAME
        VWMM_SP_TANGENT_POINT
        VWMM_SP_TANGENT_POINT_RENAME
    End Enum

End Namespace
