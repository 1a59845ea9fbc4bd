' Shows one PCDLRN command as a tree node, using the values a ClsVWStandardPart reads from it. The
' constructor wraps the command for the base node and reads the part once, and the getters return
' its fields. Type gives the same ID as the ID property. Unlike the other hole-feature nodes, this
' class has no parameterless constructor, so it can only be created from a command and a parent
' node. LoadChildren adds one node for the command's internal toolkit commands, and failures are
' shown in a message box.
Imports PCDLRN
Imports Common.ProcessINSFile.ProcessINSFile
Imports System.Windows


Namespace ViewModel_TreeView

    Public Class ViewModel_VWLx
        Inherits ViewModel_PCDCommand_Base

        Private ReadOnly _VWLx As ClsVWStandardPart
        Private ReadOnly _PCDCmd As PCDLRN.Command
        Private ReadOnly i_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing

#Region "Constructor(s)"

        Sub New(PCDCmd As PCDLRN.Command, parent As ViewModel_TreeView_Base)

            ' The base call is outside the Try, so a failure while wrapping the command propagates
            ' to the caller.
            MyBase.New(New Common.PCDWrapper.ClsCommandWrapper(PCDCmd, Nothing), parent, True)

            Try
                ' The command is set before the read, so LoadChildren still has it when the read
                ' fails.
                _PCDCmd = PCDCmd
                ' A fresh oCSVSettings is used and the command is read only here. If this throws,
                ' _VWLx may be Nothing and the getters below then fail.
                _VWLx = New ClsVWStandardPart(New oCSVSettings)
                _VWLx.Read_FromCommand_VWHoleFeature(PCDCmd)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - Sub New()", NameOf(ViewModel_VWLx)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

#End Region

        Public ReadOnly Property Type As String
            Get
                Return _VWLx.ID
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _VWLx.ID
            End Get
        End Property

        Public ReadOnly Property Feature As ViewModel_VWPoint
            Get
                ' A new ViewModel_VWPoint is created on every read.
                Return New ViewModel_VWPoint(_PCDCmd, Me._VWLx.Feature)
            End Get
        End Property

        Public ReadOnly Property HOLE_Search As Integer
            Get
                ' CInt rounds a fractional value half to even, so 2.5 gives 2.
                Return CInt(_VWLx.HOLE_Search)
            End Get
        End Property

        Public ReadOnly Property SafeDistance As Double
            Get
                Return _VWLx.SafeDistance
            End Get
        End Property

        Public ReadOnly Property ShortDepth As Double
            Get
                Return _VWLx.ShortDepth
            End Get
        End Property

        Public ReadOnly Property LongDepth As Double
            Get
                Return _VWLx.LongDepth
            End Get
        End Property

        Public ReadOnly Property ShortSpacer As Double
            Get
                Return _VWLx.ShortSpacer
            End Get
        End Property

        Public ReadOnly Property LongSpacer As Double
            Get
                Return _VWLx.LongSpacer
            End Get
        End Property

        Public ReadOnly Property SafeMovePnt As oXYZ
            Get
                Return _VWLx.SafeMovePnt
            End Get
        End Property

        Protected Overrides Sub LoadChildren()
            Try
                ' The placeholder child is cleared so it does not sit beside the real node.
                If HasDummyChild Then
                    Me.Children.Clear()
                End If

                Dim vmpcdinternaltoolkitcmds As ViewModel_PCDToolkitInternalCommands = Nothing
                ' Uses the command field, which is set before the read, so the child can be built
                ' even when the part could not be read.
                vmpcdinternaltoolkitcmds = New ViewModel_PCDToolkitInternalCommands(_PCDCmd.ToolkitInternalCommands, Me)
                If vmpcdinternaltoolkitcmds IsNot Nothing Then Me.Children.Add(vmpcdinternaltoolkitcmds)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - {1}", NameOf(ViewModel_VWLx), NameOf(LoadChildren)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
