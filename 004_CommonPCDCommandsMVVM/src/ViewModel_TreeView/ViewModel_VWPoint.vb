Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel_TreeView

    ''' <summary>
    ''' One point of a VW toolkit command for display: its ID, nominal point and vector.
    ''' The command comes as a PCDLRN.Command, a ClsCommandWrapper or Nothing.
    ''' </summary>
    Public Class ViewModel_VWPoint

        Private ReadOnly _Feature As ClsVWFeature

        Public Sub New(Cmd As Object, Feature As ClsVWFeature)
            _Feature = Feature
        End Sub

        Public ReadOnly Property ID As String
            Get
                Return _Feature?.ID
            End Get
        End Property

        Public ReadOnly Property Point As Common.Math.WAI.Point
            Get
                Return _Feature?.NOM?.Point
            End Get
        End Property

        Public ReadOnly Property Vector As Common.Math.WAI.Vektor3
            Get
                Return _Feature?.NOM?.Vector
            End Get
        End Property

    End Class

End Namespace
