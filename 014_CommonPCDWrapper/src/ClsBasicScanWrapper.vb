''' <summary>
''' A basic scan and its hits. The scan is found again by its UID; its hits are the BASICHIT
''' commands that follow it in the part program, at most NumHits of them.
''' </summary>
Public Class ClsBasicScanWrapper

    Private ReadOnly Cmd As Command

    Public Sub New(ByVal Uid As ClsUID)
        Cmd = Uid.Cmds.FindByUniqueID(Uid.Hi, Uid.Lo)
    End Sub

    Public ReadOnly Property NumHits As Integer
        Get
            Return Cmd.FeatureCommand.NumHits
        End Get
    End Property

    ''' <summary>The scan's own type names its method.</summary>
    Public ReadOnly Property Method As OBTYPE
        Get
            Return Cmd.Type
        End Get
    End Property

    ''' <summary>The type of the scan's hit commands, those that follow it; 0 when it has none.</summary>
    Public ReadOnly Property HitType As OBTYPE
        Get
            Dim Cmds As Commands = Cmd.Parent
            Dim Pos As Integer = Cmds.IndexOf(Cmd) + 1
            Return If(NumHits > 0 AndAlso Pos <= Cmds.Count, Cmds.Item(Pos).Type, CType(0, OBTYPE))
        End Get
    End Property

    ''' <summary>Each hit's point (DATA_XYZ) and vector (DATA_IJK) in the data set and coordinate system asked for; Index counts from 1.</summary>
    Public Function GetAllHits(ByVal DataSet As FDATA_DATASET, ByVal CoordSys As FDATA_COORDSYS, ByVal AlignID As String) As List(Of ScanHit)
        Dim Hits As New List(Of ScanHit)
        Dim Cmds As Commands = Cmd.Parent
        Dim Pos As Integer = Cmds.IndexOf(Cmd) + 1
        Do While Hits.Count < NumHits AndAlso Pos <= Cmds.Count AndAlso Cmds.Item(Pos).Type = OBTYPE.BASICHIT
            Dim Feat As New ClsFeatureWrapper(Cmds.Item(Pos).FeatureCommand)
            Dim P As New ClsPCDPointDataWrapper, V As New ClsPCDPointDataWrapper
            Feat.GetData(P, FDATA_TYPES.DATA_XYZ, DataSet, CoordSys, AlignID)
            Feat.GetData(V, FDATA_TYPES.DATA_IJK, DataSet, CoordSys, AlignID)
            Hits.Add(New ScanHit With {.Index = Hits.Count + 1, .X = P.X, .Y = P.Y, .Z = P.Z, .I = V.I, .J = V.J, .K = V.K})
            Pos += 1
        Loop
        Return Hits
    End Function

    Public Class ScanHit
        Public Property Index As Integer
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
        Public Property I As Double
        Public Property J As Double
        Public Property K As Double

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0}: {1:F3} {2:F3} {3:F3} / {4:F4} {5:F4} {6:F4}", Index, X, Y, Z, I, J, K)
        End Function
    End Class

End Class
