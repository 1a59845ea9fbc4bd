Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' The commands of a part program read into ClsCommandWrapper, in program order (Item is
''' 0-based). With more than one thread each thread reads one ClsReadArea.
''' </summary>
Public Class ClsCommandsWrapper

    Private ReadOnly Wrapped As ClsCommandWrapper()

    Public Sub New(ByVal Cmds As Commands, Optional ByVal NumberOfThreads As Integer = 1)
        Wrapped = New ClsCommandWrapper(Cmds.Count - 1) {}
        Dim Threads As New List(Of Thread)
        For Each Area As ClsReadArea In ClsReadArea.CreateReadAreas(Cmds.Count, System.Math.Max(1, NumberOfThreads))
            Dim A As ClsReadArea = Area
            Dim T As New Thread(Sub()
                                    For i As Integer = A.StartIndex To A.EndIndex
                                        Wrapped(i - 1) = New ClsCommandWrapper(Cmds.Item(i), Cmds, i)
                                    Next
                                End Sub)
            Threads.Add(T)
            T.Start()
        Next
        Threads.ForEach(Sub(T) T.Join())
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Wrapped.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ClsCommandWrapper
        Get
            Return Wrapped(Index)
        End Get
    End Property

    Public Function ToArray() As ClsCommandWrapper()
        Return CType(Wrapped.Clone(), ClsCommandWrapper())
    End Function

    ''' <summary>What one worker thread gets: its read area.</summary>
    Public Class ClsThreadWorkObject
        Public ReadOnly Property ReadArea As ClsReadArea

        Public Sub New(ByVal Thread As Thread, ByVal ThreadNumber As Integer, ByVal ReadArea As ClsReadArea, ByVal Worker As BackgroundWorker, ByVal WorkArgs As DoWorkEventArgs)
            Me.ReadArea = ReadArea
        End Sub
    End Class

End Class

''' <summary>A range of 1-based command positions, StartIndex to EndIndex inclusive (empty when EndIndex &lt; StartIndex).</summary>
Public Class ClsReadArea
    Public Property StartIndex As Integer
    Public Property EndIndex As Integer

    ''' <summary>
    ''' Splits 1..Count into NumberOfAreas ranges in order, whose sizes differ by at most one
    ''' (10 in 3 gives 1-4, 5-7, 8-10). There are always NumberOfAreas ranges.
    ''' </summary>
    Public Shared Function CreateReadAreas(ByVal Count As Integer, ByVal NumberOfAreas As Integer) As List(Of ClsReadArea)
        Dim Areas As New List(Of ClsReadArea)
        Dim Start As Integer = 1
        For n As Integer = 0 To NumberOfAreas - 1
            Dim Size As Integer = Count \ NumberOfAreas + If(n < Count Mod NumberOfAreas, 1, 0)
            Areas.Add(New ClsReadArea With {.StartIndex = Start, .EndIndex = Start + Size - 1})
            Start += Size
        Next
        Return Areas
    End Function
End Class

''' <summary>Looks commands of a part program up by their ID.</summary>
Public Class ClsCommandsWrapperPCD
    Private ReadOnly Cmds As Commands

    Public Sub New(ByVal Cmds As Commands)
        Me.Cmds = Cmds
    End Sub

    ''' <summary>The last command with this ID as a ClsCommandWrapper; Nothing when the program has none.</summary>
    Public Function ItemInPP(ByVal ID As String) As ClsCommandWrapper
        Dim Cmd As Command = Cmds.Item(ID)
        Return If(Cmd Is Nothing, Nothing, New ClsCommandWrapper(Cmd, Cmds))
    End Function
End Class

''' <summary>A part program with its commands; they are read on first use.</summary>
Public Class ClsPPWrapper
    Public ReadOnly Property PP As PartProgram
    Private _WrappedCommands As ClsCommandsWrapper

    Public Sub New(ByVal PP As PartProgram)
        Me.PP = PP
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return IO.Path.GetFileName(PP.FullName)
        End Get
    End Property

    Public ReadOnly Property WrappedCommands As ClsCommandsWrapper
        Get
            If _WrappedCommands Is Nothing Then _WrappedCommands = New ClsCommandsWrapper(PP.Commands)
            Return _WrappedCommands
        End Get
    End Property

    Public ReadOnly Property WrappedCommandsPCD As ClsCommandsWrapperPCD
        Get
            Return New ClsCommandsWrapperPCD(PP.Commands)
        End Get
    End Property
End Class

''' <summary>The open part programs of the measuring program.</summary>
Public Class ClsPPsWrapper
    Inherits List(Of ClsPPWrapper)

    Public Sub New(ByVal PPs As PartPrograms)
        For i As Integer = 1 To PPs.Count
            Add(New ClsPPWrapper(PPs.Item(i)))
        Next
    End Sub
End Class
