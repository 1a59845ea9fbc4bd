''' <summary>
''' A local implementation of PCDLRN.PointData that keeps position (X, Y, Z) and direction (I, J, K)
''' in its own fields rather than in a COM object. The properties and the XYZ and IJK methods read
''' and write those fields directly. The three-coordinate constructor leaves I, J and K at 0. The
''' copy constructor snapshots all six values, so later changes to the source are not reflected.
''' </summary>
Public Class Wrapper_PCDPointData
    Implements PCDLRN.PointData

    Private _data As PCDLRN.PointData

    Protected _I As Double
    Protected _J As Double
    Protected _K As Double

    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)

        Me._X = X
        Me._Y = Y
        Me._Z = Z

    End Sub

    ''' <summary>
    ''' CurData must not be Nothing, because reading its X throws a NullReferenceException
    ''' otherwise.
    ''' </summary>
    Public Sub New(CurData As PCDLRN.PointData)

        Me._X = CurData.X
        Me._Y = CurData.Y
        Me._Z = CurData.Z

        Me._I = CurData.I
        Me._J = CurData.J
        Me._K = CurData.K

    End Sub


    Public Property I As Double Implements PCDLRN.IPoint.I
        Get
            Return Me._I
        End Get
        Set(value As Double)
            Me._I = value
        End Set

    End Property
    Public Sub IJK(I As Double, J As Double, K As Double) Implements PCDLRN.IPoint.IJK
        Me._I = I
        Me._J = J
        Me._K = K
    End Sub
    Public Property J As Double Implements PCDLRN.IPoint.J
        Get
            Return Me._J
        End Get
        Set(value As Double)
            Me._J = value
        End Set
    End Property
    Public Property K As Double Implements PCDLRN.IPoint.K
        Get
            Return Me._K
        End Get
        Set(value As Double)
            Me._K = value
        End Set
    End Property
    Public Property X As Double Implements PCDLRN.IPoint.X
        Get
            Return Me._X
        End Get
        Set(value As Double)
            Me._X = value
        End Set
    End Property
    Public Sub XYZ(X As Double, Y As Double, Z As Double) Implements PCDLRN.IPoint.XYZ
        Me._X = X
        Me._Y = Y
        Me._Z = Z
    End Sub
    Public Property Y As Double Implements PCDLRN.IPoint.Y
        Get
            Return Me._Y
        End Get
        Set(value As Double)
            Me._Y = value
        End Set
    End Property
    Public Property Z As Double Implements PCDLRN.IPoint.Z
        Get
            Return Me._Z
        End Get
        Set(value As Double)
            Me._Z = value
        End Set
    End Property


End Class
