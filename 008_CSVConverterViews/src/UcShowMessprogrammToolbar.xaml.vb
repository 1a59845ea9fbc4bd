''' <summary>
''' Code-behind for the XAML x:Class; namespace and name must match it.
''' </summary>
Public Class UcShowMessprogrammToolbar
End Class
