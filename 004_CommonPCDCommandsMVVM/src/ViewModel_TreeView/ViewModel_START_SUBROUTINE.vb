Imports Common.PCDWrapper

Namespace ViewModel_TreeView

    ''' <summary>
    ''' Tree node for the start of a subroutine.
    ''' </summary>
    Public Class ViewModel_START_SUBROUTINE
        Inherits ViewModel_PCDCommand_Base

        Public Sub New()
        End Sub

        Public Sub New(_wPCDCmd As ClsCommandWrapper, parent As ViewModel_TreeView_Base)
            MyBase.New(_wPCDCmd, parent)
        End Sub

    End Class

End Namespace
