Namespace ViewModel_TreeView

    ''' <summary>
    ''' Tree node for the start of a subroutine.
    ''' </summary>
    Public Class ViewModel_START_SUBROUTINE
        Inherits ViewModel_PCDCommand_Base

        Public Sub New()
        End Sub

    End Class

End Namespace
