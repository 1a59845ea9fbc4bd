' Empty code-behind class; this control adds no code of its own.
Imports Common.ProcessINSFile

Public Class UcPCDIsLocationAxis
End Class
