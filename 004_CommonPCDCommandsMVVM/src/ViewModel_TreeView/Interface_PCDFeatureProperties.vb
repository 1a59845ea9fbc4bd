Namespace ViewModel_TreeView

    ''' <summary>
    ''' Marks the property sheet of a feature (such as ViewModel_AutoCone) for a property grid.
    ''' </summary>
    Public Interface Interface_PCDFeatureProperties
    End Interface

End Namespace
