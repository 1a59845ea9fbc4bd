' Shows one PCDLRN command as a tree node, using the values a VW_CA object reads from it. The
' constructor wraps the command for the base node and fills the VW_CA once. Every property except
' Type and Feature returns a field of that object. Type asks the live command for its "VWMP"
' toolkit data instead. LoadChildren adds one node for the command's internal toolkit commands,
' and failures there and in the constructor are shown in a message box rather than thrown.
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports System.Windows


Namespace ViewModel_TreeView


    Public Class ViewModel_VWCA
        Inherits ViewModel_PCDCommand_Base

        Private ReadOnly _VWCA As VW_CA
        Private ReadOnly _PCDCmd As PCDLRN.Command

        Private ReadOnly i_AsyncWorker As System.ComponentModel.BackgroundWorker = Nothing

#Region "Constructor(s)"

        'Constructor required by typeconverter, if used within WpfUserControl
        Public Sub New()
        End Sub

        Sub New(PCDCmd As PCDLRN.Command, parent As ViewModel_TreeView_Base)

            ' The wrapper is given Nothing as its second argument. Because this base call sits
            ' outside the Try, an exception from it reaches the caller instead of the message box.
            MyBase.New(New Common.PCDWrapper.ClsCommandWrapper(PCDCmd, Nothing), parent, True)

            Try

                ' Assigned first, so LoadChildren can still build its child from the command when
                ' creating or reading the VW_CA fails.
                _PCDCmd = PCDCmd
                ' Each instance gets a fresh oCSVSettings and reads the command only here. The
                ' getters never re-read, so they show the command as it was at construction.
                _VWCA = New VW_CA(New oCSVSettings)
                _VWCA.Read_FromCommand_VWHoleFeature(PCDCmd)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - Sub New()", NameOf(ViewModel_VWCA)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

#End Region

        Public ReadOnly Property Type As String
            Get
                ' CStr turns a missing entry into Nothing, which IsNullOrEmpty catches along with
                ' "". The property then returns "UNKNOWN" rather than Nothing.
                Dim ms = CStr(_PCDCmd.GetToolkitData("VWMP"))
                If String.IsNullOrEmpty(ms) Then ms = "UNKNOWN"
                Return ms
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return _VWCA.ID
            End Get
        End Property

        Public ReadOnly Property Feature As ViewModel_VWPoint
            Get
                ' A new ViewModel_VWPoint is built on every read, so two reads never return the
                ' same instance.
                Return New ViewModel_VWPoint(_PCDCmd, Me._VWCA.Feature)
            End Get
        End Property

        Public ReadOnly Property HOLE_Search As Integer
            Get
                ' CInt converts the stored value whatever its numeric type. A fractional value is
                ' rounded half to even, so 2.5 gives 2.
                Return CInt(_VWCA.HOLE_Search)
            End Get
        End Property

        ''' <summary>
        ''' This and the remaining getters read _VWCA directly. If the constructor failed before
        ''' _VWCA was created, the field is Nothing and reading them throws.
        ''' </summary>
        Public ReadOnly Property SafeDistance As Double
            Get
                Return _VWCA.SafeDistance
            End Get
        End Property

        Public ReadOnly Property StartAngle As Double
            Get
                Return _VWCA.StartAngle
            End Get
        End Property

        Public ReadOnly Property ShortDepth As Double
            Get
                Return _VWCA.ShortDepth
            End Get
        End Property

        Public ReadOnly Property LongDepth As Double
            Get
                Return _VWCA.LongDepth
            End Get
        End Property

        Public ReadOnly Property ShortSpacer As Double
            Get
                Return _VWCA.ShortSpacer
            End Get
        End Property

        Public ReadOnly Property LongSpacer As Double
            Get
                Return _VWCA.LongSpacer
            End Get
        End Property

        Public ReadOnly Property SafeMovePnt As oXYZ
            Get
                Return _VWCA.SafeMovePnt
            End Get
        End Property

        Public ReadOnly Property MeasDiameter As Double
            Get
                Return _VWCA.MeasDiameter
            End Get
        End Property

        Public ReadOnly Property TheoDiameter As Double
            Get
                Return _VWCA.TheoDiameter
            End Get
        End Property

        Protected Overrides Sub LoadChildren()
            Try
                ' The placeholder child is removed first so it does not stay beside the real node
                ' added below.
                If HasDummyChild Then
                    Me.Children.Clear()
                End If

                Dim vmpcdinternaltoolkitcmds As ViewModel_PCDToolkitInternalCommands = Nothing
                ' Built from the live command's internal toolkit commands with this node as
                ' parent, not from anything read into _VWCA.
                vmpcdinternaltoolkitcmds = New ViewModel_PCDToolkitInternalCommands(_PCDCmd.ToolkitInternalCommands, Me)
                If vmpcdinternaltoolkitcmds IsNot Nothing Then Me.Children.Add(vmpcdinternaltoolkitcmds)

            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Format("{0} - {1}", NameOf(ViewModel_VWCA), NameOf(LoadChildren)), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
