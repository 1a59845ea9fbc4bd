Imports System.Windows.Controls
''' <summary>
''' Must match x:Class in the XAML, or InitializeComponent will not resolve.
''' </summary>
Public Class UcFeatureBasicComments
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
