Imports System.Windows

''' <summary>
''' Converts the imported CSV features to SDK features and writes them to the BFC file.
''' </summary>
Public Class ClsConvertToSDKObjects

    Public Async Function ConvertCSVToSDKAsync(_ViewModel_MainWindow As ViewModel.ViewModel_MainWindow) As Task
        Try
            Dim VM_StatusBar = _ViewModel_MainWindow.VM_StatusBar
            VM_StatusBar.Hauptaktivität.Text = "Convert to BFC"
            With VM_StatusBar.ProgressBar
                .Maximum = _ViewModel_MainWindow.FeaturesInExecutionOrder.Count
                .Value = 0
                .Visibility = Visibility.Visible
                .IsIndeterminate = False
            End With

            ' Created on the calling thread, so the progress bar is updated there.
            Dim progress As IProgress(Of Integer) = New Progress(Of Integer)(Sub(value) VM_StatusBar.ProgressBar.Value = value)

            Await Task.Run(
            Sub()
                Dim converter As New ConvertToSDK
                _ViewModel_MainWindow.IMMFeatureList = converter.ConvertICSVFeatureList(_ViewModel_MainWindow.FeaturesInExecutionOrder, progress)
                ConvertToSDK.WriteBFCFile(_ViewModel_MainWindow.BFCFileName, _ViewModel_MainWindow.IMMFeatureList)
            End Sub)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "ClsConvertToSDKObjects - ConvertCSVToSDKAsync()", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' As after the CoreView export, the window is closed after success or error alike.
            _ViewModel_MainWindow.Window.Close()
        End Try
    End Function

End Class
