' A user control with no behaviour in code beyond loading its XAML layout.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class UcOperationCADSlice
    Inherits UserControl

    ''' <summary>
    ''' Named elements exist only after InitializeComponent returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
