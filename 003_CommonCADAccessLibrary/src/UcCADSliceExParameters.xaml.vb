' A user control whose code-behind only loads its XAML markup.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcCADSliceExParameters
    Inherits UserControl

    ''' <summary>
    ''' The XAML elements are built here and nowhere else in this class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
