Namespace WinWrapper
    ''' <summary>
    ''' Short names for the CAD options of the measuring program; each member carries the value of
    ''' the PCDLRN member it stands for, so it can be passed where PCDLRN expects its own enum.
    ''' </summary>
    Public Class Enums
        Public Enum ENUM_CAD_GEOMETRY_FILTER_FLAGS
            SURFACE = PCDLRN.ENUM_CAD_GEOMETRY_FILTER_FLAGS.SURFACE
        End Enum

        Public Enum ENUM_CAD_VECTOR_OPTION
            SURFACE_VECTOR = PCDLRN.ENUM_CAD_VECTOR_OPTION.SURFACE_VECTOR
            EDGE_VECTOR = PCDLRN.ENUM_CAD_VECTOR_OPTION.CAD_RETURN_NORMAL_TO_CURVES
        End Enum

        Public Enum ENUM_CAD_SURFACE_BOUNDARY_OPTION
            NO_BOUNDARY = PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.NO_BOUNDARY
            BOUNDARY = PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.CAD_CHECK_SURFACE_BOUNDARY
            SURFACE_AND_BOUNDARY = PCDLRN.ENUM_CAD_SURFACE_BOUNDARY_OPTION.SURFACE_BOUNDARY_OPTIONS_ALL
        End Enum

        Public Enum ENUM_CAD_LINE_INTERSECT_FLAGS
            Clipped = PCDLRN.ENUM_CAD_LINE_INTERSECT_FLAGS.Clipped
        End Enum

        Public Enum ENUM_CAD_RESULT
            HIT = PCDLRN.ENUM_CAD_RESULT.HIT
        End Enum
    End Class
End Namespace
