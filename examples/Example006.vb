Imports System.IO
Imports ConvertToBFC_NS
Imports ConvertToBFC_NS.ViewModel

''' <summary>
''' 006: imports a CSV feature file and writes it as a CoreView file (.DMCV), or as a BFC file, which
''' the SDK stand-in refuses for want of a licence; a .BFC input is loaded, and refused likewise.
''' After a .BFC run it prints how many feature view models were built from the SDK features.
''' Arguments: [CSV or BFC file] [output file, .DMCV or .BFC]; by default data\sample.csv and
''' sample.DMCV in the temp folder.
''' </summary>
Module Example006

    Public Sub Run(args As String())
        Dim inFile = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.csv"))
        Dim outFile = If(args.Length > 1, args(1), Path.Combine(Path.GetTempPath(), "sample.DMCV"))

        Dim app As New Application With {.ShutdownMode = ShutdownMode.OnExplicitShutdown}
        AddHandler app.Startup,
            Async Sub()
                Dim vm As New ViewModel_MainWindow With {.BFCFileName = outFile}
                Dim window As New Window_ConvertToBFC(vm)
                window.Show()
                If Path.GetExtension(inFile).ToUpper = ".BFC" Then
                    ' Loads the BFC file, which the SDK stand-in refuses for want of a licence.
                    Await New ClsImportBFC().ImportTheBFCFilesAsync(inFile, vm)
                Else
                    ' Reads the file, writes the output and closes the window.
                    Await New ClsImportCSV().ImportTheCSVFilesAsync({inFile}, vm)
                    Console.WriteLine(If(File.Exists(outFile), "Written: ", "Not written: ") & outFile)
                End If
                If {inFile, outFile}.Any(Function(f) Path.GetExtension(f).ToUpper = ".BFC") Then
                    ' The SDK features converted before the refusal become feature view models.
                    Await New ClsCreateViewModelSDKFeatures().CreateViewModelSDKFeaturesAsync(vm)
                    Console.WriteLine("Feature view models built: " & If(vm.VM_MMFeatures?.FeatureNames.Count, 0))
                End If
                app.Shutdown()
            End Sub
        app.Run()
    End Sub

End Module
