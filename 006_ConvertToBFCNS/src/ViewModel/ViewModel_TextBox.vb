' Holds bindable state for a single text element, its text and its visibility; each setter raises
' PropertyChanged with the property's name. A new instance is visible, and its text is Nothing
' until set.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace ViewModel
Public Class ViewModel_TextBox
    Implements INotifyPropertyChanged

    Protected _Text As String
    Protected _Visibility As System.Windows.Visibility = Nothing

#Region "Constructor"
    Sub New()
        Try
            _Visibility = Visibility.Visible
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub
#End Region

    Public Property Text() As String
        Get
            Return Me._Text
        End Get
        Set(ByVal _Value As String)
            ' No trimming or null check is done: Nothing and empty strings are stored as given,
            ' and the event fires on every set.
            Me._Text = _Value
            OnPropertyChanged("Text")
        End Set
    End Property

    Public Property Visibility() As System.Windows.Visibility
        Get
            Return Me._Visibility
        End Get
        Set(ByVal _Value As System.Windows.Visibility)
            Me._Visibility = _Value
            OnPropertyChanged("Visibility")
        End Set
    End Property

#Region "Implement INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

End Namespace
