' Stand-in for the measuring program's automation library (host program, not rebuilt): application, part programs and command lists, kept in memory.
Imports System.Runtime.InteropServices

' Every instance (New or CreateObject("PCDLRN.Application")) stands for the one running program: all see the same part programs.
<ProgId("PCDLRN.Application")>
Public Class Application
    Private Shared Running As PartPrograms
    Public Property Visible As Boolean
    Public Property StatusBar As String = ""

    Public Sub New()
        Threading.Interlocked.CompareExchange(Running, New PartPrograms(Me), Nothing)
    End Sub

    Public ReadOnly Property PartPrograms As PartPrograms
        Get
            Return Running
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return GetType(Application).Assembly.Location
        End Get
    End Property

    Public ReadOnly Property ActivePartProgram As PartProgram
        Get
            Return PartPrograms.Active
        End Get
    End Property
End Class

Public Interface IPartPrograms
    ReadOnly Property Parent As Application
End Interface

Public Class PartPrograms
    Implements IPartPrograms
    Private ReadOnly L As New List(Of PartProgram)
    Friend Active As PartProgram

    Friend Sub New(app As Application)
        Parent = app
    End Sub

    Public ReadOnly Property Parent As Application Implements IPartPrograms.Parent

    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property

    ' 1-based; Nothing when out of range.
    Default Public ReadOnly Property Item(index As Integer) As PartProgram
        Get
            Return If(index >= 1 AndAlso index <= L.Count, L(index - 1), Nothing)
        End Get
    End Property

    ' A new, empty part program; it becomes the active one.
    Public Function Add(name As String) As PartProgram
        SyncLock L
            Active = New PartProgram(Me, name)
            L.Add(Active)
            Return Active
        End SyncLock
    End Function
End Class

Public Interface IPartProgram
    ReadOnly Property CadModel As CadModel
End Interface

Public Class PartProgram
    Implements IPartProgram

    Friend Sub New(pps As PartPrograms, name As String)
        Parent = pps
        FullName = name
        Commands = New Commands(Me)
        CadModel = New CadModel(Me)
    End Sub

    Public ReadOnly Property Parent As PartPrograms
    Public ReadOnly Property FullName As String
    Public ReadOnly Property Commands As Commands
    Public ReadOnly Property CadModel As CadModel Implements IPartProgram.CadModel
    Public Property CurrentArm As PPArm
    Public Property ConnectedToSlave As Boolean

    Public ReadOnly Property Application As Application
        Get
            Return Parent.Parent
        End Get
    End Property
End Class

' The program's command list: 1-based, new commands go after the insertion point, which then moves onto them.
Public Class Commands
    Friend ReadOnly L As New List(Of Rec)
    Private InsertionPoint As Rec
    Private LastUid As Integer
    Private Shared LastProgram As Integer
    Private ReadOnly Hi As Integer = Threading.Interlocked.Increment(LastProgram)

    Friend Sub New(pp As PartProgram)
        Parent = pp
    End Sub

    Public ReadOnly Property Parent As PartProgram

    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property

    Private Function Wrap(r As Rec) As Command
        Return If(r Is Nothing, Nothing, New Command(Me, r))
    End Function

    ' By ID (a String) or by 1-based position; Nothing when absent. Item is also called as a statement, so it is a method and At the default.
    Public Function Item(index As Object) As Command
        If TypeOf index Is String Then Return If(CStr(index) = "", Nothing, Wrap(L.FindLast(Function(r) String.Equals(r.Id, CStr(index), StringComparison.OrdinalIgnoreCase))))
        Dim i As Integer = CInt(index)
        Return If(i >= 1 AndAlso i <= L.Count, Wrap(L(i - 1)), Nothing)
    End Function

    Default Public ReadOnly Property At(index As Object) As Command
        Get
            Return Item(index)
        End Get
    End Property

    Friend Function NewRec(type As OBTYPE) As Rec
        LastUid += 1
        Return New Rec With {.Type = If(type = OBTYPE.TRANS_OFFSET_ALIGN, OBTYPE.TRANSOFF_ALIGN, type), .Hi = Hi, .Lo = LastUid, .Arm = CInt(Parent.CurrentArm)}
    End Function

    Public Function Add(type As OBTYPE, Optional autoPosition As Boolean = True) As Command
        Dim r As Rec = NewRec(type)
        L.Insert(If(InsertionPoint Is Nothing, L.Count, L.IndexOf(InsertionPoint) + 1), r)
        InsertionPoint = r
        ' A new tip command starts with the tip in force before it: its ID and its diameter (THEO_DIA_FIELD, which the host puts).
        If type = OBTYPE.ACTIVE_TIP Then
            Dim before As Rec = L.Take(L.IndexOf(r)).LastOrDefault(Function(p) p.Type = OBTYPE.ACTIVE_TIP)
            r.Tip = New ActiveTipCmd With {.TipID = If(before?.Tip?.TipID, "")}
            Dim d As String = Nothing
            If before IsNot Nothing AndAlso before.Fields.TryGetValue(Rec.Key(ENUM_FIELD_TYPES.THEO_DIA_FIELD, 0), d) Then r.Fields(Rec.Key(ENUM_FIELD_TYPES.THEO_DIA_FIELD, 0)) = d
        End If
        Return Wrap(r)
    End Function

    ' A removed command is in no list: the insertion point stays where the removal left it.
    Public Sub InsertionPointAfter(cmd As Command)
        If cmd Is Nothing OrElse L.Contains(cmd.R) Then InsertionPoint = cmd?.R
    End Sub

    Friend Sub Remove(r As Rec)
        Dim i As Integer = L.IndexOf(r)
        If i < 0 Then Return
        If InsertionPoint Is r Then InsertionPoint = If(i > 0, L(i - 1), Nothing)
        L.RemoveAt(i)
    End Sub

    Public Function FindByUniqueID(hi As Integer, lo As Integer) As Command
        Return Wrap(L.Find(Function(r) r.Hi = hi AndAlso r.Lo = lo))
    End Function

    ' 1-based position, 0 when the command is not in this list.
    Public Function IndexOf(cmd As Command) As Integer
        Return L.IndexOf(cmd.R) + 1
    End Function

    Public ReadOnly Property LastCommand As Command
        Get
            Return Wrap(L.LastOrDefault())
        End Get
    End Property

    Public ReadOnly Property CurrentCommand As Command
        Get
            Return Wrap(If(InsertionPoint, L.LastOrDefault()))
        End Get
    End Property

    ' The last alignment start or recall at or before the insertion point.
    Public ReadOnly Property CurrentAlignment As Command
        Get
            Dim i As Integer = If(InsertionPoint Is Nothing, L.Count - 1, L.IndexOf(InsertionPoint))
            Do While i >= 0 AndAlso L(i).Type <> OBTYPE.START_ALIGN AndAlso L(i).Type <> OBTYPE.RECALL_ALIGN
                i -= 1
            Loop
            Return If(i < 0, Nothing, Wrap(L(i)))
        End Get
    End Property
End Class

Public Class ToolkitInternalCommands
    Friend ReadOnly L As New List(Of Command)

    Friend Sub New(owner As Command)
        Parent = owner
    End Sub

    Public ReadOnly Property Parent As Command

    Public ReadOnly Property Count As Integer
        Get
            Return L.Count
        End Get
    End Property

    Public ReadOnly Property Item(index As Integer) As Command
        Get
            Return L(index - 1)
        End Get
    End Property

    ' A command the host adds inside the toolkit command; it is not in the program's command list.
    Public Function Add(type As OBTYPE) As Command
        Dim c As New Command(Parent.Parent, Parent.Parent.NewRec(type))
        L.Add(c)
        Return c
    End Function
End Class
