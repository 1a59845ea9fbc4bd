Imports System.IO
Imports Common.PCDmis.ProbeData

''' <summary>
''' 001: reads a probe file (default data\probe.dat beside the program) and prints its items, the
''' joint angles of the probe heads and the tips. A line at column 1 starts an item (its key); the
''' indented lines below it are the item's lines. Items with a hotspot line are tips, and their
''' parent is the last probe item.
''' </summary>
Module Example001

    Public Sub Run(args As String())
        Dim file As String = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "probe.dat"))
        Dim linesPerItem As New Dictionary(Of String, List(Of String))
        Dim key As String = Nothing
        For Each line As String In IO.File.ReadAllLines(file)
            If line.Trim.Length = 0 Then Continue For
            If Not Char.IsWhiteSpace(line(0)) Then
                key = line.Trim
                linesPerItem(key) = New List(Of String)
            ElseIf key IsNot Nothing Then
                linesPerItem(key).Add(line.TrimStart)
            End If
        Next

        ' Tips are read on their own; all other items go into the item list.
        Dim tips = linesPerItem.Where(Function(e) e.Value.Exists(Function(l) l.StartsWith("hotspot"))).ToList()
        Dim items As New ProbedatItemsCollection(linesPerItem.Except(tips).ToDictionary(Function(e) e.Key, Function(e) e.Value))
        Dim probe As ProbedatItem = Nothing
        For Each item As ProbedatItem In items
            If item.IsProbe() Then probe = item
            Console.WriteLine($"Item  {item}: type {item.ConnectionType}, component {item.GetComponentType(Nothing, Nothing)}, probe {item.IsProbe()}")
            If item.AutojointDictionary IsNot Nothing Then
                Dim head As New ProbeHead(item)
                Console.WriteLine($"Head  {head}: A = {head.AutojointA}, B = {head.AutojointB}")
            End If
        Next
        For Each entry In tips
            Dim tip As New Tip(entry.Value, probe, entry.Key)
            Console.WriteLine($"Tip   {tip} of {probe}: point {tip.Point}, vector {tip.Vector}, diameter {tip.Diameter}")
        Next
    End Sub

End Module
