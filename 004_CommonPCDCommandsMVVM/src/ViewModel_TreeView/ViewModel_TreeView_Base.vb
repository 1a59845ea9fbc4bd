Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Common.BasisKlassen
Imports Common.PCDWrapper

Namespace ViewModel_TreeView

    ''' <summary>
    ''' Base of every tree node: its parent and children, expansion and selection, the wrapped
    ''' command and its icon. A node made with lazy loading holds one dummy child until it is first
    ''' expanded; then LoadChildren fills it. Create_Children builds the node class that fits a
    ''' command and adds it to the parent; it may run on several worker threads at once.
    ''' </summary>
    Public Class ViewModel_TreeView_Base
        Implements INotifyPropertyChanged

        Private Shared ReadOnly DummyChild As New ViewModel_TreeView_Base
        Private ReadOnly _Children As New ObservableCollection(Of ViewModel_TreeView_Base)
        Private _IsExpanded As Boolean
        Private _IsSelected As Boolean
        Private _Image As ImageSource

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
        End Sub

        Public Sub New(parent As ViewModel_TreeView_Base, lazyLoadChildren As Boolean)
            If lazyLoadChildren Then _Children.Add(DummyChild)
        End Sub

        Public ReadOnly Property Children As ObservableCollection(Of ViewModel_TreeView_Base)
            Get
                Return _Children
            End Get
        End Property

        Public ReadOnly Property HasDummyChild As Boolean
            Get
                Return _Children.Count = 1 AndAlso _Children(0) Is DummyChild
            End Get
        End Property

        ''' <summary>
        ''' The first expansion of a lazy node runs LoadChildren; the dummy child goes if
        ''' LoadChildren left it.
        ''' </summary>
        Public Property IsExpanded As Boolean
            Get
                Return _IsExpanded
            End Get
            Set(value As Boolean)
                If value = _IsExpanded Then Return
                _IsExpanded = value
                OnPropertyChanged(NameOf(IsExpanded))
                If _IsExpanded AndAlso HasDummyChild Then
                    LoadChildren()
                    _Children.Remove(DummyChild)
                End If
            End Set
        End Property

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                If value = _IsSelected Then Return
                _IsSelected = value
                OnPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        ''' <summary>
        ''' The icon. A new one is frozen so that a node built on a worker thread can be shown on
        ''' the UI thread.
        ''' </summary>
        Public Property Image As ImageSource
            Get
                Return _Image
            End Get
            Set(value As ImageSource)
                If value IsNot Nothing AndAlso value.CanFreeze AndAlso Not value.IsFrozen Then value.Freeze()
                _Image = value
                OnPropertyChanged(NameOf(Image))
            End Set
        End Property

        Public Property wPCDCmd As ClsCommandWrapper
        Public Property StatusbarInfo As ClsStatusBarInfo
        Public Property AsyncWorker As BackgroundWorker

        Protected Overridable Sub LoadChildren()
        End Sub

        Protected Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Sub Create_Children(Cmd As PCDLRN.Command, parent As ViewModel_TreeView_Base, worker As BackgroundWorker)
            Create_Children(New ClsCommandWrapper(Cmd, Nothing), parent, worker)
        End Sub

        ''' <summary>
        ''' Adds to parent the node for one command: the VW toolkit nodes by their VWMP code (VWCA,
        ''' VWD*, VWL*, VWB*), then alignment (END_ALIGN excepted), basic scan, feature, else the plain command node.
        ''' </summary>
        Public Sub Create_Children(wCmd As ClsCommandWrapper, parent As ViewModel_TreeView_Base, worker As BackgroundWorker)
            Try
                Dim Code As String = If(wCmd.IsToolkitCommand, CStr(wCmd.GetToolkitData("VWMP")), "")
                Dim Node As ViewModel_TreeView_Base
                If Code = "VWCA" Then
                    Node = New ViewModel_VWCA(wCmd.Cmd, parent)
                ElseIf Code Like "VWD*" Then
                    Node = New ViewModel_VWDx(wCmd.Cmd, parent)
                ElseIf Code Like "VWL*" Then
                    Node = New ViewModel_VWLx(wCmd.Cmd, parent)
                ElseIf Code Like "VWB*" Then
                    Node = New ViewModel_VWContourPoint(wCmd, parent, worker)
                ElseIf wCmd.IsAlignment AndAlso wCmd.Type <> PCDLRN.OBTYPE.END_ALIGN Then
                    Node = New ViewModel_PCDAlignment(wCmd, parent)
                ElseIf wCmd.IsBasicScan Then
                    Node = New ViewModel_PCDBasicScan(wCmd, parent, worker)
                ElseIf wCmd.IsFeature Then
                    Node = New ViewModel_PCDIsFeature(wCmd, parent)
                Else
                    Node = New ViewModel_PCDCommand_Base(wCmd, parent)
                End If
                ' Worker threads each build one range of the program, so the node goes in by its
                ' position in the program.
                SyncLock parent.Children
                    Dim At As Integer = parent.Children.Count
                    Do While At > 0 AndAlso parent.Children(At - 1).wPCDCmd IsNot Nothing AndAlso parent.Children(At - 1).wPCDCmd.Index > wCmd.Index
                        At -= 1
                    Loop
                    parent.Children.Insert(At, Node)
                End SyncLock
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_TreeView_Base - Create_Children()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
