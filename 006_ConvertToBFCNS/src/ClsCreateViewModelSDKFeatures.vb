' Builds the main window's feature view models on a background thread from the raw feature list it
' already holds. CreateViewModelSDKFeaturesAsync first cancels any earlier run and sizes the
' status-bar progress bar to the feature count. It then hands a progress reporter and token to
' ViewModel_MMFeatures, and progress_ProgressChanged moves the bar. The main window's
' IMMFeatureList and FeaturesInExecutionOrder must be filled before the call.
Imports RshKernel.Feature

Imports ConvertToBFC_NS.ViewModel
Imports System.Reflection.Emit
Imports System.Security.Principal
Imports System.Threading
Imports System.Windows

Public Class ClsCreateViewModelSDKFeatures
    Private i_CancellationTokenSource As CancellationTokenSource
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_StatusBar As ViewModel_StatusBar

    Public Async Function CreateViewModelSDKFeaturesAsync(_ViewModel_MainWindow As ViewModel_MainWindow) As Task

        Try

            i_VM_MainWindow = _ViewModel_MainWindow
            i_VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar

            ' A repeated call cancels and disposes the earlier run's token source, so only the
            ' newest run keeps a live token.
            If Not (i_CancellationTokenSource Is Nothing) Then
                i_CancellationTokenSource.Cancel()
                i_CancellationTokenSource.Dispose()
            End If
            i_CancellationTokenSource = New CancellationTokenSource
            Dim token = i_CancellationTokenSource.Token

            ' Progress(Of T) captures the current synchronization context, so when created on the
            ' UI thread the callback updates the bar there although reports come from the worker.
            Dim progress = New Progress(Of Integer)(AddressOf progress_ProgressChanged)
            If Not (i_VM_MainWindow.IMMFeatureList Is Nothing) Then
                i_VM_StatusBar.ProgressBar.Maximum = i_VM_MainWindow.IMMFeatureList.Count
            End If

            Await Task.Run(
            Sub()
                token.ThrowIfCancellationRequested()

                ' With a null or empty feature list neither view model is replaced.
                If Not i_VM_MainWindow.IMMFeatureList Is Nothing AndAlso i_VM_MainWindow.IMMFeatureList.Count > 0 Then
                    'ProcessAllSDKFeatures
                    i_VM_MainWindow.VM_MMFeatures = New ViewModel_MMFeatures(i_VM_MainWindow.IMMFeatureList, progress, token)

                    'FeatureList
                    i_VM_MainWindow.VM_ICSVFeatures = New ViewModel_ICSVFeatures(i_VM_MainWindow.IMMFeatureList, i_VM_MainWindow.FeaturesInExecutionOrder)

                End If

            End Sub, token)


        Catch ex As System.OperationCanceledException

        Catch ex As Exception
            ' Cancellation ends silently, and any other failure is only shown here and not
            ' rethrown, so awaiting callers never see it.
            MessageBox.Show(ex.Message, "CreateViewModelSDKFeaturesAsync", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally

        End Try

    End Function

    Private Sub progress_ProgressChanged(value As Integer)
        If Not (i_VM_StatusBar Is Nothing) Then
            i_VM_StatusBar.ProgressBar.Value = value
        End If

    End Sub

End Class
