Imports System.Windows.Controls
Public Class UcFeatureBasicDimension
    ''' <summary>
    ''' The seven axis check boxes stay Nothing until InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
