' Declares this control's code-behind class, which is left empty.
Imports Common.ProcessINSFile

Public Class UcVWPoint
End Class
