' Shows one PCDLRN command as a tree node built from a VWContourPoint read out of it. The
' constructor takes an already wrapped command and a BackgroundWorker, then reads the contour
' point. It wraps each of the seven points (PPP1, PPP2, DP1 to DP5) in a ViewModel_VWPoint,
' keeping Nothing where the read gave none. ID and SafeMovePnt come from the contour point, and
' Type comes from the command's "VWMP" toolkit data. LoadChildren adds a node for the command's
' internal toolkit commands, and errors in both places are shown in a message box.
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports System.Windows


Namespace ViewModel_TreeView


    Public Class ViewModel_VWContourPoint
        Inherits ViewModel_PCDCommand_Base

        ''' <summary>
        ''' Created together with the instance, so unlike the point fields it is never Nothing, even
        ''' after a failed read.
        ''' </summary>
        Private ReadOnly _ContourPoint As New VWContourPoint
        Private ReadOnly _PCDCmd As PCDLRN.Command

        ''' <summary>
        ''' Each point field stays Nothing when the contour point lacks that point, or when
        ''' construction stops before reaching it.
        ''' </summary>
        Private _PPP1 As ViewModel_VWPoint

        Private _PPP2 As ViewModel_VWPoint

        Private _DP1 As ViewModel_VWPoint

        Private _DP2 As ViewModel_VWPoint

        Private _DP3 As ViewModel_VWPoint

        Private _DP4 As ViewModel_VWPoint

        Private _DP5 As ViewModel_VWPoint

#Region "Constructor(s)"

        'Constructor required by typeconverter, if used within WpfUserControl
        Public Sub New()
        End Sub

        Public Sub New(_wPCDCmd As Common.PCDWrapper.ClsCommandWrapper, parent As ViewModel_TreeView_Base, ByVal _AsyncWorker As System.ComponentModel.BackgroundWorker)

            MyBase.New(_wPCDCmd, parent, True)

            Try

                ' Stored on the base before the read, so the worker is set even if the read below
                ' throws.
                Me.AsyncWorker = _AsyncWorker

                _PCDCmd = _wPCDCmd.Cmd
                ' The read goes through the PCDCmd member, not the _PCDCmd field assigned just
                ' above.
                _ContourPoint.Read_VWContourPoint_FromCommand(PCDCmd, False)

                ' IIf evaluates both arms, so a ViewModel_VWPoint is constructed even when the
                ' point is Nothing, and that result is then discarded. The Object that IIf returns
                ' is converted to ViewModel_VWPoint on assignment. The points are wrapped in this
                ' order, so an exception at any one of them leaves the later ones Nothing.
                PPP1 = IIf(_ContourPoint.PPP1 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.PPP1), Nothing)
                PPP2 = IIf(_ContourPoint.PPP2 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.PPP2), Nothing)
                DP1 = IIf(_ContourPoint.DP1 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.DP1), Nothing)
                DP2 = IIf(_ContourPoint.DP2 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.DP2), Nothing)
                DP3 = IIf(_ContourPoint.DP3 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.DP3), Nothing)
                DP4 = IIf(_ContourPoint.DP4 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.DP4), Nothing)
                DP5 = IIf(_ContourPoint.DP5 IsNot Nothing, New ViewModel_VWPoint(_wPCDCmd, _ContourPoint.DP5), Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - Sub New()", NameOf(ViewModel_VWContourPoint)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

#End Region

        Public ReadOnly Property Type As String
            Get
                Dim ms = CStr(_PCDCmd.GetToolkitData("VWMP"))
                ' VB's = treats Nothing as equal to "", so a missing toolkit entry also yields
                ' "UNKNOWN".
                If ms = "" Then ms = "UNKNOWN"
                Return ms
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _ContourPoint.ID
            End Get
        End Property

        Public ReadOnly Property SafeMovePnt As oXYZ
            Get
                Return _ContourPoint.SafeMovePnt
            End Get
        End Property

        ''' <summary>
        ''' These setters only store the value and raise no change notification themselves. A view
        ''' bound to a point therefore does not learn of a later replacement through them.
        ''' </summary>
        Public Property PPP1 As ViewModel_VWPoint
            Get
                Return Me._PPP1
            End Get
            Set(value As ViewModel_VWPoint)
                Me._PPP1 = value
            End Set
        End Property

        Public Property PPP2 As ViewModel_VWPoint
            Get
                Return Me._PPP2
            End Get
            Set(value As ViewModel_VWPoint)
                Me._PPP2 = value
            End Set
        End Property

        Public Property DP1 As ViewModel_VWPoint
            Get
                Return Me._DP1
            End Get
            Set(value As ViewModel_VWPoint)
                Me._DP1 = value
            End Set
        End Property

        Public Property DP2 As ViewModel_VWPoint
            Get
                Return Me._DP2
            End Get
            Set(value As ViewModel_VWPoint)
                Me._DP2 = value
            End Set
        End Property

        Public Property DP3 As ViewModel_VWPoint
            Get
                Return Me._DP3
            End Get
            Set(value As ViewModel_VWPoint)
                Me._DP3 = value
            End Set
        End Property

        Public Property DP4 As ViewModel_VWPoint
            Get
                Return Me._DP4
            End Get
            Set(value As ViewModel_VWPoint)
                Me._DP4 = value
            End Set
        End Property

        Public Property DP5 As ViewModel_VWPoint
            Get
                Return Me._DP5
            End Get
            Set(value As ViewModel_VWPoint)
                Me._DP5 = value
            End Set
        End Property

        Protected Overrides Sub LoadChildren()
            Try
                ' The placeholder child is cleared so it does not remain beside the real node.
                If HasDummyChild Then
                    Me.Children.Clear()
                End If

                Dim si = StatusbarInfo

                Dim vmpcdinternaltoolkitcmds As ViewModel_PCDToolkitInternalCommands = Nothing
                ' Built from _PCDCmd, which the constructor assigns before the read. A failed read
                ' still leaves the command available here.
                vmpcdinternaltoolkitcmds = New ViewModel_PCDToolkitInternalCommands(_PCDCmd.ToolkitInternalCommands, Me)
                If vmpcdinternaltoolkitcmds IsNot Nothing Then Me.Children.Add(vmpcdinternaltoolkitcmds)


            Catch ex As Exception
                MessageBox.Show(ex.Message, "ViewModel_VWContourPoint - LoadChildren()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
