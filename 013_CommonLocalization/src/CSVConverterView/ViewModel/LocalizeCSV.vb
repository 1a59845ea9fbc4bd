Namespace CSVConverterView.ViewModel
    ''' <summary>
    ''' The localized texts of the CSV converter, handed to the CSV feature collection that reads a
    ''' file. The texts themselves are in ResourceCSVConverter.
    ''' </summary>
    Public Class LocalizeCSV
    End Class
End Namespace
