' Shows one PCDLRN command as a tree node, using the values a VW_DG object reads from it. The
' constructor wraps the command for the base node and reads the VW_DG once through
' Read_FromCommand_VWHoleFeature. The getters then return its fields, with measured and
' theoretical width and length in place of a diameter. Type returns the same ID as the ID property
' rather than reading toolkit data from the command. LoadChildren adds one node for the command's
' internal toolkit commands, and failures are shown in a message box instead of thrown.
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports System.Windows


Namespace ViewModel_TreeView


    Public Class ViewModel_VWDx
        Inherits ViewModel_PCDCommand_Base

        Private ReadOnly _VWDx As VW_DG
        Private ReadOnly _PCDCmd As PCDLRN.Command
        Private ReadOnly i_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing

#Region "Constructor(s)"

        'Constructor required by typeconverter, if used within WpfUserControl
        Public Sub New()
        End Sub

        Sub New(PCDCmd As PCDLRN.Command, parent As ViewModel_TreeView_Base)

            ' This base call is outside the Try, so an exception from wrapping the command reaches
            ' the caller rather than the message box.
            MyBase.New(New Common.PCDWrapper.ClsCommandWrapper(PCDCmd, Nothing), parent, True)

            Try
                ' The command is set before the read, so LoadChildren still has it when the read
                ' fails.
                _PCDCmd = PCDCmd
                ' A fresh oCSVSettings is used, and the command is read only here. The getters
                ' show its state at construction, not later edits.
                _VWDx = New VW_DG(New oCSVSettings)
                _VWDx.Read_FromCommand_VWHoleFeature(PCDCmd)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - Sub New()", NameOf(ViewModel_VWDx)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

#End Region

        Public ReadOnly Property Type As String
            Get
                Return _VWDx.ID
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _VWDx.ID
            End Get
        End Property

        Public ReadOnly Property Feature As ViewModel_VWPoint
            Get
                ' Each read builds a new ViewModel_VWPoint from the raw command, so the returned
                ' instance differs every time.
                Return New ViewModel_VWPoint(_PCDCmd, Me._VWDx.Feature)
            End Get
        End Property

        Public ReadOnly Property HOLE_Search As Integer
            Get
                ' CInt converts whatever numeric type the stored value has. A fractional value is
                ' rounded half to even, so 3.5 gives 4 and 2.5 gives 2.
                Return CInt(_VWDx.HOLE_Search)
            End Get
        End Property

        ''' <summary>
        ''' Like the other getters, this reads _VWDx directly. If creating the VW_DG failed, the
        ''' field is Nothing and the read throws.
        ''' </summary>
        Public ReadOnly Property SafeDistance As Double
            Get
                Return _VWDx.SafeDistance
            End Get
        End Property

        Public ReadOnly Property ShortDepth As Double
            Get
                Return _VWDx.ShortDepth
            End Get
        End Property

        Public ReadOnly Property LongDepth As Double
            Get
                Return _VWDx.LongDepth
            End Get
        End Property

        Public ReadOnly Property ShortSpacer As Double
            Get
                Return _VWDx.ShortSpacer
            End Get
        End Property

        Public ReadOnly Property LongSpacer As Double
            Get
                Return _VWDx.LongSpacer
            End Get
        End Property

        Public ReadOnly Property SafeMovePnt As oXYZ
            Get
                Return _VWDx.SafeMovePnt
            End Get
        End Property

        Public ReadOnly Property MeasWidth As Double
            Get
                Return _VWDx.MeasWidth
            End Get
        End Property

        Public ReadOnly Property TheoWidth As Double
            Get
                Return _VWDx.TheoWidth
            End Get
        End Property

        Public ReadOnly Property MeasLength As Double
            Get
                Return _VWDx.MeasLength
            End Get
        End Property

        Public ReadOnly Property TheoLength As Double
            Get
                Return _VWDx.TheoLength
            End Get
        End Property

        Protected Overrides Sub LoadChildren()
            Try
                ' The placeholder child is removed first so only the real node remains.
                If HasDummyChild Then
                    Me.Children.Clear()
                End If

                Dim vmpcdinternaltoolkitcmds As ViewModel_PCDToolkitInternalCommands = Nothing
                ' Built from the live command rather than from _VWDx, so it works even when the
                ' VW_DG read failed.
                vmpcdinternaltoolkitcmds = New ViewModel_PCDToolkitInternalCommands(_PCDCmd.ToolkitInternalCommands, Me)
                If vmpcdinternaltoolkitcmds IsNot Nothing Then Me.Children.Add(vmpcdinternaltoolkitcmds)


            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - {1}", NameOf(ViewModel_VWDx), NameOf(LoadChildren)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
