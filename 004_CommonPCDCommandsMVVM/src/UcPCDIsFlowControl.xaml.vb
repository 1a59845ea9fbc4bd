''' <summary>
''' Code-behind class for this control, left without any members.
''' </summary>
Public Class UcPCDIsFlowControl

End Class
