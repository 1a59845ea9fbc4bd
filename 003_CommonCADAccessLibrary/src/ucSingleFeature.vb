''' <summary>
''' Declares a public class; this declaration contributes no members, state or behavior.
''' </summary>
Public Class ucSingleFeature

End Class
