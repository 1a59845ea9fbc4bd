''' <summary>
''' One command of a part program with what the views and writers read of it; everything is
''' handed on to the wrapped PCDLRN.Command.
''' </summary>
Public Class ClsCommandWrapper

    Public ReadOnly Property Cmd As Command
    Public ReadOnly Property Parent As Commands
    ''' <summary>1-based position in Parent.</summary>
    Public ReadOnly Property Index As Integer
    Public Property Uid As ClsUID
    ''' <summary>The basic-scan view of this command, made once by its first reader.</summary>
    Public Property WBasicScan As ClsBasicScanWrapper

    Public Sub New(ByVal Cmd As Command, Optional ByVal Parent As Commands = Nothing, Optional ByVal Index As Integer = 0, Optional ByVal Uid As ClsUID = Nothing)
        Me.Cmd = Cmd
        Me.Parent = If(Parent, Cmd.Parent)
        Me.Index = If(Index > 0, Index, Me.Parent.IndexOf(Cmd))
        Me.Uid = If(Uid, New ClsUID(Cmd, Me.Parent))
    End Sub

    Public Shared Widening Operator CType(ByVal W As ClsCommandWrapper) As Command
        Return W?.Cmd
    End Operator

    Public ReadOnly Property ID As String
        Get
            Return Cmd.ID
        End Get
    End Property

    Public ReadOnly Property Type As OBTYPE
        Get
            Return Cmd.Type
        End Get
    End Property

    Public ReadOnly Property TypeDescription As String
        Get
            Return Cmd.TypeDescription
        End Get
    End Property

    Public ReadOnly Property AlignmentCommand As AlignCmnd
        Get
            Return Cmd.AlignmentCommand
        End Get
    End Property

    Public ReadOnly Property WFeature As ClsFeatureWrapper
        Get
            Return New ClsFeatureWrapper(Cmd.FeatureCommand)
        End Get
    End Property

    Public Function GetText(ByVal Field As ENUM_FIELD_TYPES, Optional ByVal Idx As Integer = 0) As String
        Return Cmd.GetText(Field, Idx)
    End Function

    Public Function GetFieldValue(ByVal Field As ENUM_FIELD_TYPES, Optional ByVal Idx As Integer = 0) As String
        Return Cmd.GetFieldValue(Field, Idx)
    End Function

    Public Function GetToggleValue(ByVal Field As ENUM_FIELD_TYPES, Optional ByVal Idx As Integer = 0) As Integer
        Return Cmd.GetToggleValue(Field, Idx)
    End Function

    Public Function GetToolkitData(ByVal Name As String) As Object
        Return Cmd.GetToolkitData(Name)
    End Function

    ''' <summary>
    ''' The prehit distance in force at this command: the value of the last MODAL_PREHITDIST
    ''' command at or before it; 0 when there is none.
    ''' </summary>
    Public Function GetCurrentPrehit() As Double
        For i As Integer = Parent.IndexOf(Cmd) To 1 Step -1
            Dim C As Command = Parent.Item(i)
            Dim d As Double ' the text as written, in the machine's culture
            If C.Type = OBTYPE.MODAL_PREHITDIST Then Return If(Double.TryParse(C.GetText(ENUM_FIELD_TYPES.FLD_DISTANCE, 0), d), d, 0)
        Next
        Return 0
    End Function

    Public Overrides Function ToString() As String
        Return $"{ID} ({Type})"
    End Function

#Region "Arms and flags"

    Public ReadOnly Property MasterArm As Boolean
        Get
            Return Cmd.MasterArm
        End Get
    End Property
    Public ReadOnly Property SlaveArm As Boolean
        Get
            Return Cmd.SlaveArm
        End Get
    End Property
    Public ReadOnly Property BothArms As Boolean
        Get
            Return Cmd.BothArms
        End Get
    End Property
    Public ReadOnly Property Skipped As Boolean
        Get
            Return Cmd.Skipped
        End Get
    End Property

    Public ReadOnly Property IsActiveTip As Boolean
        Get
            Return Cmd.IsActiveTip
        End Get
    End Property
    Public ReadOnly Property IsAlignment As Boolean
        Get
            Return Cmd.IsAlignment
        End Get
    End Property
    Public ReadOnly Property IsComment As Boolean
        Get
            Return Cmd.IsComment
        End Get
    End Property
    Public ReadOnly Property IsConstructedFeature As Boolean
        Get
            Return Cmd.IsConstructedFeature
        End Get
    End Property
    Public ReadOnly Property IsDCCFeature As Boolean
        Get
            Return Cmd.IsDCCFeature
        End Get
    End Property
    Public ReadOnly Property IsDimension As Boolean
        Get
            Return Cmd.IsDimension
        End Get
    End Property
    Public ReadOnly Property IsFeature As Boolean
        Get
            Return Cmd.IsFeature
        End Get
    End Property
    Public ReadOnly Property IsFlowControl As Boolean
        Get
            Return Cmd.IsFlowControl
        End Get
    End Property
    Public ReadOnly Property IsModal As Boolean
        Get
            Return Cmd.IsModal
        End Get
    End Property
    Public ReadOnly Property IsMove As Boolean
        Get
            Return Cmd.IsMove
        End Get
    End Property
    Public ReadOnly Property IsToolkitCommand As Boolean
        Get
            Return Cmd.IsToolkitCommand
        End Get
    End Property
    ''' <summary>A feature that is measured, i.e. not constructed from others.</summary>
    Public ReadOnly Property IsMeasuredFeature As Boolean
        Get
            Return Cmd.IsFeature AndAlso Not Cmd.IsConstructedFeature
        End Get
    End Property

    ' The kinds the command object has no flag for, from the command's type. No command type the code names is of
    ' the other kinds asked below (array index, attach, bundled, file I/O, statistics, ...), so those flags stay False.
    Private Shared ReadOnly Kinds As New Dictionary(Of OBTYPE, String) From {
        {OBTYPE.BASICHIT, "Hit"}, {OBTYPE.BASICSCAN, "BasicScan"}, {OBTYPE.CO_TRACEFIELD, "TraceField"}, {OBTYPE.PROBE_IDENTIFICATION, "LoadProbe"},
        {OBTYPE.DIMFORMAT, "DimFormat"}, {OBTYPE.cmd_ALIGNMENT_CALIBRATE, "Calibration"}, {OBTYPE.cmd_ALIGNMENT_STORE_CALIBRATE, "Calibration"},
        {OBTYPE.cmd_CALIBRATE_END_FOR_ANGLE_CONTROL, "Calibration"}, {OBTYPE.cmd_CALIBRATE_END_SYSTEM, "Calibration"}}

    Private Function IsKind(ByVal Kind As String) As Boolean
        Dim K As String = Nothing
        Return Kinds.TryGetValue(Cmd.Type, K) AndAlso K = Kind
    End Function

    Public ReadOnly Property IsArrayIndex As Boolean
        Get
            Return IsKind("ArrayIndex")
        End Get
    End Property
    Public ReadOnly Property IsAttach As Boolean
        Get
            Return IsKind("Attach")
        End Get
    End Property
    Public ReadOnly Property IsBasicScan As Boolean
        Get
            Return IsKind("BasicScan")
        End Get
    End Property
    Public ReadOnly Property IsBundledCommand As Boolean
        Get
            Return IsKind("Bundled")
        End Get
    End Property
    Public ReadOnly Property IsCalibration As Boolean
        Get
            Return IsKind("Calibration")
        End Get
    End Property
    Public ReadOnly Property IsDimFormat As Boolean
        Get
            Return IsKind("DimFormat")
        End Get
    End Property
    Public ReadOnly Property IsDimInfo As Boolean
        Get
            Return IsKind("DimInfo")
        End Get
    End Property
    Public ReadOnly Property IsDisplayMetaFile As Boolean
        Get
            Return IsKind("DisplayMetaFile")
        End Get
    End Property
    Public ReadOnly Property IsExternalCommand As Boolean
        Get
            Return IsKind("External")
        End Get
    End Property
    Public ReadOnly Property IsFileIOCommand As Boolean
        Get
            Return IsKind("FileIO")
        End Get
    End Property
    Public ReadOnly Property IsHit As Boolean
        Get
            Return IsKind("Hit")
        End Get
    End Property
    Public ReadOnly Property IsLeapfrog As Boolean
        Get
            Return IsKind("Leapfrog")
        End Get
    End Property
    Public ReadOnly Property IsLoadMachine As Boolean
        Get
            Return IsKind("LoadMachine")
        End Get
    End Property
    Public ReadOnly Property IsLoadProbe As Boolean
        Get
            Return IsKind("LoadProbe")
        End Get
    End Property
    Public ReadOnly Property IsOptionProbe As Boolean
        Get
            Return IsKind("OptionProbe")
        End Get
    End Property
    Public ReadOnly Property IsOptMotion As Boolean
        Get
            Return IsKind("OptMotion")
        End Get
    End Property
    Public ReadOnly Property IsScan As Boolean
        Get
            Return IsKind("Scan") OrElse IsBasicScan
        End Get
    End Property
    Public ReadOnly Property IsStatistic As Boolean
        Get
            Return IsKind("Statistic")
        End Get
    End Property
    Public ReadOnly Property IsTempComp As Boolean
        Get
            Return IsKind("TempComp")
        End Get
    End Property
    Public ReadOnly Property IsTraceField As Boolean
        Get
            Return IsKind("TraceField")
        End Get
    End Property

#End Region

End Class

''' <summary>The feature data of a command (its PCDLRN.FeatCmd).</summary>
Public Class ClsFeatureWrapper

    Private ReadOnly Feat As FeatCmd

    Public Sub New(ByVal Feat As FeatCmd)
        Me.Feat = Feat
    End Sub

    Public ReadOnly Property NumHits As Integer
        Get
            Return Feat.NumHits
        End Get
    End Property

    ''' <summary>The nominal center; (0,0,0) when none was put into the feature.</summary>
    Public ReadOnly Property TheoCenter As Point
        Get
            Dim Pd As New ClsPCDPointDataWrapper
            GetData(Pd, FDATA_TYPES.DATA_XYZ, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.PART)
            Return New Point(Pd.X, Pd.Y, Pd.Z)
        End Get
    End Property

    Public ReadOnly Property TheoVector As Vektor3
        Get
            Dim Pd As New ClsPCDPointDataWrapper
            GetData(Pd, FDATA_TYPES.DATA_IJK, FDATA_DATASET.DS_NOMINAL, FDATA_COORDSYS.PART)
            Return Pd.ToVector
        End Get
    End Property

    ''' <summary>Reads point data into Pd; False, and Pd unchanged, when the feature holds none of this kind.</summary>
    Public Function GetData(ByVal Pd As ClsPCDPointDataWrapper, ByVal Type As FDATA_TYPES, ByVal DataSet As FDATA_DATASET, ByVal CoordSys As FDATA_COORDSYS,
                            Optional ByVal AlignID As String = "", Optional ByVal Plane As ENUM_PLANE_TYPE = 0) As Boolean
        Dim Data As PointData = Nothing
        If Not Feat.GetData(Data, Type, DataSet, CoordSys, AlignID, Plane) Then Return False
        Pd.X = Data.X : Pd.Y = Data.Y : Pd.Z = Data.Z
        Pd.I = Data.I : Pd.J = Data.J : Pd.K = Data.K
        Return True
    End Function

End Class

''' <summary>Point data (X, Y, Z with I, J, K) as the feature reads hand it back.</summary>
Public Class ClsPCDPointDataWrapper
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double
    Public Property I As Double
    Public Property J As Double
    Public Property K As Double

    Public Function ToVector() As Vektor3
        Return New Vektor3(I, J, K)
    End Function
End Class

Public Class ClsEnum
    Public Enum ENUM_GENERIC_FEATURE_TYPES
        LINE = 1
        SPHERE = 2
    End Enum
End Class
