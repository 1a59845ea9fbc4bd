' Holds the state of a WPF progress bar as bindable properties: indeterminate mode, visibility,
' range and current value. Each setter stores the new value and then raises PropertyChanged with
' the property's name, so a bound control re-reads it through the getter. A new bar starts hidden,
' with range and value all zero.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace ViewModel
Public Class ViewModel_ProgressBar
    Implements INotifyPropertyChanged

    Protected _IsIndeterminate As Boolean
    Protected _Visibility As System.Windows.Visibility = Nothing
    ''' <summary>
    ''' Minimum, Maximum and Value start at 0 and are stored with no range check, so keeping Minimum
    ''' ≤ Value ≤ Maximum is up to the caller; for example, Value 150 with Maximum 100 is kept as
    ''' given.
    ''' </summary>
    Protected _Minimum As System.Double
    Protected _Maximum As System.Double
    Protected _Value As System.Double

#Region "Constructor"
    Sub New()
        Try
            ' Replaces the field default, so a new bar stays hidden until a caller sets
            ' Visibility.
            _Visibility = Visibility.Hidden
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_StatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub
#End Region


    Public Property IsIndeterminate() As Boolean
        Get
            Return Me._IsIndeterminate
        End Get
        Set(ByVal _Value As Boolean)
            Me._IsIndeterminate = _Value
            ' Raised on every set, even when the new value equals the old one.
            OnPropertyChanged("IsIndeterminate")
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

    Public Property Minimum() As System.Double
        Get
            Return Me._Minimum
        End Get
        Set(ByVal _Value As System.Double)
            Me._Minimum = _Value
            OnPropertyChanged("Minimum")
        End Set
    End Property

    Public Property Maximum() As System.Double
        Get
            Return Me._Maximum
        End Get
        Set(ByVal _Value As System.Double)
            Me._Maximum = _Value
            OnPropertyChanged("Maximum")
        End Set
    End Property

    Public Property Value() As System.Double
        Get
            Return Me._Value
        End Get
        Set(ByVal _Value As System.Double)
            Me._Value = _Value
            OnPropertyChanged("Value")
        End Set
    End Property

#Region "Implement INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        ' With no subscribers RaiseEvent does nothing and throws nothing, so properties can be set
        ' before any binding attaches.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

End Namespace
