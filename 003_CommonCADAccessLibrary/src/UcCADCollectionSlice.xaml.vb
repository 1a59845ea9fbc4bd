' A user control whose code-behind only loads its XAML-defined layout.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcCADCollectionSlice
    Inherits UserControl

    ''' <summary>
    ''' InitializeComponent builds the XAML elements, so named elements exist only after it runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
