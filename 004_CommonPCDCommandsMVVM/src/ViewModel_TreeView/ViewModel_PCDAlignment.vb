' Presents a PC-DMIS alignment command as a tree-view node with read-only text properties and
' matrix child view models. Two views of the same command are used: the generic Command handles
' type checks, toggle values and text fields, and the AlignCmnd handles alignment-specific data
' such as IDs and offset. Axis names are mapped to fixed strings such as "XPLUS" or "ZMINUS".
' Unrecognised values produce an empty string.
Namespace ViewModel_TreeView
Public Class ViewModel_PCDAlignment
    Inherits ViewModel_PCDCommand_Base

    Private ReadOnly _PCDAlignCmnd As PCDLRN.AlignCmnd
    Private ReadOnly _PCDCmd As PCDLRN.Command

    Public Sub New(PCDCmd As Common.PCDWrapper.ClsCommandWrapper, parent As ViewModel_TreeView_Base)
        MyBase.New(PCDCmd, parent)

        ' The wrapper is stored as a PCDLRN.Command, which relies on ClsCommandWrapper converting
        ' to that type.
        _PCDCmd = PCDCmd
        _PCDAlignCmnd = PCDCmd.AlignmentCommand
    End Sub

    ''' <summary>
    ''' For a rotate alignment, the axis comes from the first FT_GOTO_ROTATE toggle. For every other
    ''' type, it comes from AlignCmnd.AXIS. For example, toggle value 5 yields "XMINUS", and a value
    ''' outside 1 to 6 yields "".
    ''' </summary>
    Public ReadOnly Property Axis As String
        Get
            Dim sAxis As String = ""

            Select Case _PCDCmd.Type
                ' ALIGNMENT_ROTATE
                Case PCDLRN.OBTYPE.ALIGNMENT_ROTATE
                    ' The toggle order is Z, X, Y in the plus direction, then Z, X, Y in the minus
                    ' direction, so it does not follow the AXIS enum order used below.
                    Select Case _PCDCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FT_GOTO_ROTATE, 1)
                        Case 1
                            sAxis = "ZPLUS"
                        Case 2
                            sAxis = "XPLUS"
                        Case 3
                            sAxis = "YPLUS"
                        Case 4
                            sAxis = "ZMINUS"
                        Case 5
                            sAxis = "XMINUS"
                        Case 6
                            sAxis = "YMINUS"
                    End Select
                ' ALIGNMENT_LOC_ROT also lands here, so its Axis comes from the enum even though
                ' AxisAbout reads its toggle.
                Case Else
                    Select Case _PCDAlignCmnd.AXIS
                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_X_PLUS : sAxis = "XPLUS"
                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_X_MINUS : sAxis = "XMINUS"

                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Y_PLUS : sAxis = "YPLUS"
                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Y_MINUS : sAxis = "YMINUS"

                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Z_PLUS : sAxis = "ZPLUS"
                        Case PCDLRN.ENUM_AXIS_TYPE.AXIS_TYPE_Z_MINUS : sAxis = "ZMINUS"
                    End Select
            End Select

            Return sAxis
        End Get
    End Property

    ''' <summary>
    ''' This uses the same 1 to 6 mapping as Axis but reads toggle index 2. Only the LOC_ROT and
    ''' ROTATE types produce a value; every other type returns "".
    ''' </summary>
    Public ReadOnly Property AxisAbout As String
        Get
            Dim sAxis As String = ""

            Select Case _PCDCmd.Type
                ' ALIGNMENT_LOC_ROT, ALIGNMENT_ROTATE
                Case PCDLRN.OBTYPE.ALIGNMENT_LOC_ROT, PCDLRN.OBTYPE.ALIGNMENT_ROTATE
                    Select Case _PCDCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FT_GOTO_ROTATE, 2)
                        Case 1
                            sAxis = "ZPLUS"
                        Case 2
                            sAxis = "XPLUS"
                        Case 3
                            sAxis = "YPLUS"
                        Case 4
                            sAxis = "ZMINUS"
                        Case 5
                            sAxis = "XMINUS"
                        Case 6
                            sAxis = "YMINUS"
                    End Select
            End Select


            Return sAxis
        End Get
    End Property

    Public ReadOnly Property InitID As String
        Get
            Return _PCDAlignCmnd.InitID
        End Get
    End Property

    Public ReadOnly Property REF_ID_1 As String
        Get
            ' REF_ID_1 and REF_ID_2 read the same FT_GO_TO field at type indexes 1 and 2.
            Return _PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_GO_TO, 1)
        End Get
    End Property

    Public ReadOnly Property REF_ID_2 As String
        Get
            Return _PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_GO_TO, 2)
        End Get
    End Property

    Public ReadOnly Property FeatID As String
        Get
            Return _PCDAlignCmnd.FeatID
        End Get
    End Property

    Public ReadOnly Property FeatID2 As String
        Get
            Return _PCDAlignCmnd.FeatID2
        End Get
    End Property

    Public ReadOnly Property ExternalFileID As String
        Get
            Return _PCDAlignCmnd.ExternalFileID
        End Get
    End Property

    Public ReadOnly Property ExternalID As String
        Get
            Return _PCDAlignCmnd.ExternalID
        End Get
    End Property

    Public ReadOnly Property Offset As String
        Get
            ' "N3" gives three decimals with culture group separators. Group separators are removed after
            ' padding, so the width can fall below 10. For example, 1234.5 becomes " 1,234.500"
            ' and then " 1234.500", nine characters.
            Return _PCDAlignCmnd.Offset.ToString("N3").PadLeft(10).Replace(System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator, "")
        End Get
    End Property

#Region " Matrix "

    ''' <summary>
    ''' Each read builds a new matrix view model with this node as parent. No state is kept between
    ''' reads, and bindings receive a fresh object each time.
    ''' </summary>
    Public ReadOnly Property CadToPartMatrix As ViewModel_PCDDMISMatrix
        Get
            Return New ViewModel_PCDDMISMatrix(_PCDAlignCmnd.CadToPartMatrix, Me)
        End Get
    End Property

    Public ReadOnly Property MachineToPartMatrix As ViewModel_PCDDMISMatrix
        Get
            Return New ViewModel_PCDDMISMatrix(_PCDAlignCmnd.MachineToPartMatrix, Me)
        End Get
    End Property

#End Region
End Class
End Namespace
