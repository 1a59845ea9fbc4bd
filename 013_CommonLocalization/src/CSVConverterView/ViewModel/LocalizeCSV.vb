Imports Common.Localization.CSVKonverter.Resources

Namespace CSVConverterView.ViewModel
    ''' <summary>
    ''' The localized texts of the CSV converter, handed to the CSV feature collection that reads a
    ''' file. The texts themselves are in ResourceCSVConverter.
    ''' </summary>
    Public Class LocalizeCSV

        Public ReadOnly Property Activity As New ActivityTexts
        Public ReadOnly Property Message As New MessageTexts

        ''' <summary>What the program is doing, for the status bar.</summary>
        Public Class ActivityTexts
            Public ReadOnly Property Ready As String
                Get
                    Return ResourceCSVConverter.Activity_Ready
                End Get
            End Property
            Public ReadOnly Property Activity_WritingAutomationCommandsFor As String
                Get
                    Return ResourceCSVConverter.Activity_WritingAutomationCommandsFor
                End Get
            End Property
        End Class

        ''' <summary>Messages, captions and questions shown to the user.</summary>
        Public Class MessageTexts
            Public ReadOnly Property Activity_AutoInsertMovesFromCSVConverter As String
                Get
                    Return ResourceCSVConverter.Activity_AutoInsertMovesFromCSVConverter
                End Get
            End Property
            Public ReadOnly Property Caption_ErrorDuringImport As String
                Get
                    Return ResourceCSVConverter.Caption_ErrorDuringImport
                End Get
            End Property
            Public ReadOnly Property Error_FeatureCannotBeWritten As String
                Get
                    Return ResourceCSVConverter.Error_FeatureCannotBeWritten
                End Get
            End Property
            Public ReadOnly Property Question_DoYouWantToContinue As String
                Get
                    Return ResourceCSVConverter.Question_DoYouWantToContinue
                End Get
            End Property
        End Class

    End Class
End Namespace
