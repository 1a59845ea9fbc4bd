' Code-behind class for this control, declared without any members.
Imports Common.ProcessINSFile

Public Class UcVW_IDAndSafePoint
End Class
