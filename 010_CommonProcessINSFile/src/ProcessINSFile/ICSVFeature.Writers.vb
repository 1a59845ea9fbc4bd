' What the writers ask of every feature or operation they walk through.
Partial Public Module ProcessINSFile

    Partial Public Interface ICSVFeature
        ''' <summary>The feature itself, or the main feature of an operation.</summary>
        Function GetCSVFeature() As ClsCSVFeature
        Property IndexInMarkedItems As Integer
        Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean
        Property IsFeatureSupported As Boolean
        Property RecentAddedCommandsList As ObjectModel.ObservableCollection(Of Common.PCDWrapper.ClsCommandWrapper)
        Property IsAlreadyPresentInPP As Boolean
        Property IsMarkedForWriteIt As Boolean
        Property IsVectorPointAlreadyPresentInPP As Boolean
    End Interface

    Partial Public Class ClsCSVFeature
        Public Property IndexInMarkedItems As Integer Implements ICSVFeature.IndexInMarkedItems
        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean Implements ICSVFeature.IsSelectedAsAlignmentOrEinstellpunkt
        ''' <summary>
        ''' Both arguments are Nothing, so the new ClsWriteMode keeps IsWrittenAS at KeyNotSet and
        ''' IsESF False until the writers replace it.
        ''' </summary>
        Public Property IsWrittenAs As New ClsWriteMode(Nothing, Nothing)

        ''' <summary>
        ''' A plain feature is its own main feature, so writers can call GetCSVFeature on any
        ''' ICSVFeature without checking its type.
        ''' </summary>
        Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return Me
        End Function
    End Class

    Partial Public Class CSV_OPR
        Public Property IndexInMarkedItems As Integer Implements ICSVFeature.IndexInMarkedItems
        Public Property IsSelectedAsAlignmentOrEinstellpunkt As Boolean Implements ICSVFeature.IsSelectedAsAlignmentOrEinstellpunkt
        ''' <summary>
        ''' Operations count as supported unless something later sets this to False.
        ''' </summary>
        Public Property IsFeatureSupported As Boolean = True Implements ICSVFeature.IsFeatureSupported
        Public Property IsAlreadyPresentInPP As Boolean Implements ICSVFeature.IsAlreadyPresentInPP
        Public Property IsMarkedForWriteIt As Boolean Implements ICSVFeature.IsMarkedForWriteIt
        Public Property IsVectorPointAlreadyPresentInPP As Boolean Implements ICSVFeature.IsVectorPointAlreadyPresentInPP
        Public Property CSVInputLine As String

        ''' <summary>
        ''' An operation hands on the feature it was built around, so writers reach one
        ''' ClsCSVFeature for both kinds of item.
        ''' </summary>
        Public Function GetCSVFeature() As ClsCSVFeature Implements ICSVFeature.GetCSVFeature
            Return CSVFeature
        End Function
    End Class

    ''' <summary>How a feature is written at a command: comment and labels when the feature's settings ask for labels, and whether the command is a VW toolkit (ESF) command.</summary>
    Public Class ClsWriteMode
        Public Enum ENUM_WRITTEN_AS
            KeyNotSet
            [nothing]
            nothingCMD
            nothingPMP
            DontWriteToPP
            FESTOCIRCLE
            WriteCommentAndLabelCmdDblPt
            no_Schreibe_CMD_Nr_Xto_10
        End Enum

        ''' <summary>
        ''' It stays KeyNotSet unless the constructor finds labels requested in the feature's
        ''' settings.
        ''' </summary>
        Public Property IsWrittenAS As ENUM_WRITTEN_AS = ENUM_WRITTEN_AS.KeyNotSet
        Public ReadOnly Property IsESF As Boolean

        ''' <summary>
        ''' Read-only IsESF is fixed here, so a ClsWriteMode describes one command as it was at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal Feature As ClsCSVFeature, ByVal cmd As PCDLRN.Command)
            ' The null-conditional guards a Nothing feature; then no label mode is set.
            If Feature?.CSVSettings IsNot Nothing AndAlso Feature.CSVSettings.IsWriteLabels Then IsWrittenAS = ENUM_WRITTEN_AS.WriteCommentAndLabelCmdDblPt
            ' With no "VWMP" data Text returns "", so StartsWith is False; a Nothing cmd
            ' short-circuits before GetToolkitData is called.
            IsESF = cmd IsNot Nothing AndAlso ToolkitReader.Text(cmd, "VWMP").StartsWith("VW")
        End Sub
    End Class

    Partial Public Class ClsCSVFeatures
        Public Property allNotYetSupportedFeaturesAndOperations As New List(Of ICSVFeature)
        Public Property allNotYetSupportedParamValue As New List(Of oParamPair)
        Public Property allCSVFeaturesThatDidNotImport As New List(Of ICSVFeature)
        Public Property IPPDMSFeaturesDictionary As New Dictionary(Of String, String)

        ''' <summary>
        ''' Returns the first item in Items order whose name matches: CSVFeatureName for a feature,
        ''' Name for an operation. AndAlso binds tighter than OrElse, so each type test pairs with
        ''' its own name check. With no match it returns Nothing.
        ''' </summary>
        Public Function FindCSVFeatureOrOPRByName(ByVal Name As String, ByVal Items As IEnumerable(Of ICSVFeature)) As ICSVFeature
            Return Items.FirstOrDefault(Function(f) TypeOf f Is ClsCSVFeature AndAlso DirectCast(f, ClsCSVFeature).CSVFeatureName = Name OrElse
                                                     TypeOf f Is CSV_OPR AndAlso DirectCast(f, CSV_OPR).Name = Name)
        End Function
    End Class

End Module
