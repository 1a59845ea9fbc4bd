' A user control whose constructor only loads its XAML-defined layout.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcCADPointsToolbar
    Inherits UserControl

    ''' <summary>
    ''' Anything added here must follow InitializeComponent to reach named elements.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
