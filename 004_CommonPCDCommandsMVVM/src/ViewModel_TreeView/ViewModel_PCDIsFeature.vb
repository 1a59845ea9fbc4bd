Imports Common.PCDWrapper

Namespace ViewModel_TreeView

    ''' <summary>
    ''' Tree node for a feature command. An auto cone also gets its property sheet.
    ''' </summary>
    Public Class ViewModel_PCDIsFeature
        Inherits ViewModel_PCDCommand_Base

        Public Sub New()
        End Sub

        Public Sub New(_wPCDCmd As ClsCommandWrapper, parent As ViewModel_TreeView_Base)
            MyBase.New(_wPCDCmd, parent)
        End Sub

        ''' <summary>
        ''' A ViewModel_AutoCone for an auto cone, Nothing for every other feature.
        ''' </summary>
        Public ReadOnly Property FeatureProperties As Interface_PCDFeatureProperties
            Get
                If wPCDCmd Is Nothing OrElse wPCDCmd.Type <> PCDLRN.OBTYPE.Auto_Adjust_Cone Then Return Nothing
                Return New ViewModel_AutoCone(PCDCmd.FeatureCommand)
            End Get
        End Property

    End Class

End Namespace
