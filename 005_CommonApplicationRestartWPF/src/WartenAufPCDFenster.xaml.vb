''' <summary>
''' Wait window that Main shows when the target is CSVToPCDConverter.exe.
''' </summary>
Public Class WartenAufPCDFenster

End Class
