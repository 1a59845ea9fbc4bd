' Receives cursor, status-bar and dialog-closing messages from the messenger and reacts to them in
' the running WPF application. All registrations are made in the constructor, with the instance
' itself as recipient, so the handlers are live as soon as an instance exists.
Imports System.Windows
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging

Public Class ClsMessageListener
    Inherits ObservableRecipient
    Private Const ConstClassName = "ClsMessageListener"
    Private _WSelectedCmd As Common.PCDWrapper.ClsCommandWrapper

    Public Sub New()
        InitMessenger()
    End Sub

    Public Property WSelectedCmd As Common.PCDWrapper.ClsCommandWrapper
        Get
            Return _WSelectedCmd
        End Get
        Set(value As Common.PCDWrapper.ClsCommandWrapper)
            _WSelectedCmd = value
        End Set
    End Property

    ''' <summary>
    ''' Each Register call ties one message type to a handler for this recipient. The messenger
    ''' rejects a second registration of the same type for the same recipient, so this must run once
    ''' per instance.
    ''' </summary>
    Private Sub InitMessenger()
        'wird vom WpfUserControlLib bei Click-Ereignisses der
        'entsprechenden Mode-Buttons, bzw. MouseOver-Ereignisses
        'der Buttons genutzt.
        Messenger.Register(Of Messages.SwitchCursor)(Me, Sub(r As Object, m As Messages.SwitchCursor)
                                                             ' The message's cursor is applied to the main
                                                             ' window. DoEvents then processes pending Windows
                                                             ' messages so the new cursor appears before the
                                                             ' caller continues.
                                                             Dim mainWindow As Window = DirectCast(Application.Current.MainWindow, Window)
                                                             mainWindow.Cursor = m.Cursor
                                                             System.Windows.Forms.Application.DoEvents()
                                                         End Sub)

        Messenger.Register(Of BasisKlassen.Messages.UpdateStatusBarMessage)(Me, Sub(r As Object, m As BasisKlassen.Messages.UpdateStatusBarMessage)
                                                                                    Dim MethodenName As String = String.Format("{0} - {1}", ConstClassName, "UpdateStatusBarMessage")
                                                                                End Sub)

        Messenger.Register(Of Common.CADAccessLibrary.Messages.CloseESFDialog)(Me,
            Sub(r As Object, msg As Common.CADAccessLibrary.Messages.CloseESFDialog)
                Try
                    Dim Name As String = msg.cmdESF.Application.FullName
                    Common.PCDConnect.PCDConnect.Get_PCDProcess()
                    Throw New NotImplementedException
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "MessageListener - CloseESFDialog()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' A binded property that the UI listens on to change
    ''' </summary>
    Public ReadOnly Property BindableProperty As Boolean = True
End Class
