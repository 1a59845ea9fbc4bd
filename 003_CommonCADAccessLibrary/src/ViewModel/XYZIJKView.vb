Namespace ViewModel
''' <summary>
''' Adds the direction components I, J and K to the inherited point. Values are stored as given,
''' with no normalization, and each set raises PropertyChanged even when unchanged.
''' </summary>
Public Class XYZIJKView
    Inherits XYZView

#Region "Properties"

#Region "Private"

    'Vector
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _I As Double
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _J As Double
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _K As Double

#End Region 'Private

#End Region 'Properties

#Region "Constructors"


#End Region 'Constructors


#Region "Public Properties"

    ''' <summary>
    ''' Componente of Vector in X direction
    ''' </summary>
    Public Property I As Double
        Get
            Return _I
        End Get
        Set(value As Double)
            _I = value
            OnPropertyChanged("I")
        End Set
    End Property

    ''' <summary>
    ''' Componente of Vector in Y direction
    ''' </summary>
    Public Property J As Double
        Get
            Return _J
        End Get
        Set(value As Double)
            _J = value
            OnPropertyChanged("J")
        End Set
    End Property

    ''' <summary>
    ''' Componente of Vector in Z direction
    ''' </summary>
    Public Property K As Double
        Get
            Return _K
        End Get
        Set(value As Double)
            _K = value
            OnPropertyChanged("K")
        End Set
    End Property


#End Region 'Public Properties

#Region "Public Functions"
#End Region 'Public Functions


End Class
End Namespace
