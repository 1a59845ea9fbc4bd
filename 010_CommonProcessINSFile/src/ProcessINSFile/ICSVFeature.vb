' The module ProcessINSFile holds the CSV feature model. Its types are promoted to the namespace
' Common.ProcessINSFile, so Common.ProcessINSFile.X and Common.ProcessINSFile.ProcessINSFile.X name
' the same type.
Partial Public Module ProcessINSFile

    ''' <summary>
    ''' What a CSV file is read for.
    ''' </summary>
    Public Enum ENUM_OPERATION
        Import
    End Enum

    ''' <summary>
    ''' A feature or an operation of a CSV file.
    ''' </summary>
    Public Interface ICSVFeature
        Property ID As String
    End Interface

    Public Class ICSVFeatures
        Inherits List(Of ICSVFeature)
    End Class

    ''' <summary>
    ''' The company whose conventions the file follows.
    ''' </summary>
    Public Class oCSVSettings
        Public Property Firma As Common.CommonEnumerations.ENUM_COMPANIES
    End Class

    Public Class CSV_SET
        Public Property Name As String
    End Class

    Public Class CSV_TXT
        Public Property Items As New List(Of String)
    End Class

End Module
