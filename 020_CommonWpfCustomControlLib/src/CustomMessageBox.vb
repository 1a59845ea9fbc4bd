''' <summary>The library's message box: shows the message with caption, buttons and icon and returns the button pressed.</summary>
Public NotInheritable Class CustomMessageBox
    Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
        Return MessageBox.Show(messageBoxText, caption, button, icon)
    End Function
End Class
