' Loads a BFC file under an activated license and converts its features into CSV features and
' operations in execution order. ImportTheBFCFilesAsync shows a wait cursor, cancels any earlier
' run, and loads and converts on a worker thread. Back on the calling thread it stores the ordered
' result in FeaturesInExecutionOrder, where the export and view-model builders read it. The
' license is released in the worker's Finally or the outer one, and the cursor is restored in
' every outcome.
Imports System.Security.Principal

Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading

Imports Common.ProcessINSFile.ProcessINSFile
Imports ConvertToBFC_NS.ViewModel

Public Class ClsImportBFC

    Private i_CancellationTokenSource As CancellationTokenSource

    Private i_Date1 As Date

    Private i_BFCFileName As String
    Private i_VM_MainWindow As ConvertToBFC_NS.ViewModel.ViewModel_MainWindow
    ''' <summary>
    ''' Holds the converted features of the latest import and is replaced on each run.
    ''' </summary>
    Public Property i_ALLCSVFeatures As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
    Private i_CSVSettings As Common.ProcessINSFile.ProcessINSFile.oCSVSettings
    Private i_SelectedLanguage As String
    Private i_SDKLicense As RshKernel.Security.MLicense = Nothing


    ''' <summary>
    ''' The view model is optional: without it the file is still loaded and converted, and the
    ''' result stays only in i_ALLCSVFeatures.
    ''' </summary>
    Public Async Function ImportTheBFCFilesAsync(BFCFileName As String, Optional _ViewModel_MainWindow As ConvertToBFC_NS.ViewModel.ViewModel_MainWindow = Nothing) As Task

        Try

            i_BFCFileName = BFCFileName
            i_VM_MainWindow = _ViewModel_MainWindow
            i_SelectedLanguage = "gb"

            ' Start time for the elapsed-time text built after the worker finishes.
            i_Date1 = Date.Now

            If Not (i_CancellationTokenSource Is Nothing) Then
                i_CancellationTokenSource.Cancel()
                i_CancellationTokenSource.Dispose()
            End If
            i_CancellationTokenSource = New CancellationTokenSource
            Dim token = i_CancellationTokenSource.Token

            If i_VM_MainWindow?.Window IsNot Nothing Then
                i_VM_MainWindow.Window.Cursor = Cursors.Wait
            End If

            Await Task.Run(
            Sub()
                token.ThrowIfCancellationRequested()
                Try

                    i_ALLCSVFeatures = New Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
                    i_CSVSettings = New Common.ProcessINSFile.ProcessINSFile.oCSVSettings()
                    i_CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.FA_BIMOBJECT

                    ' An existing license object is reused, and it is activated before loading so
                    ' that loading and conversion both run while it is held.
                    If i_SDKLicense Is Nothing Then
                        i_SDKLicense = New RshKernel.Security.MLicense
                    End If
                    i_SDKLicense.ActiveLastLicense()

                    Dim aFeatures As New List(Of RshKernel.Feature.IMMFeature)
                    Dim FeatureLoader As New RshKernel.Feature.MMFeatureStatic
                    ' LoadBFC fills aFeatures in place; the same list is then handed to the view
                    ' model and converted.
                    FeatureLoader.LoadBFC(BFCFileName, aFeatures, Nothing)
                    If i_VM_MainWindow IsNot Nothing Then i_VM_MainWindow.IMMFeatureList = aFeatures
                    ' The loaded features become CSV features and operations in execution order.
                    i_ALLCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder = New ConvertToSDK().ConvertBFCToCSVFeatures(aFeatures, BFCFileName)

                    For Each item In aFeatures
                        Dim aCircle = TryCast(item, RshKernel.Feature.MMF_Circle)
                    Next
                Finally

                    ' Releasing here frees the license as soon as the worker ends, even when
                    ' loading throws; setting the field to Nothing keeps the outer Finally from
                    ' releasing it a second time.
                    If Not (i_SDKLicense Is Nothing) Then
                        i_SDKLicense.ReleaseLicense()
                        i_SDKLicense = Nothing
                    End If

                End Try


            End Sub, token)

            Dim aDate = Date.Now
            ' Elapsed time is taken from the tick difference; 3725 seconds formats as 01:02:05
            ' through the zero padding below, and Hours is only the hours component, so whole days
            ' are not shown.
            Dim aSpan = New TimeSpan(aDate.Ticks - Me.i_Date1.Ticks)
            Dim aTitle = "Time for analysing the possibility to add groups:"
            Dim str As String = String.Empty

            str &= aTitle & vbNewLine
            str &= vbNewLine
            str &= "      " & aSpan.Hours.ToString().PadLeft(2, "0"c) & ":" & aSpan.Minutes.ToString().PadLeft(2, "0"c) & ":" & aSpan.Seconds.ToString().PadLeft(2, "0"c)

            If Not (i_VM_MainWindow Is Nothing) Then
                ' Assigned after the await, so the property changes on the calling thread rather
                ' than on the worker.
                i_VM_MainWindow.FeaturesInExecutionOrder = Me.i_ALLCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
            End If

        Catch ex As System.OperationCanceledException

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ImportTheBFCFilesAsync", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally

            If Not (i_SDKLicense Is Nothing) Then
                i_SDKLicense.ReleaseLicense()
                i_SDKLicense = Nothing
            End If

            If i_VM_MainWindow?.Window IsNot Nothing Then
                ' Restores the cursor set before the worker, whether the import succeeded, was
                ' cancelled or failed.
                i_VM_MainWindow.Window.Cursor = Cursors.Arrow
            End If
        End Try

    End Function


End Class
