' Holds an X, Y, Z coordinate of doubles. Each setter stores the value in a protected backing
' field and then raises PropertyChanged with that property's name, so bound views refresh that one
' component.
Imports System.ComponentModel
Namespace ViewModel
Public Class XYZView
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        ' RaiseEvent does nothing when no handler is attached. Derived classes can override this
        ' method to add handling.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _X As Double
    Public Property X As Double
        Get
            Return Me._X
        End Get
        Set(Value As Double)
            Me._X = Value
            ' The event fires after the store, so handlers reading X see the new value. It is
            ' raised even when the value is unchanged.
            OnPropertyChanged("X")
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Y As Double
    Public Property Y As Double
        Get
            Return Me._Y
        End Get
        Set(Value As Double)
            Me._Y = Value
            OnPropertyChanged("Y")
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Z As Double
    Public Property Z As Double
        Get
            Return Me._Z
        End Get
        Set(Value As Double)
            Me._Z = Value
            OnPropertyChanged("Z")
        End Set
    End Property

End Class
End Namespace
