' Exposes one ScanHit as a read-only tree view node for data binding, linked to its parent node
' through the base class. Every property reads straight from the wrapped hit and falls back to
' zero or an empty string when no hit is held, so bindings never hit a null reference.
Imports Common.PCDWrapper.ClsBasicScanWrapper

Namespace ViewModel_TreeView

    Public Class ViewModel_ScanHit
        Inherits ViewModel_TreeView_Base

        ''' <summary>
        ''' Assigned only by the two-argument constructor; it stays Nothing after the parameterless
        ''' one.
        ''' </summary>
        Private ReadOnly _Hit As ScanHit

        ''' <summary>
        ''' Leaves the hit unset, so Index and every coordinate read 0 and DisplayText is empty.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(Hit As ScanHit, parent As ViewModel_TreeView_Base)
            MyBase.New(parent, False)
            _Hit = Hit
        End Sub

        ' --- optionale Hilfseigenschaften für Binding ---
        Public ReadOnly Property Hit As ScanHit
            Get
                Return _Hit
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return If(_Hit Is Nothing, 0, _Hit.Index)
            End Get
        End Property

        Public ReadOnly Property X As Double
            Get
                ' X through K share this pattern and return 0.0 instead of throwing when no hit is
                ' held.
                Return If(_Hit Is Nothing, 0.0, _Hit.X)
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return If(_Hit Is Nothing, 0.0, _Hit.Y)
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return If(_Hit Is Nothing, 0.0, _Hit.Z)
            End Get
        End Property

        Public ReadOnly Property I As Double
            Get
                Return If(_Hit Is Nothing, 0.0, _Hit.I)
            End Get
        End Property

        Public ReadOnly Property J As Double
            Get
                Return If(_Hit Is Nothing, 0.0, _Hit.J)
            End Get
        End Property

        Public ReadOnly Property K As Double
            Get
                Return If(_Hit Is Nothing, 0.0, _Hit.K)
            End Get
        End Property

        ' Optional: Formatierter Anzeigetext
        Public ReadOnly Property DisplayText As String
            Get
                ' The text comes from ScanHit.ToString, so its format is decided there.
                Return If(_Hit Is Nothing, String.Empty, _Hit.ToString())
            End Get
        End Property

    End Class

End Namespace
