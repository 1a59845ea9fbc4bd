''' <summary>
''' Must match x:Class in its XAML for InitializeComponent to resolve.
''' </summary>
Public Class UcPCDAlignment
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
