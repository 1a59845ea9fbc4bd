#If NETFRAMEWORK Then
Partial Public Class ClsStatusBarInfo
    ''' <summary>
    ''' Whether the status bar's progress part is shown (WPF, so .NET Framework only).
    ''' </summary>
    Public Property Visibility As System.Windows.Visibility
End Class
#End If
