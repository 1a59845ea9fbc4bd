' Copies the four integer identifiers of a PCDLRN.CadHandle into bindable properties, so the
' handle can be shown and edited in a WPF view. Values are read once in the constructor; later
' edits change only this copy and are never written back to the handle.
Imports System.ComponentModel
Imports System.Windows

Namespace ViewModel
Public Class CadHandleView
    Implements INotifyPropertyChanged

#Region "Declarations"
    Protected _PartInstanceId As Integer
    Protected _SubCadId As Integer
    Protected _CadSequence As Integer

    Protected _Collection As Integer
#End Region

#Region "ctor"
    Public Sub New(_CadHandle As PCDLRN.CadHandle)
        Try
            ' Assigns the backing fields directly rather than the properties, so no
            ' PropertyChanged events fire during construction.
            _CadSequence = _CadHandle.CadSequence
            _Collection = _CadHandle.Collection
            _PartInstanceId = _CadHandle.PartInstanceId
            _SubCadId = _CadHandle.SubCadId
        Catch ex As Exception
            ' On failure, fields read before the exception keep their values and the rest stay 0,
            ' so the object still exists with partial data.
            MessageBox.Show(ex.Message, "CadHandleView - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region

#Region "Properties"
    Public Property PartInstanceId As Integer
        Get
            Return _PartInstanceId
        End Get
        Set(value As Integer)
            ' Changes only the local copy; the PCDLRN handle passed to the constructor is not
            ' updated.
            _PartInstanceId = value
            OnPropertyChanged("PartInstanceId")
        End Set
    End Property
    Public Property SubCadId As Integer
        Get
            Return _SubCadId
        End Get
        Set(value As Integer)
            _SubCadId = value
            OnPropertyChanged("SubCadId")
        End Set
    End Property
    Public Property CadSequence As Integer
        Get
            Return _CadSequence
        End Get
        Set(value As Integer)
            _CadSequence = value
            OnPropertyChanged("CadSequence")
        End Set
    End Property
    Public Property Collection As Integer
        Get
            Return _Collection
        End Get
        Set(value As Integer)
            _Collection = value
            OnPropertyChanged("Collection")
        End Set
    End Property
#End Region

#Region "Notify property Changed Events"
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        ' Raising with no subscribers does nothing; bound views rely on the exact property-name
        ' string.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
End Namespace
