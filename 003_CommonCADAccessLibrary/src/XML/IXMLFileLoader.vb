Namespace XML

  ''' <summary>
  ''' A loader bound to one XML file.
  ''' </summary>
  Public Interface IXMLFileLoader
    ReadOnly Property FilePath As String
  End Interface

  Partial Public Class XMLFileLoader
    Public ReadOnly Property FilePath As String Implements IXMLFileLoader.FilePath
      Get
        Return _filePath
      End Get
    End Property
  End Class

End Namespace
