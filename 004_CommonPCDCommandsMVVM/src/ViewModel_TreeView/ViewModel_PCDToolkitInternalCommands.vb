Imports System.Windows

Namespace ViewModel_TreeView

    ''' <summary>
    ''' Tree node for the internal commands of a toolkit command. Its children, one node per
    ''' internal command, are built on first expansion.
    ''' </summary>
    Public Class ViewModel_PCDToolkitInternalCommands
        Inherits ViewModel_TreeView_Base

        Private ReadOnly _ToolkitInternalCommands As PCDLRN.ToolkitInternalCommands

        Public Sub New(ToolkitInternalCommands As PCDLRN.ToolkitInternalCommands, parent As ViewModel_TreeView_Base)
            ' Lazy loading keeps the node expandable before any internal command is read.
            MyBase.New(parent, True)
            _ToolkitInternalCommands = ToolkitInternalCommands
        End Sub

        Public ReadOnly Property ToolkitInternalCommands As PCDLRN.ToolkitInternalCommands
            Get
                Return _ToolkitInternalCommands
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                ' Zero without a collection, so expanding adds no children.
                Return If(_ToolkitInternalCommands Is Nothing, 0, _ToolkitInternalCommands.Count)
            End Get
        End Property

        Protected Overrides Sub LoadChildren()
            Try
                ' 1-based up to Count inclusive: a count of 3 reads items 1, 2 and 3.
                For i As Integer = 1 To Count
                    ' Create_Children inserts each node into this node's Children by command
                    ' index, passing on this node's AsyncWorker.
                    Create_Children(CType(_ToolkitInternalCommands.Item(i), PCDLRN.Command), Me, AsyncWorker)
                Next
            Catch ex As Exception
                ' A failing item ends the loop; nodes added before it stay and the dummy child is
                ' still removed.
                MessageBox.Show(ex.Message, String.Format("{0} - {1}", NameOf(ViewModel_PCDToolkitInternalCommands), NameOf(LoadChildren)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
