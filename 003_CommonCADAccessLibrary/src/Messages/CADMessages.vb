' Defines plain message objects that are passed through the messenger; each holds its data in
' read/write properties and does nothing else. ClsMessageListener handles SwitchCursor by applying
' its cursor to the main window. CloseESFDialog delivers a PCDLRN command together with a process
' handle value.
Imports System.Windows
Imports System.Windows.Input

Namespace Messages
    Public Class CloseESFDialog
        Private _cmdESF As PCDLRN.Command
        Private _ProcessID As IntPtr

        Public Sub New(_cmdESF As PCDLRN.Command, _ProcessID As IntPtr)
            ' The constructor parameters have the same names as the private fields and hide them,
            ' so _cmdESF here is the argument; the values are stored through the properties.
            cmdESF = _cmdESF
            ProcessID = _ProcessID
        End Sub

        Public Property cmdESF As PCDLRN.Command
            Get
                Return _cmdESF
            End Get
            Set(value As PCDLRN.Command)
                _cmdESF = value
            End Set
        End Property

        Public Property ProcessID As IntPtr
            Get
                Return _ProcessID
            End Get
            Set(value As IntPtr)
                _ProcessID = value
            End Set
        End Property
    End Class

    Public Class SendKeys
        Private _Keys As String
        Private _Cmd As PCDLRN.Command
        ''' <summary>
        ''' As in CloseESFDialog, the parameters hide the same-named fields, so the values are
        ''' stored through Keys and Cmd.
        ''' </summary>
        Public Sub New(_Keys As String, _Cmd As PCDLRN.Command)
            ' An error during assignment is shown in a message box instead of being thrown, so the
            ' message object is still created.
            Try
                Keys = _Keys
                Cmd = _Cmd
            Catch ex As Exception
                MessageBox.Show(ex.Message, "SendKeys - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        Public Property Keys As String
            Get
                Return _Keys
            End Get
            Set(value As String)
                _Keys = value
            End Set
        End Property

        Public Property Cmd As PCDLRN.Command
            Get
                Return _Cmd
            End Get
            Set(value As PCDLRN.Command)
                _Cmd = value
            End Set
        End Property
    End Class

    Public Class SwitchCursor
        Private _Cursor As Cursor
        Public Sub New(_Cursor As Cursor)
            Try
                Cursor = _Cursor
            Catch ex As Exception
                MessageBox.Show(ex.Message, "UpdateStatusBar - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' The cursor that is requested.
        ''' </summary>
        Public Property Cursor As Cursor
            Get
                Return _Cursor
            End Get
            Set(value As Cursor)
                _Cursor = value
            End Set
        End Property
    End Class
End Namespace
