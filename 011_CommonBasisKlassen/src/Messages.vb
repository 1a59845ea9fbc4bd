Namespace Messages
    ''' <summary>
    ''' Message that asks the status bar to show the given progress report.
    ''' </summary>
    Public Class UpdateStatusBarMessage
        Public ReadOnly Property Value As ClsStatusBarInfo

        Public Sub New(value As ClsStatusBarInfo)
            Me.Value = value
        End Sub
    End Class
End Namespace
