' The features of a measuring plan (PMP/RMEAS), with their RPS alignment roles.
Partial Public Module ProcessINSFile

    ''' <summary>The axes an RPS role acts on.</summary>
    Public Class PMPAlnAxis
        Public Property X As Boolean
        Public Property Y As Boolean
        Public Property Z As Boolean

        ''' <summary>True when the feature fixes at least one axis of the reference point system (RPS).</summary>
        Public ReadOnly Property IsRPSFeature As Boolean
            Get
                Return X OrElse Y OrElse Z
            End Get
        End Property
    End Class

    ''' <summary>The RPS role of a plan feature, parsed from its token (H, F, h, f with the axes x/y/z).</summary>
    Public Class PMPAlnInfo
        Public Property AlnString As String
        Public Property IsHauptaufnahmepunkt As Boolean
        Public Property IsSmallh As Boolean
        Public Property IsSmallf As Boolean
        Public Property AlnFeature_H As PMPAlnAxis
        Public Property AlnFeature_F As PMPAlnAxis
        Public Property AdjustFeature_h As PMPAlnAxis
        Public Property AdjustFeature_f As PMPAlnAxis
        Public Property IsLevel As Boolean
        Public Property IsRotate As Boolean
        Public Property IsOrigin As Boolean
    End Class

    Public Class PMPFeature
        Public Property ID As String
        Public Property Featuretyp As String
        Public Property PCDFeaturetyp As PCDLRN.OBTYPE
        Public Property XVal As Double
        Public Property YVal As Double
        Public Property ZVal As Double
        Public Property XVec As Double
        Public Property YVec As Double
        Public Property ZVec As Double
        Public Property XNebenachseVec As Double
        Public Property YNebenachseVec As Double
        Public Property ZNebenachseVec As Double
        Public Property XTolLo As Double
        Public Property XTolUp As Double
        Public Property YTolLo As Double
        Public Property YTolUp As Double
        Public Property ZTolLo As Double
        Public Property ZTolUp As Double
        Public Property DVal As Double
        Public Property DTolLo As Double
        Public Property DTolUp As Double
        Public Property LVal As Double
        Public Property PTol As Double
        ''' <summary>The evaluation rule: one code per place (e.g. "EXYZ"), "NONE" for none.</summary>
        Public Property Erule As String = ""
        Public Property Ref1 As String
        Public Property Ref2 As String
        Public Property T1 As String
        Public Property T2 As String
        Public Property T3 As String
        Public Property CALCFeatureIDs As String() = {}
        Public Property RMEASFeatureIDs As String() = {}
        Public Property PCD_DimensionID As String
        Public Property AlnInfo As PMPAlnInfo
    End Class

    Public Class PMPFeatures
        Inherits List(Of PMPFeature)
    End Class

    ''' <summary>The options of a measuring plan.</summary>
    Public Class AudiplanProperties
        Public Property ZweiarmProgrammJaNein As Boolean
        Public Property Merkmalname As String
        Public Property ERuleJaNein As Boolean
        Public Property PositionJaNein As Boolean
        Public Property KantenPunktVektorIsEdgeVector As Boolean
    End Class

End Module
