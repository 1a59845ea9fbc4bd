Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.PCDConnect
Imports Common.PCDWrapper
Imports System.Windows.Threading
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_ModalValueID
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_DoubleValueVar
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_ModalValueVar
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_DoubleValueID
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_XYZValeVar
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType2.BaseItem_ParaType2_ModalValue
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_XYZValueSign
Imports Common.PCDCommandsMVVM.ViewModel_TreeView.BEMApplayer.Base
Imports Common.PCDCommandsMVVM.BaseItem.BaseItem_ParaType1


Namespace ViewModel_TreeView
Public Class ViewModel_DataProvider
    ''' <summary>
    ''' Always returns Nothing; no view model is built here.
    ''' </summary>
    Public Shared Function Get_ViewModel_PCDCommands() As ViewModel_PCDCommands
        Dim vm As ViewModel_PCDCommands = Nothing
        Return vm
    End Function
    ''' <summary>
    ''' Returns Nothing when no command could be wrapped or when any step throws.
    ''' </summary>
    Public Shared Function Get_ViewModel_PCDCommand() As ViewModel_PCDCommand_Base
        Dim vm As ViewModel_PCDCommand_Base = Nothing
        Try
            Dim m_PCDisDMISIsActive As Boolean
            Dim m_PCDisDMISIsRunning As Boolean
            Dim PCDisDMISInstanceError As String = ""
            ' Reports through its ByRef flags whether an instance is active and whether it is
            ' running, and the connection result is kept in m_PCD.
            m_PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(m_PCDisDMISIsActive, m_PCDisDMISIsRunning, PCDisDMISInstanceError)

            If m_PCDisDMISIsActive = True Then
                ' If an instance is active but not running, vm stays Nothing and no message is
                ' shown.
                If m_PCDisDMISIsRunning = True Then
                    Dim oPCDPPRunning As PCDLRN.Commands = m_PCD.ActivePartProgram.Commands
                    ' Wraps the command at index 1 of the active part program's command list.
                    Dim oPCDCommand As New ClsCommandWrapper(oPCDPPRunning.Item(1), Nothing)
                    vm = New ViewModel_PCDCommand_Base(oPCDCommand, Nothing)
                End If
            Else

                ' With no active instance, falls back to the command supplied by
                ' DataProvider.Get_PPCommand.
                Dim oClsCommandWrapper As ClsCommandWrapper = DataProvider.DataProvider.Get_PPCommand
                vm = New ViewModel_PCDCommand_Base(oClsCommandWrapper, Nothing)


            End If
        Catch ex As Exception
            ' Any exception, whether from connecting, reading the command list or constructing the
            ' view model, is shown to the user and Nothing is returned.
            MessageBox.Show(ex.Message, "Get_ViewModel_PCDCommand", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return vm

    End Function

    Public Shared Function Get_ViewModel_DMISMatrix() As ViewModel_PCDDMISMatrix
        Dim vm As ViewModel_PCDDMISMatrix = Nothing
        Try
            ' Builds the matrix view model from DataProvider.Get_DMISMatrix; on failure the
            ' message is shown and Nothing is returned.
            vm = New ViewModel_PCDDMISMatrix(DataProvider.DataProvider.Get_DMISMatrix, Nothing)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ViewModel_DMISMatrix", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return vm

    End Function
    Public Shared Function Get_ViewModel_VWFeature() As ViewModel_VWPoint
        Dim vm As ViewModel_VWPoint = Nothing
        Try
            ' Takes PPP1 from the object returned by Get_BA and passes it as the feature, with no
            ' command as the first argument.
            Dim Feature As Common.ProcessINSFile.ProcessINSFile.ClsVWFeature = Common.ProcessINSFile.ProcessINSFile.DataProvider.DataProvider_VWMP.Get_BA.PPP1
            vm = New ViewModel_VWPoint(Nothing, Feature)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Get_ViewModel_VWFeature", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
        Return vm

    End Function
    ''' <summary>
    ''' Always returns Nothing, like Get_ViewModel_PCDCommands, so callers must handle an empty
    ''' result.
    ''' </summary>
    Public Shared Function Get_ViewModel_SUBROUTINE() As ViewModel_START_SUBROUTINE
        Dim vm As ViewModel_START_SUBROUTINE = Nothing

        Return vm

    End Function
End Class
End Namespace
