''' <summary>
''' One progress report for a status bar: the activity text, the progress text and the progress
''' bar's value, maximum and mode. Workers hand it to an IProgress(Of ClsStatusBarInfo).
''' </summary>
Public Class ClsStatusBarInfo
    ''' <summary>Which progress bar of the status bar a report is for (several spellings of the second).</summary>
    Public Enum ENUM_PROGRESSBAR
        primaryProgressbar = 1
        ProgressbarTwo = 2
        PGB_TWO = 2
        TWO = 2
    End Enum

    Public Property Message As String
    Public Property ProgressMessage As String
    Public Property Value As Double
    ''' <summary>
    ''' Zero or less leaves the receiver's maximum as it was.
    ''' </summary>
    Public Property PGBMaximum As Double
    Public Property IsIndeterminate As Boolean
    Public Property ForProgressbar As ENUM_PROGRESSBAR = ENUM_PROGRESSBAR.primaryProgressbar
    ''' <summary>The fixed part of the activity text (e.g. "Writing automation commands for").</summary>
    Public Property MessageFix As String
    ''' <summary>The main activity text, e.g. MessageFix with the item worked on.</summary>
    Public Property Hauptaktivität As String
    ''' <summary>The item the report is about.</summary>
    Public Property AnyKindOfObject As Object
    ''' <summary>The worker that reports through this object.</summary>
    Public Property AsyncWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Reports a copy of this object with Value as the percentage of Value of Count (0 for no
    ''' items) and a maximum of 100; IsIndeterminate sets the bar's mode.
    ''' </summary>
    Public Sub ReportProgressInPercentage(ByVal Progress As IProgress(Of ClsStatusBarInfo), ByVal Value As Integer, ByVal Count As Integer, ByVal IsIndeterminate As Boolean)
        Dim Report As ClsStatusBarInfo = CType(MemberwiseClone(), ClsStatusBarInfo)
        Report.Value = If(Count > 0, Value * 100.0 / Count, 0)
        Report.PGBMaximum = 100
        Report.IsIndeterminate = IsIndeterminate
        Progress?.Report(Report)
    End Sub
End Class
