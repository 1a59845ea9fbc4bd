Namespace ViewModel_PropertyEditor

    ''' <summary>
    ''' Property-editor entries for the X, Y and Z coordinate. Converter_ViewModelToImage picks
    ''' their axis icon by class.
    ''' </summary>
    Public Class ViewModel_Property_X
    End Class

    Public Class ViewModel_Property_Y
    End Class

    Public Class ViewModel_Property_Z
    End Class

End Namespace
