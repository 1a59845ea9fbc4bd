' Holds no settings; it only provides PropertyChanged notification for a project-point view, and
' no property here raises it.
Imports System.ComponentModel

Namespace ViewModel

    Public Class OperationProjectPointView
        Implements INotifyPropertyChanged

        Public Sub New()

        End Sub

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
