Imports System.Windows.Controls
Public Class UcFeatureBasicOthers
    ''' <summary>
    ''' Grid_Others can only be used by name after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
