Namespace Enumerations

    ''' <summary>How the CAD points list is grouped.</summary>
    Public Enum ENUM_GROUP_CADPOINTS
        OFF
        CAD_HANDLE_PARTINSTANCE
        CAD_HANDLE_SEQUENCE
        CAD_POLYLINE_INDEX
        ISPOINT_ON_AUTOMOVELINE
        ISPOINT_ON_AUTOMOVELINE_OFINTEREST
    End Enum

    ''' <summary>Which CAD points the list shows.</summary>
    Public Enum ENUM_CADPOINTS_FILTER
        ALL
        NEEDED
        AUTOMOVE
    End Enum

    ''' <summary>The CAD operation run on the feature.</summary>
    Public Enum ENUM_CAD_OPERATION
        CADProjectPoint
        CADSlice
        CADSliceEx
        CadCollectionSlice
        CadCollectionSliceEx
        CADIntersectLine
        CADIntersectPlane
        CADModelFilename
    End Enum

    ''' <summary>How a point was found on the CAD model or what was done with it.</summary>
    Public Enum ENUM_POINTSTATUS
        UNKNOWN
        SLICECUT_POINT
        HIGHEST_POINT
        COMPUTED_POINT
        FOUND_BYDISTANCE
        MISSING_R1RUNOUTPOINT
        MISSING_R2RUNOUTPOINT
        ON_BERRIT
        ON_BORDER
        ON_FLAT_SURFACE
        UPDATE_DONE
        USED_TO_FIND_R1RUNOUTPOINT
        AA_EXEEDS_MAX_ANGLE
        AA_EXEEDS_SEARCHDISTANCE
        AA_INTERSECTED
    End Enum

    Public Enum ENUM_STATUS_RUNOUTPOINT
        UNKNOWN
        IS_FOUND_ON_CAD
        IS_PIERCED_AT_FEATURE_LOCATION
    End Enum

    Public Enum ENUM_PROBLEM_STATUS_RUNOUTPOINT
        RUNOUTPOINT_FROM_AUTOMATION_IS_ZERO
        RUNOUTPOINT_IS_INCORRECT
    End Enum

    ''' <summary>Whether the ESF feature can be updated from the CAD points.</summary>
    Public Enum ENUM_UPDATE_STATUS
        UNKNOWN
        CAN_UPDATE
        CANNOT_UPDATE
        SHOULD_UPDATE
        MISSING_RUNOUTPOINT_R1
        MISSING_RUNOUTPOINT_R2
        MORETHANONE_RUNOUTPOINT_1
    End Enum

    ''' <summary>Search direction along a vector.</summary>
    Public Enum ENUM_DIRECTION
        PLUS
        MINUS
    End Enum

End Namespace
