Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile

''' <summary>
''' One line of the converter's feature list: the CSV feature or operation it shows, and what
''' became of it in the part program.
''' </summary>
Public Class ViewModelBase_Feature
    Public Property FeatureOrOperation As ICSVFeature
    Public Property ID As String
    Public Property IsMarkedForWriteIt As Boolean

    Public Property IsAlreadyPresentInPP As Boolean
    Public Property IsAlreadyPresentPartially As Boolean
    ''' <summary>The part program file that holds the written command.</summary>
    Public Property FileInfoPP As System.IO.FileInfo
    ''' <summary>Position of the written command in the part program's command list.</summary>
    Public Property IndexInPP As Integer
    Public Property UidPCDCmd As ClsUID

    Public Property IsFeatureCouldNotBeWritten As Boolean
    Public Property ReasonWhyFeatureCouldNotBeWritten As String
End Class
