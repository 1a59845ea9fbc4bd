''' <summary>
''' One progress report for a status bar: the activity text, the progress text and the progress
''' bar's value, maximum and mode. Workers hand it to an IProgress(Of ClsStatusBarInfo).
''' </summary>
Public Class ClsStatusBarInfo
    Public Property Message As String
    Public Property ProgressMessage As String
    Public Property Value As Double
    ''' <summary>
    ''' Zero or less leaves the receiver's maximum as it was.
    ''' </summary>
    Public Property PGBMaximum As Double
    Public Property IsIndeterminate As Boolean
End Class
