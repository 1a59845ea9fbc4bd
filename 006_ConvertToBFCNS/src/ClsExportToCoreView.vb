' Writes the main window's features, in execution order, to a CoreView text file on a background
' thread and reports progress to the status bar. ExportToCoreViewAsync writes a header and lets
' each operation or feature write its own lines through ExportToCoreView. It collects every item
' that reports failure and finishes with ENDFIL. Progress reaches progress_ProgressChanged on the
' UI thread, any failed features are shown in a dialog once the file is done, and the main window
' is closed in every outcome. FeaturesInExecutionOrder and FI_OutFile must be set beforehand.
Imports System.IO
Imports System.Threading
Imports System.Windows

Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.BasisKlassen

Public Class ClsExportToCoreView
    Private i_IsExportOnlyMarkedFum As Boolean
    Private i_FI_CoreView As System.IO.FileInfo
    Private i_VM_MainWindow As ConvertToBFC_NS.ViewModel.ViewModel_MainWindow
    Private i_VM_StatusBar As ConvertToBFC_NS.ViewModel.ViewModel_StatusBar
    ''' <summary>
    ''' Filled during the export and used as the failure dialog's DataContext; it is cleared at the
    ''' start of each run.
    ''' </summary>
    Private i_CSVFeaturesThatFailedToIPExport As New List(Of ClsCSVFeature)

    Public Async Function ExportToCoreViewAsync(_ViewModel_MainWindow As ConvertToBFC_NS.ViewModel.ViewModel_MainWindow, Optional token As CancellationToken = Nothing) As Task

        Try

            i_VM_MainWindow = _ViewModel_MainWindow
            i_VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar

            ' The bar uses a fixed 0 to 100 scale because each report carries a percentage, not an
            ' item count.
            With i_VM_MainWindow.VM_StatusBar.ProgressBar
                .Maximum = 100
                .Value = 0
                .Visibility = Visibility.Visible
                .IsIndeterminate = False
            End With
            i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = "Export to Coreview"


            Trace.WriteLine("Module_ExportToCoreView - ExportToCoreViewAsync()")

            Dim progress As IProgress(Of ClsStatusBarInfo) = New Progress(Of ClsStatusBarInfo)(AddressOf progress_ProgressChanged)
            Dim i_CSVFeatures = i_VM_MainWindow.FeaturesInExecutionOrder

            Await Task.Run(
            Sub()

                Me.i_CSVFeaturesThatFailedToIPExport.Clear()

                ' FileMode.Create replaces an existing output file; the StreamWriter owns the
                ' stream and closes it when the Using block ends, also on cancellation or error.
                Dim stream As FileStream = New FileStream(i_VM_MainWindow.FI_OutFile.FullName, FileMode.Create, FileAccess.Write)
                Using streamWriter As StreamWriter = New StreamWriter(stream)

                    Dim info = New ClsStatusBarInfo()

                    Dim text = "Exporting to CoreView File     "
                    Dim counter = 0
                    Dim icsvFeaturesCount = i_CSVFeatures.Count

                    'Write the Header of the new INSFile 

                    streamWriter.WriteLine("$$ CoreView Export - CSV Converter " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build)
                    streamWriter.WriteLine()
                    ' The header names the output file by its name only, without the folder.
                    streamWriter.WriteLine("FILNAM / '" & i_VM_MainWindow.FI_OutFile.Name & "'")
                    streamWriter.WriteLine("UNITS / MM, ANGDEC")

                    For Each item In i_CSVFeatures
                        ' Cancellation is checked once per item, so a cancelled export leaves a
                        ' partly written file without the closing ENDFIL line.
                        token.ThrowIfCancellationRequested()

                        If TypeOf item Is CSV_OPR Then
                            Dim aOpr = CType(item, CSV_OPR)

                            ' DIST operations are not asked to export and only their own feature
                            ' is recorded; for any other operation a False result records every
                            ' feature the operation runs, not just the operation's own feature.
                            Select Case aOpr.OperationType
                                Case "DIST" 'unsupported for the moment
                                    Me.i_CSVFeaturesThatFailedToIPExport.Add(aOpr.CSVFeature)
                                    Trace.WriteLine($"Unsupported: " & aOpr.CSVFeature.CSVFeatureName)
                                Case Else
                                    If aOpr.ExportToCoreView(streamWriter) = False Then
                                        For Each feature In aOpr.FeatureInExecutionOrder
                                            Me.i_CSVFeaturesThatFailedToIPExport.Add(feature)
                                            Trace.WriteLine($"Unsupported: " & feature.CSVFeatureName)
                                        Next
                                    Else
                                        Trace.WriteLine($"Supported: " & aOpr.CSVFeature.CSVFeatureName)
                                    End If
                            End Select

                        End If

                        If TypeOf item Is ClsCSVFeature Then
                            Dim aGroup = CType(item, ClsCSVFeature)

                            ' A plain feature writes its own lines; on False the feature itself is
                            ' recorded as failed.
                            If aGroup.ExportToCoreView(streamWriter) = False Then
                                Me.i_CSVFeaturesThatFailedToIPExport.Add(aGroup)
                                Trace.WriteLine($"Unsupported: " & aGroup.CSVFeatureName)
                            Else
                                Trace.WriteLine($"Supported: " & aGroup.CSVFeatureName)
                            End If

                        End If

                        counter += 1
                        ' A new info object is made for each report because Progress posts
                        ' asynchronously, and the UI may read a report after the loop has moved
                        ' on.
                        info = New ClsStatusBarInfo()
                        info.Message = text & " " & item.ID & " ... " & counter & " of " & icsvFeaturesCount
                        ' The / operator divides as Double, then CInt rounds to the nearest value
                        ' with ties to even: item 3 of 8 gives 37.5, which becomes 38.
                        info.Value = CInt(counter / icsvFeaturesCount * 100)

                        progress.Report(info)
                        Trace.Flush()

                    Next

                    streamWriter.WriteLine()
                    streamWriter.WriteLine("ENDFIL")

                End Using


            End Sub, token)

            ' This runs on the calling thread after the await, so the dialog can be shown modally
            ' here.
            If Me.i_CSVFeaturesThatFailedToIPExport.Count > 0 Then
                Dim aWindow = New ConvertToBFC_NS.Window_FeaturesThatFailedToImport(Window_FeaturesThatFailedToImport.ENUM_FILEOPERATION.IPEXPORT) With {.DataContext = Me.i_CSVFeaturesThatFailedToIPExport}
                aWindow.ShowDialog()

            End If

            Trace.WriteLine("Module_ExportToCoreView - ExportToCoreViewAsync()")
            Trace.Flush()

        Catch ex As System.OperationCanceledException

        Catch ex As Exception
            ' Errors are only shown, not rethrown; cancellation is silent.
            MessageBox.Show(ex.Message, "Module_ExportToCoreView - ExportToCoreViewAsync()", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Closing here shuts the main window after a finished export, a cancellation or an
            ' error alike.
            i_VM_MainWindow.Window.Close()
        End Try

    End Function

    Private Sub progress_ProgressChanged(info As ClsStatusBarInfo)

        ' An empty message keeps the previous status text while the bar value still updates.
        If Not (String.IsNullOrEmpty(info.Message)) Then
            i_VM_StatusBar.Hauptaktivität.Text = info.Message
        End If

        i_VM_StatusBar.ProgressBar.Value = info.Value

    End Sub

End Class
