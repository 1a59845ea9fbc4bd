''' <summary>
''' Loader of the settings file CADAccessSettings.xml in the user's application data
''' (ClsCADAccessSettings.GetFilename); the setters save back to FilePath.
''' </summary>
Public Class XMLSettingsReader
    Inherits XML.XMLFileLoader

    Public Sub New()
        MyBase.New(ClsCADAccessSettings.GetFilename())
    End Sub

    ''' <summary>
    ''' The settings in the file, or the defaults when there is none.
    ''' </summary>
    Public Function GetSettings() As ClsCADAccessSettings
        Return ClsCADAccessSettings.XmlDeserialize(FilePath)
    End Function
End Class
