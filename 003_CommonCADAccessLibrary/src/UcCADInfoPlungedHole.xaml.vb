' A user control whose code-behind adds nothing beyond loading its XAML layout.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcCADInfoPlungedHole
    Inherits UserControl

    ''' <summary>
    ''' Named XAML elements are created only once InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
