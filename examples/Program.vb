''' <summary>
''' One short example per library part, selected by the first argument (e.g. "002").
''' </summary>
Module Program

    ''' <summary>
    ''' WPF windows need a single-threaded apartment thread, so this attribute must stay on Main.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        Dim part As String = If(args.Length > 0, args(0), "")
        ' The chosen example gets only the arguments after the part number; with no arguments the
        ' part is empty and falls to the usage text.
        Dim rest As String() = args.Skip(1).ToArray()
        Select Case part
            Case "001" : Example001.Run(rest)
            Case "002" : Example002.Run(rest)
            Case "003" : Example003.Run(rest)
            Case "004" : Example004.Run(rest)
            Case "006" : Example006.Run(rest)
            Case "007" : Example007.Run(rest)
            Case "008" : Example008.Run(rest)
            Case Else
                Console.WriteLine("Usage: Examples <part> [arguments]   parts: 001 002 003 004 006 007 008")
        End Select
    End Sub

End Module
