' Extends a feature with a list of child features. The command-wrapper constructor fills the
' inherited values first and then starts an empty list. The parameterless constructor, which the
' XML serializer also uses, leaves PCDFeatures Nothing until it is assigned.
Imports System.Windows
Imports Common.Math
Imports Common.PCDWrapper

<Serializable()>
Public Class ClsPCDFeatureSet
    Inherits ClsPCDFeature

#Region ".. Constructor .."
    Public Sub New()

    End Sub

    Public Sub New(ByVal _WCmd As ClsCommandWrapper)
        MyBase.New(_WCmd)
        Dim _Caption = $"{ConstClassName} - Sub New(2)"
        Try
            ' Runs after the base constructor, even when that constructor caught an error.
            Me._PCDFeatures = New List(Of ClsPCDFeature)

        Catch ex As Exception
            MessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

#End Region

    Public Property PCDFeatures As List(Of ClsPCDFeature)
        Get
            Return _PCDFeatures
        End Get
        Set(value As List(Of ClsPCDFeature))
            _PCDFeatures = value
        End Set
    End Property

#Region ".. private variables .."
    Private Const ConstClassName As String = "ClsPCDFeatureSet"
    Private _PCDFeatures As List(Of ClsPCDFeature)

#End Region


End Class
