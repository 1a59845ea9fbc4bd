' Helpers the writers call around the part program: where to write, whether a feature is there already.
Partial Public Module ProcessINSFile

    ''' <summary>The string values of the plan format.</summary>
    Public Class ClsPMPStrings
        ''' <summary>Names of the strategy parameters that become the auto feature's depth and spacer.</summary>
        Public Const PMP_Offset As String = "Offset"
        Public Const PMP_BackOffset As String = "BackOffset"
    End Class

    Public Class PositionCursor
        Public Enum ENUM_FOR
            FEATURE
            DIMENSION
            add
        End Enum

        ''' <summary>Sets the insertion point to the end of the part program and returns the command new ones follow.</summary>
        Public Shared Function BasedOnSettings(ByVal cmds As PCDLRN.Commands, ByVal Settings As oCSVSettings, ByVal ForWhat As ENUM_FOR) As PCDLRN.Command
            Dim last = cmds.LastCommand
            cmds.InsertionPointAfter(last)
            Return last
        End Function
    End Class

    Public Class VerifyIf
        ''' <summary>True when a command carries the feature's name.</summary>
        Public Shared Function IsFeaturePresentInPP(ByVal cmds As PCDLRN.Commands, ByVal Feature As ClsCSVFeature) As Boolean
            Return cmds.Item(Feature.CSVFeatureName) IsNot Nothing
        End Function

        ''' <summary>True when a command with this ID is in the program; FoundCommand is set to it.</summary>
        Public Shared Function IsFeaturePresentInActivePP(ByVal Firma As Common.CommonEnumerations.ENUM_COMPANIES, ByVal cmds As PCDLRN.Commands, ByVal ID As String,
                                                          Optional ByRef FoundCommand As PCDLRN.Command = Nothing) As Boolean
            FoundCommand = cmds.Item(ID)
            Return FoundCommand IsNot Nothing
        End Function

        ''' <summary>True when the last active-tip command at or before cmd selects a laser tip.</summary>
        Public Shared Function IsLaserProbeActive(ByVal cmd As PCDLRN.Command) As Boolean
            Dim cmds As PCDLRN.Commands = cmd.Parent
            For i = cmds.IndexOf(cmd) To 1 Step -1
                Dim c = cmds.Item(i)
                If c.IsActiveTip Then Return c.ActiveTipCommand.TipID.IndexOf("LASER", StringComparison.OrdinalIgnoreCase) >= 0
            Next
            Return False
        End Function

        ''' <summary>VW standard parts are measured with the VWG_L* strategies.</summary>
        Public Shared Function IsVWStandardpart(ByVal StrategyName As String) As Boolean
            Return StrategyName IsNot Nothing AndAlso StrategyName.StartsWith("VWG_L", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>A parallelism is written for a check direction along one axis.</summary>
        Public Shared Function IsSupportedPARCase(ByVal DirectionOfCheck As String) As Boolean
            Return DirectionOfCheck = "X" OrElse DirectionOfCheck = "Y" OrElse DirectionOfCheck = "Z"
        End Function
    End Class

    Public Class GiveMe
        ''' <summary>The ID the feature has in the part program: its name, or the full name it was written under.</summary>
        Public Shared Function TheFeatureNameFromPartProgram(ByVal Feature As ClsCSVFeature, ByVal cmds As PCDLRN.Commands) As String
            Return Feature.Get_CurrentIDFromPartProgram(cmds)
        End Function
    End Class

End Module
