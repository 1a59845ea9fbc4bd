Imports System.IO
Imports PCDLRN

''' <summary>
''' Connects to the measuring program through its automation library, and finds the process it
''' runs in.
''' </summary>
Public Class PCDConnect
    Private Const ConstClassName As String = "PCDConnect"

    ''' <summary>The application object of the last successful connection.</summary>
    Private Shared m_PCD As PCDLRN.Application

    ''' <summary>
    ''' Returns the measuring program's application object, or Nothing. No error leaves this
    ''' function: its text goes to ErrorText. IsRunning tells whether the program answered,
    ''' IsUserActive whether it has a part program open, so that ActivePartProgram can be used.
    ''' </summary>
    Public Shared Function Get_PCDMISInstanceIfPossibleAndMangeAllErrors(ByRef IsRunning As Boolean,
                                                                         ByRef IsUserActive As Boolean,
                                                                         ByRef ErrorText As String) As PCDLRN.Application
        IsRunning = False
        IsUserActive = False
        ErrorText = String.Empty
        Try
            m_PCD = CType(CreateObject("PCDLRN.Application"), PCDLRN.Application)
            IsRunning = m_PCD IsNot Nothing
            IsUserActive = IsRunning AndAlso m_PCD.ActivePartProgram IsNot Nothing
        Catch ex As Exception
            m_PCD = Nothing
            ErrorText = String.Format("{0} - {1}: {2}", ConstClassName, NameOf(Get_PCDMISInstanceIfPossibleAndMangeAllErrors), ex.Message)
        End Try
        Return m_PCD
    End Function

    ''' <summary>
    ''' The process whose program file has the name of the connected application, or Nothing when
    ''' there is no connection or no such process.
    ''' </summary>
    Public Shared Function Get_PCDProcess() As Process
        If m_PCD Is Nothing Then Return Nothing
        Dim processName As String = Path.GetFileNameWithoutExtension(m_PCD.FullName)
        Return Process.GetProcessesByName(processName).FirstOrDefault
    End Function

    ''' <summary>The main window handle of that process, or IntPtr.Zero.</summary>
    Public Shared Function Get_PCDProcessHandle() As IntPtr
        Dim pcdProcess As Process = Get_PCDProcess()
        If pcdProcess Is Nothing Then Return IntPtr.Zero
        Return pcdProcess.MainWindowHandle
    End Function
End Class
