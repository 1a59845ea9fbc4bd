''' <summary>
''' The dictionary type the CAD circles are kept in (ClsWrapperCADPolyLinesOnSurface.CADCirclesDictionary).
''' </summary>
Public Class ObservableDictionary(Of TKey, TValue)
    Inherits Dictionary(Of TKey, TValue)
End Class
