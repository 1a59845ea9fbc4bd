#If NETFRAMEWORK Then
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace Global.Common.Presentation.StatusBarViewModel
    ''' <summary>
    ''' Bindable status bar of the host: the main activity text, the progress text and the progress
    ''' bar (WPF, so .NET Framework only).
    ''' </summary>
    Public Class ClsStatusBarPresenter
        Public Property Hauptaktivität As New ClsStatusBarItem With {.Visibility = Visibility.Visible}
        Public Property Progress As New ClsStatusBarItem With {.Text = String.Empty}
        Public Property ProgressBar As New ClsStatusBarItem With {.Visibility = Visibility.Hidden}
    End Class

    ''' <summary>One part of the status bar; every setter notifies its binding.</summary>
    Public Class ClsStatusBarItem
        Implements INotifyPropertyChanged

        Private _Text As String
        Private _Visibility As Visibility

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value : OnPropertyChanged()
            End Set
        End Property

        Public Property Visibility As Visibility
            Get
                Return _Visibility
            End Get
            Set(value As Visibility)
                _Visibility = value : OnPropertyChanged()
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Sub OnPropertyChanged(<CallerMemberName> Optional name As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub
    End Class
End Namespace
#End If
