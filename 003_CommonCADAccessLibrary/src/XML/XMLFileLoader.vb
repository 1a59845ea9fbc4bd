' Keeps the file path passed to the constructor in a private field.
Namespace XML

  Partial Public Class XMLFileLoader
    Implements IXMLFileLoader

    Private _filePath As String

    Public Sub New(filePath As String)
      _filePath = filePath
    End Sub

  End Class

End Namespace
