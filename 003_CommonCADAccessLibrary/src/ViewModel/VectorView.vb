' Wraps a Vektor3 for data binding and reports each change in two ways: PropertyChanged for bound
' views, and VectorChanged, whose arguments carry the vector before and after the change plus the
' name of the property that changed. Assigning Vector swaps in a whole new object and notifies for
' Vector, I, J and K. Setting I, J or K changes the current object in place, after first copying
' it so the old values are still available to handlers.
Imports Common.Math.WAI

Namespace ViewModel
Public Class VectorView
    Implements System.ComponentModel.INotifyPropertyChanged


#Region "Public event"


    Public Event VectorChanged As EventHandler(Of VectorChangedEventArgs)

    ''' <summary>
    ''' Stores the wrapped vector. The parameterless constructor leaves it as Nothing, so Vector
    ''' must be set before I, J, K or ToString are used.
    ''' </summary>
    Public Property _Vector As Vektor3

#End Region 'Public event


#Region "Constructors"

    Public Sub New()

    End Sub

    Public Sub New(ByRef _Vector As Vektor3)
        Try
            ' This goes through the Vector setter, so PropertyChanged and VectorChanged fire
            ' during construction, before outside code can attach handlers.
            Me.Vector = _Vector

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "VectorView - Sub New(1)", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
        End Try
    End Sub

#End Region 'Constructors

#Region "Public Properties"

    Public Property Vector As Vektor3
        Get
            Return _Vector
        End Get
        Set(value As Vektor3)
            ' oldVector keeps the previous reference, not a copy, and is Nothing on the first
            ' assignment. The setter has no equality check, so every assignment raises all five
            ' notifications.
            Dim oldVector As Vektor3 = _Vector
            _Vector = value
            OnPropertyChanged("Vector")
            OnPropertyChanged("I")
            OnPropertyChanged("J")
            OnPropertyChanged("K")

            RaiseVectorChanged(oldVector, _Vector, "Vector")


        End Set
    End Property

    Public Property I As Double
        Get
            Return Vector.I
        End Get
        Set(value As Double)

            If Vector.I <> value Then
                Dim oldVector As New Vektor3(Vector.I, Vector.J, Vector.K)  ' Erstelle eine neue Instanz
                Vector.I = value
                OnPropertyChanged("I")
                RaiseVectorChanged(oldVector, Vector, "I")
            End If

        End Set
    End Property

    Public Property J As Double
        Get
            Return Vector.J
        End Get
        Set(value As Double)

            If Vector.J <> value Then
                Dim oldVector As New Vektor3(Vector.I, Vector.J, Vector.K)  ' Erstelle eine neue Instanz
                Vector.J = value
                OnPropertyChanged("J")
                RaiseVectorChanged(oldVector, Vector, "J")
            End If

        End Set
    End Property

    Public Property K As Double
        Get
            Return Vector.K
        End Get
        Set(value As Double)

            If Vector.K <> value Then
                Dim oldVector As New Vektor3(Vector.I, Vector.J, Vector.K)  ' Erstelle eine neue Instanz
                Vector.K = value
                OnPropertyChanged("K")
                RaiseVectorChanged(oldVector, Vector, "K")
            End If

        End Set
    End Property

#End Region 'Public Properties

#Region "Methodes"

    Public Overrides Function ToString() As String
        ' Produces, for example, "[1, 2, 3]"; numbers are formatted with the current culture.
        Return String.Format("[{0}, {1}, {2}]", Vector.I, Vector.J, Vector.K)
    End Function

#End Region 'Methodes

#Region "EventMethode"

    ''' <summary>
    ''' Handlers receive this VectorView as the sender.
    ''' </summary>
    Protected Overridable Sub RaiseVectorChanged(oldVector As Vektor3, newVector As Vektor3, changedProperty As String)
        RaiseEvent VectorChanged(Me, New VectorChangedEventArgs(oldVector, newVector, changedProperty))
    End Sub

#End Region 'EventMethode


#Region "INotifyPropertyChanged"


    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region 'INotifyPropertyChanged


#Region "EventArgs"

    ''' <summary>
    ''' When I, J or K changed, NewVector is the live wrapped object, so later edits show through
    ''' it, while OldVector is a separate copy.
    ''' </summary>
    Public Class VectorChangedEventArgs
        Inherits EventArgs

        Private _OldVector As Vektor3
        Private _NewVector As Vektor3
        Private _ChangedProperty As String

        Public Sub New(oldVector As Vektor3, newVector As Vektor3, changedProperty As String)
            Me.OldVector = oldVector
            Me.NewVector = newVector
            Me.ChangedProperty = changedProperty
        End Sub

        Public Property OldVector As Vektor3
            Get
                Return _OldVector
            End Get
            Set(value As Vektor3)
                _OldVector = value
            End Set
        End Property

        Public Property NewVector As Vektor3
            Get
                Return _NewVector
            End Get
            Set(value As Vektor3)
                _NewVector = value
            End Set
        End Property

        Public Property ChangedProperty As String
            Get
                Return _ChangedProperty
            End Get
            Set(value As String)
                _ChangedProperty = value
            End Set
        End Property

    End Class

#End Region 'EventArgs


End Class
End Namespace
