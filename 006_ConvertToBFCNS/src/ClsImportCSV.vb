' Imports CSV files, orders their features for execution and converts the result to an output
' format chosen by the target file's extension. The single async method parses every file on a
' thread pool thread into a shared ClsCSVFeatures instance, then copies the ordered features into
' the main window view model back on the calling thread. A Progress object carries status updates
' from the background work to the status bar. Failures are shown in a message box, cancellation
' ends quietly, and both return Nothing.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Localization.CSVKonverter
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports ValradexKernel.Feature
Imports System.Windows.Input
Imports Common.CommonEnumerations

Public Class ClsImportCSV
    Private i_Date1 As DateTime
    Private i_CSVFileNames() As String
    Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
    Private i_IMMFeatureList As List(Of ValradexKernel.Feature.IMMFeature)
    Public Property VM_StatusBar As ViewModel.ViewModel_StatusBar
    ''' <summary>
    ''' Filled during the background step and read afterwards on the calling thread, so it holds the
    ''' features of the most recent import.
    ''' </summary>
    Public Property i_ALLCSVFeatures As ClsCSVFeatures
    Private i_CSVSettings As oCSVSettings
    Private i_SelectedLanguage As String
    Public Window_Main As System.Windows.Window

    ''' <summary>
    ''' Reads the csv files.
    ''' </summary>
    Public Async Function ImportTheCSVFilesAsync(CSVFileNames() As String,
                                                 Optional _ViewModel_MainWindow As ViewModel.ViewModel_MainWindow = Nothing,
                                                 Optional token As CancellationToken = Nothing) As Task(Of List(Of ValradexKernel.Feature.IMMFeature))
        Try
            ' A new list is created on every call, so results from an earlier call are not reused.
            i_IMMFeatureList = New List(Of ValradexKernel.Feature.IMMFeature)

            i_CSVFileNames = CSVFileNames
            i_VM_MainWindow = _ViewModel_MainWindow
            Me.VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar
            i_SelectedLanguage = "gb"
            Window_Main = i_VM_MainWindow.Window()

            ' The wait cursor set here is reset to the arrow in the Finally block, whichever way
            ' the method ends.
            Window_Main.Cursor = Cursors.Wait

            i_Date1 = DateTime.Now
            Dim pgb = i_VM_MainWindow.VM_StatusBar.ProgressBar
            pgb.Maximum = 100
            pgb.Value = 0
            pgb.Visibility = System.Windows.Visibility.Visible

            ' Progress(Of T) captures the current synchronization context when it is constructed,
            ' so this callback runs on the UI thread even though reports come from the Task.Run
            ' body.
            Dim progress = New Progress(Of ClsStatusBarInfo)(
                Sub(info)
                    VM_StatusBar.ProgressBar.IsIndeterminate = info.IsIndeterminate

                    ' The maximum changes only for a determinate report with a positive value; a
                    ' report with PGBMaximum 0 leaves the earlier maximum, such as the initial
                    ' 100, in place.
                    If Not info.IsIndeterminate AndAlso info.PGBMaximum > 0 Then
                        VM_StatusBar.ProgressBar.Maximum = info.PGBMaximum
                    End If

                    ' Empty messages keep the text already shown, so a report can update just one
                    ' of the two fields.
                    If Not String.IsNullOrEmpty(info.Message) Then
                        VM_StatusBar.Hauptaktivität.Text = info.Message
                    End If

                    If Not String.IsNullOrEmpty(info.ProgressMessage) Then
                        VM_StatusBar.Progress.Text = info.ProgressMessage
                    End If
                End Sub)

            ' The token passed to Task.Run only stops the task from starting; once it is running,
            ' cancellation depends on Create_TheExecutionOrderedLists checking the token.
            Await Task.Run(Sub()
                               ' Points the CSV converter resources at the UI culture of the
                               ' thread running this work, so localized strings follow it.
                               Common.Localization.CSVKonverter.Resources.ResourceCSVConverter.Culture = Thread.CurrentThread.CurrentUICulture
                               Dim Localization = New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
                               i_ALLCSVFeatures = New ClsCSVFeatures(New oCSVSettings, Localization)
                               i_CSVSettings = New oCSVSettings
                               i_CSVSettings.Firma = ENUM_COMPANIES.None

                               For Each File In i_CSVFileNames
                                   Dim FileInfo = New FileInfo(File)
                                   i_ALLCSVFeatures.LastCSVFileDir = FileInfo.DirectoryName
                                   ' The company is read from the application settings before each
                                   ' file and cast to the enumeration.
                                   i_CSVSettings.Firma = CType(My.Settings.SelectedFirma, ENUM_COMPANIES)
                                   i_ALLCSVFeatures.Einlesen_CSVDatei(FileInfo.FullName,
                                                                      i_ALLCSVFeatures,
                                                                      i_CSVSettings,
                                                                      ENUM_OPERATION.Import,
                                                                      Nothing,
                                                                      Nothing)
                               Next

                               ' Runs only after all files are read, so the ordered lists are
                               ' built from the combined content of every file.
                               i_ALLCSVFeatures.Create_TheExecutionOrderedLists(token, progress)

                           End Sub, token)

            ' Plane features are appended before the ordered features, so they come first in
            ' FeaturesInExecutionOrder.
            If Me.i_ALLCSVFeatures.PlaneFeatureDictionary.Count > 0 Then
                For Each Item In i_ALLCSVFeatures.PlaneFeatureDictionary
                    i_VM_MainWindow.FeaturesInExecutionOrder.Add(CType(Item.Value, ICSVFeature))
                Next
            End If

            If i_VM_MainWindow IsNot Nothing Then
                For Each Item In i_ALLCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
                    i_VM_MainWindow.FeaturesInExecutionOrder.Add(Item)
                Next
            End If

            Dim fi As New FileInfo(i_VM_MainWindow.BFCFileName)

            ' Vérification pou le dossier de sortie
            If Not fi.Directory.Exists Then
                Trace.WriteLine("Output directory not found exception: " & fi.DirectoryName)
                Throw New Exception("Output directory not found exception: " & fi.DirectoryName)
            End If

            ' Upper-casing makes the match case-insensitive; for example, "out.bfc" gives ".BFC"
            ' and takes the SDK conversion path.
            Select Case fi.Extension.ToUpper


            Case ".BFC"
                Await (New ClsConvertToSDKObjects).ConvertCSVToSDKAsync(i_VM_MainWindow)
            Case ".DMCV"
                Await (New ClsExportToCoreView).ExportToCoreViewAsync(i_VM_MainWindow,
                                                                      token)

            Case Else
                Trace.WriteLine("Unsupported output file exception: " & fi.Extension())
                Throw New Exception("Unsupported output file exception: " & fi.Extension())
            End Select
            VM_StatusBar.Hauptaktivität.Text = "Ready"
            Return i_IMMFeatureList

        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            "Module_ImportCSV - ImportTheCSVFilesAsync()",
                            MessageBoxButton.OK,
                            MessageBoxImage.Warning)
            Return Nothing
        Finally
            ' Window_Main is still Nothing if the failure happened before it was assigned, so the
            ' cursor is reset only when it was set.
            If Window_Main IsNot Nothing Then
                Window_Main.Cursor = Cursors.Arrow
            End If
        End Try

    End Function

End Class
