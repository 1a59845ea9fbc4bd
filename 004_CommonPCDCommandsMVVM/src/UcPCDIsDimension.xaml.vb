' Declares this control's code-behind class, which has no members.
Imports Common.PCDWrapper

Public Class UcPCDIsDimension

End Class
