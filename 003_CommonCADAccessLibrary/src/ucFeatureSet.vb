''' <summary>
''' Declares a public class whose body here adds no fields, methods or events.
''' </summary>
Public Class ucFeatureSet

End Class
