' Acts as a launcher. Main opens a log file and then reads three things from the command line: the
' executable to start, a wait time and an optional delete list. It shows a wait window for that
' time while pumping the WPF dispatcher, deletes the listed files, then starts the target through
' the shell unless a process of the same name is already running. One module-level presenter
' carries the parsed values from ParseArgument to Main, and to the wait window as its data
' context. CreateLogFile must run first so that later Trace output reaches the log, and Main
' closes that listener in its Finally block.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports Common.ApplicationRestartWPF.Presenter

Class Application

End Class

Friend Module ApplicationStarter
    Private Const ConstClassName As String = "ApplicationStarter"
    ''' <summary>
    ''' Set by CreateLogFile and closed at the end of Main; stays Nothing if the log file could not
    ''' be opened.
    ''' </summary>
    Friend friendTraceListener As System.Diagnostics.TextWriterTraceListener
    ''' <summary>
    ''' Single presenter instance shared by ParseArgument, Main and the wait window; it starts with
    ''' a 3000 ms wait and an empty delete list.
    ''' </summary>
    Private ReadOnly ApplicationStarterPresenter As New ClsApplicationStarterPresenter
    ''' <summary>
    ''' Evaluated when the module initializes, through DirAppData, which also creates the folder if
    ''' needed.
    ''' </summary>
    Private ReadOnly LogFileName As String = Path.Combine(DirAppData, "Logfile.txt")

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer

        ' Stays -1 unless the target process is actually started; exceptions caught below leave it
        ' at -1.
        Dim result As Integer = -1
        Dim sMethodName As String = $"{ConstClassName} - {NameOf(Main)}"
        Dim WartenAufPCD As Window = Nothing

        Try
            Dim StartTime As DateTime = Now

            CreateLogFile()

            Dim sMethodDisplay As String = $"{sMethodName} {DateHelper.GetFormattedTime()}"
            Trace.WriteLine(sMethodDisplay)

            If args.Length = 0 Then
                ' no parameter specified : log file should be displayed
                Dim response As MessageBoxResult = MessageBox.Show("Arguments are missing" & Environment.NewLine & Environment.NewLine & "Press OK to open the Logfile", sMethodDisplay, MessageBoxButton.OKCancel, MessageBoxImage.Information)
                If response = MessageBoxResult.OK Then
                    ' UseShellExecute lets the shell open the text log in whatever program is
                    ' associated with it.
                    Process.Start(New ProcessStartInfo(LogFileName) With {.UseShellExecute = True})
                End If
                result = -1
            Else

                ' The Boolean result is not checked; if parsing failed before FIFileToLaunch was
                ' set, the name check below throws and the outer Catch reports it.
                ParseArgument(args)

                ' An exact, case-sensitive file name match picks which wait window is shown; both
                ' windows get the same presenter as data context.
                If String.Equals(ApplicationStarterPresenter.FIFileToLaunch.Name, "CSVToPCDConverter.exe") Then

                    ' new WPF window (class must derive from System.Windows.Window)
                    WartenAufPCD = New WartenAufPCDFenster With {.DataContext = ApplicationStarterPresenter, .ShowInTaskbar = True}
                    WartenAufPCD.Show()
                Else
                    WartenAufPCD = New Window_WaitForLaunch(ApplicationStarterPresenter) With {.ShowInTaskbar = True}
                    WartenAufPCD.Show()

                End If

                ' --- keep UI responsive using the WPF Dispatcher ---
                Dim waitWatch As Stopwatch = Stopwatch.StartNew()
                ' Sleeping 1 ms and then pumping the dispatcher keeps the window drawn and
                ' responsive while the thread waits; with the default 3000 the loop lasts about
                ' three seconds, and zero or a negative interval skips it.
                Do While waitWatch.ElapsedMilliseconds < ApplicationStarterPresenter.SleepInterval
                    Thread.Sleep(1)
                    DoEvents()
                Loop

                sMethodDisplay = $"{sMethodName}  Sleepinterval : {ApplicationStarterPresenter.SleepInterval}"
                Trace.WriteLine(sMethodDisplay)

                ' --- BEGIN file deletion logic ---
                Trace.WriteLine($"[#2500] {sMethodName} - delete count: {ApplicationStarterPresenter.FIListOfFilesToDelete.Count}")

                ' Each file is refreshed first because its FileInfo was built during parsing; a
                ' failed delete is logged and the loop moves on to the next file.
                For Each fi As System.IO.FileInfo In ApplicationStarterPresenter.FIListOfFilesToDelete
                    Try
                        fi.Refresh()
                        If fi.Exists Then
                            fi.Delete()
                            Trace.WriteLine($"[#2500] {sMethodName} - deleted: {fi.FullName}")
                        Else
                            Trace.WriteLine($"[#2500] {sMethodName} - skip (not exist): {fi.FullName}")
                        End If
                    Catch ex As Exception
                        Trace.WriteLine($"[#2500] {sMethodName} - delete FAILED for '{fi.FullName}': {ex.Message}")
                    End Try
                Next
                ' --- END file deletion logic ---

                ' Проверяем существование файла перед запуском
                Dim startInfo As FileInfo = ApplicationStarterPresenter.FIFileToLaunch
                ' A missing target throws, so the outer Catch shows the message and Main returns
                ' -1.
                If startInfo.Exists = False Then
                    Throw New Exception($"File not found : {startInfo.Name}")
                End If

                ' Проверяем, не запущен ли уже процесс с таким именем
                Dim sProcessName As String = startInfo.Name.Substring(0, startInfo.Name.Length - 4)
                If Process.GetProcessesByName(sProcessName).Length <> 0 Then
                    MessageBox.Show($"Process.GetProcessesByName({sProcessName}).Length <> 0 {sProcessName}{Environment.NewLine}
                                {Environment.NewLine}
                                Can't launch : {startInfo.Name}", ConstClassName, MessageBoxButton.OK, MessageBoxImage.Error)
                    result = -1
                    ' Returning here still runs the Finally block, which closes the wait window
                    ' and the log listener.
                    Return result
                End If

                ' Use ProcessStartInfo class.
                Dim objProcess As New Process()

                Dim oProcessStartInfo As New ProcessStartInfo With {.FileName = startInfo.FullName, .UseShellExecute = True}

                objProcess.StartInfo = oProcessStartInfo

                ' Start the process.
                objProcess.Start()
                ' 0 means the process was started; the launcher does not wait for it to finish.
                result = 0

                Trace.WriteLine($"{sMethodDisplay} {DateHelper.GetFormattedTimeSpan(StartTime)}")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' The wait window is closed however Main leaves the Try, including the early return
            ' and exceptions.
            If WartenAufPCD IsNot Nothing Then
                WartenAufPCD.Close()
            End If

            Trace.WriteLine($"{sMethodName} Finally")

            If friendTraceListener IsNot Nothing Then
                ' Closing the listener flushes and releases the log file so it can be opened once
                ' the launcher ends.
                friendTraceListener.Close()
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Sorgt dafür, dass WPF Änderungen an der Benutzeroberfläche sichtbar werden.
    ''' (WPF-Version von DoEvents)
    ''' </summary>
    Private Sub DoEvents()
        ' Pushes a nested frame that a Background-priority callback ends; since Background ranks
        ' below input and render work, pending layout, drawing and input are handled before
        ' PushFrame returns.
        Dim frame As DispatcherFrame = New DispatcherFrame()
        Dim uiDispatcher As Dispatcher = Dispatcher.CurrentDispatcher
        uiDispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background,
         New DispatcherOperationCallback(Function(f)
                                             CType(f, DispatcherFrame).Continue = False
                                             Return Nothing
                                         End Function),
         frame)
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ParseArgument(ByVal _args As String()) As Boolean

        ' Becomes True only when parsing completes; any exception is shown in a message box and
        ' False is returned.
        Dim result As Boolean = False

        Dim sMethodName As String = $"{ConstClassName} - {NameOf(ParseArgument)}"

        Try

            ' 1st parameter sFollowMeFileName
            ' 2nd parameter sSleepInterval
            Dim paras As String() = _args

            For Each _arg As String In paras
                Trace.WriteLine($"{sMethodName} Item: {_arg}")
            Next

            If paras IsNot Nothing AndAlso paras.Length > 0 Then

                Dim sFileName As String = paras(0)
                If String.IsNullOrEmpty(sFileName) Then
                    Throw New Exception($"String.IsNullOrEmpty(sFileName)")
                End If

                ApplicationStarterPresenter.FIFileToLaunch = New FileInfo(sFileName)

                If paras.Length > 1 Then
                    Dim sSleepInterval As String = paras(1)
                    ' A non-numeric second argument makes TryParse write 0, and VB copies that
                    ' back through the property setter, so SleepInterval becomes 0 and the wait
                    ' loop is skipped.
                    Integer.TryParse(sSleepInterval, ApplicationStarterPresenter.SleepInterval)
                End If
            End If

            ' --- a single -delete argument with a list in braces ---
            Dim sDeleteArgs As String = paras.SingleOrDefault(Function(x) x.StartsWith("-delete"))
            Trace.WriteLine($"[#2500] {sMethodName} sDeleteArgs: {If(sDeleteArgs, "<none>")}")

            ' The argument was picked with SingleOrDefault, so two arguments starting with -delete
            ' raise an exception that the Catch below reports.
            If sDeleteArgs IsNot Nothing Then
                ' Splitting on both braces isolates the list: -delete{a.txt,b.txt} gives
                ' "-delete", "a.txt,b.txt" and "", so element 1 is the comma list.
                Dim split As String() = sDeleteArgs.Split("{"c, "}"c)
                Trace.WriteLine($"[#2500] {sMethodName} sDeleteArgs split count: {split.Length}")

                If split.Length >= 2 Then
                    ' Assigning a new list raises PropertyChanged, so a bound window sees it.
                    ApplicationStarterPresenter.FIListOfFilesToDelete = GetFilesToDelete(split(1))
                    Trace.WriteLine($"[#2500] {sMethodName} FIListOfFilesToDelete count: {ApplicationStarterPresenter.FIListOfFilesToDelete.Count}")
                End If
            End If

            result = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return result
    End Function

    Public Sub CreateLogFile()

        Dim sMethodName As String = $"{ConstClassName} - {NameOf(CreateLogFile)}"

        Try
            ' FileMode.Create truncates an existing log, so each run starts a fresh file; the
            ' listener writes into this stream and closing the listener closes it.
            Dim _friendTraceFileStream As New FileStream(LogFileName, FileMode.Create)
            friendTraceListener = New TextWriterTraceListener(_friendTraceFileStream)
            Trace.Listeners.Add(friendTraceListener)
            ' AutoFlush writes each Trace line through at once, so the log stays complete even if
            ' the process ends abruptly.
            Trace.AutoFlush = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Public ReadOnly Property DirAppData As String
        Get
            ' Recomputed on every read; a failure while creating the folder is swallowed and the
            ' path is still returned.
            Dim AppData As String = _
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & System.IO.Path.DirectorySeparatorChar & "ApplicationRestartWPF"
            Try
                If Not IO.Directory.Exists(AppData) Then IO.Directory.CreateDirectory(AppData)
            Catch exc As Exception
            End Try
            Return AppData
        End Get
    End Property

    ''' <summary>
    ''' --- helper for comma-separated file list ---
    ''' </summary>
    Private Function GetFilesToDelete(ByVal _sFilesToDelete As String) As List(Of FileInfo)

        ' Empty entries are dropped and each name is trimmed; only files that exist now are kept,
        ' relative names resolve against the current directory, and on an exception the list built
        ' so far is returned.
        Dim listOfFilesToDelete As New List(Of FileInfo)

        Dim sMethodName As String = $"{ConstClassName} - {NameOf(GetFilesToDelete)}"

        Try
            Dim arrayFullFileNames As String() = _sFilesToDelete.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Trace.WriteLine($"[#2500] {sMethodName} raw: '{_sFilesToDelete}' - entries: {arrayFullFileNames.Length}")

            For Each sFullFileName As String In arrayFullFileNames.ToList()

                ' защищаемся от лишних пробелов
                sFullFileName = sFullFileName.Trim()
                Dim fiItem As New FileInfo(sFullFileName)
                Trace.WriteLine($"[#2500] {sMethodName} candidate: '{fiItem.FullName}' Exists={fiItem.Exists}")
                If fiItem.Exists Then
                    listOfFilesToDelete.Add(fiItem)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, sMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return listOfFilesToDelete
    End Function

End Module
