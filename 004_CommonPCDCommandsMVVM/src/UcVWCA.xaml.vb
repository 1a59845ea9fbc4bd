''' <summary>
''' Code-behind for this control; the class declares no members at all.
''' </summary>
Public Class UcVWCA
End Class
