Imports Common.ExportToIGES

''' <summary>
''' 002: builds the IGES global section of a file name of the caller's choice and prints it.
''' </summary>
Module Example002

    Public Sub Run(args As String())
        Dim export As New clsExportToIges
        export.Header.FileName = If(args.Length > 0, args(0), "example.igs")
        For Each line As String In export.CreateIGESFormattedHeaderLines()
            Console.WriteLine(line)
        Next
    End Sub

End Module
