#If NETFRAMEWORK Then
Partial Public Class ClsStatusBarInfo
    ''' <summary>
    ''' Whether the status bar's progress part is shown (WPF, so .NET Framework only).
    ''' </summary>
    Public Property Visibility As System.Windows.Visibility
    ''' <summary>The state of the status bar's first progress bar.</summary>
    Public Property ProgressbarOne As New ClsProgressbar
    ''' <summary>The state of the status bar's second progress bar.</summary>
    Public Property ProgressbarTwo As New ClsProgressbar
    ''' <summary>The mouse cursor the window shows while the work runs.</summary>
    Public Property Cursor As System.Windows.Input.Cursor
End Class

''' <summary>One progress bar's state as a report carries it.</summary>
Public Class ClsProgressbar
    Public Property Text As String
    Public Property Visibility As System.Windows.Visibility
    Public Property IsIndeterminate As Boolean
    Public Property Maximum As Double
    Public Property Value As Double
End Class
#End If
