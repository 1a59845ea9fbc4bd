Imports CSVConverter.Views

''' <summary>
''' 008: hosts UcShowMessprogrammToolbar in a window.
''' </summary>
Module Example008

    ''' <summary>
    ''' Application.Run shows the window as the main window and returns only after it is closed, so
    ''' Run blocks until then.
    ''' </summary>
    Public Sub Run(args As String())
        Dim window As New Window With {.Title = "UcShowMessprogrammToolbar", .SizeToContent = SizeToContent.WidthAndHeight,
                                       .Content = New UcShowMessprogrammToolbar()}
        Dim app As New Application()
        app.Run(window)
    End Sub

End Module
