Public Class UcCADPolyLineOnSurface

#Region "Constructors"

    ''' <summary>
    ''' InitializeComponent loads the XAML and must run before any other initialization.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region

End Class
