Imports System.Windows

Namespace ViewModel
''' <summary>
''' Create a PlaneView from a String of any View.
''' Useful for displaying in an Observable Collection
''' </summary>

Public Class PlaneView
    Inherits VectorPointBaseView


    ''' <summary>
    '''  Copy Constructor
    ''' </summary>
    ''' <param name="ID"></param>
    ''' <param name="dX"></param>
    ''' <param name="dY"></param>
    ''' <param name="dZ"></param>

    ''' <param name="dI"></param>
    ''' <param name="dJ"></param>
    ''' <param name="dK"></param>

    Sub New(ByVal ID As String, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dI As Double, ByVal dJ As Double, ByVal dK As Double)
        ' The fields are set one at a time. If a setter throws, the message is shown, construction
        ' still finishes, and the later fields keep their defaults, so the object can be only
        ' partly filled.
        Try
            Name = ID
            X = dX
            Y = dY
            Z = dZ
            I = dI
            J = dJ
            K = dK
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PlaneView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


    End Sub

End Class
End Namespace
