' Empty code-behind class; nothing is defined here beyond the class.
Imports Common.ProcessINSFile
Imports Common.PCDWrapper

Public Class UcVWContourPoint
End Class
