' Empty code-behind class for this control; it declares no members.
Imports System.Windows.Controls.Primitives
Imports Common.PCDWrapper

Public Class UcPCDCommands
End Class
