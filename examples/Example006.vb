Imports System.IO
Imports ConvertToBFC_NS
Imports ConvertToBFC_NS.ViewModel

''' <summary>
''' 006: imports a CSV feature file and writes it as a CoreView file (.DMCV), or as a BFC file, which
''' the SDK stand-in refuses for want of a licence.
''' Arguments: [CSV file] [output file, .DMCV or .BFC]; by default data\sample.csv and sample.DMCV in
''' the temp folder.
''' </summary>
Module Example006

    Public Sub Run(args As String())
        Dim csvFile = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "sample.csv"))
        Dim outFile = If(args.Length > 1, args(1), Path.Combine(Path.GetTempPath(), "sample.DMCV"))

        Dim app As New Application With {.ShutdownMode = ShutdownMode.OnExplicitShutdown}
        AddHandler app.Startup,
            Async Sub()
                Dim vm As New ViewModel_MainWindow With {.BFCFileName = outFile}
                Dim window As New Window_ConvertToBFC(vm)
                window.Show()
                ' Reads the file, writes the output and closes the window.
                Await New ClsImportCSV().ImportTheCSVFilesAsync({csvFile}, vm)
                Console.WriteLine(If(File.Exists(outFile), "Written: ", "Not written: ") & outFile)
                app.Shutdown()
            End Sub
        app.Run()
    End Sub

End Module
