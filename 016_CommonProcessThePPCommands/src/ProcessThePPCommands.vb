''' <summary>
''' Records of commands read from or written into a part program.
''' </summary>
Public Module ProcessThePPCommands

    ''' <summary>
    ''' The unique ID of a part program command, as Command.GetUniqueID hands it out and
    ''' Commands.FindByUniqueID takes it back. Fields, so they can be passed ByRef.
    ''' </summary>
    Public Class oCmdUid
        Public Hi As Integer
        Public Lo As Integer
    End Class

    ''' <summary>One dimension command of a part program.</summary>
    Public Class oOnePPDimension
    End Class

    ''' <summary>One comment command of a part program.</summary>
    Public Class oOnePPComment
    End Class

End Module
