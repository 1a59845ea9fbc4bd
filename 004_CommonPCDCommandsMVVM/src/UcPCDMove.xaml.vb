' Empty code-behind class for this control; it holds no members.
Imports Common.PCDWrapper
Imports Common.PCDCommandsMVVM.ViewModel_TreeView.BEMApplayer.C_Move

Public Class UcPCDMove
End Class
