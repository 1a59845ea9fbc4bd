''' <summary>
''' State shared by the library: the measuring program and its part program as the last
''' connection found them, and the aliases of temporary IDs used while commands are copied.
''' </summary>
Public Module Module_PublicProperties
    Public m_PCD As PCDLRN.Application
    Public m_PP As PCDLRN.PartProgram
    Public _ListAliasesForTempIDs As New List(Of String)
End Module
