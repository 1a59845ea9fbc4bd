' A user control with all appearance and content declared in its XAML.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcCADInfoHole
    Inherits UserControl

    ''' <summary>
    ''' Code that touches named elements must come after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
