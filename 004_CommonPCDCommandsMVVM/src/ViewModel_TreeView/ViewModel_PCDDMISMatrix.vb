Namespace ViewModel_TreeView

    ''' <summary>
    ''' An alignment matrix for display: its offset and its three axes.
    ''' </summary>
    Public Class ViewModel_PCDDMISMatrix
        Inherits ViewModel_TreeView_Base

        ''' <summary>
        ''' May be Nothing; every property below then returns Nothing through the null-conditional
        ''' operator instead of throwing.
        ''' </summary>
        Private ReadOnly _Matrix As PCDLRN.DmisMatrix

        Public Sub New(Matrix As PCDLRN.DmisMatrix, parent As ViewModel_TreeView_Base)
            ' Made without lazy loading, so the node holds no dummy child and expanding it never
            ' runs LoadChildren.
            MyBase.New(parent, False)
            _Matrix = Matrix
        End Sub

        Public ReadOnly Property Offset As PCDLRN.PointData
            Get
                ' The offset and each axis are read from the matrix on every get, not stored in
                ' this node.
                Return _Matrix?.Offset
            End Get
        End Property

        Public ReadOnly Property PrimaryAxis As PCDLRN.PointData
            Get
                Return _Matrix?.PrimaryAxis
            End Get
        End Property

        Public ReadOnly Property SecondaryAxis As PCDLRN.PointData
            Get
                Return _Matrix?.SecondaryAxis
            End Get
        End Property

        Public ReadOnly Property TertiaryAxis As PCDLRN.PointData
            Get
                Return _Matrix?.TertiaryAxis
            End Get
        End Property

    End Class

End Namespace
