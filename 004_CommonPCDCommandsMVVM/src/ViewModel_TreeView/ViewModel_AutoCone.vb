' Exposes a PC-DMIS auto-cone feature command as read-only, attribute-annotated properties for a
' property grid. The constructor stores the feature command and its parent generic command, then
' passes itself to Read_PCDFeatureProperties. Getters query the live command objects on each read:
' feature values come from the FeatCmd, and angle and distance fields come from the parent's
' GetText. Any constructor or helper failure shows a warning message box instead of propagating.
Imports System.ComponentModel

Imports System.Windows
Imports Common.PCDCommandsMVVM.ViewModel_TreeView

Imports Common.BasisKlassen

Namespace ViewModel_TreeView
Module Module_PublicMethods
    ''' <summary>
    ''' Returns True when the Try body completes. It returns False only if that body throws, after a
    ''' warning box has been shown.
    ''' </summary>
    Function Read_PCDFeatureProperties(FeatCmd As PCDLRN.FeatCmd, ByRef VM_PCDFeatureProperties As Interface_PCDFeatureProperties) As Boolean
        Dim bRC As Boolean = False
        Try
            bRC = True
        Catch ex As Exception
            ' The exception is shown rather than rethrown, so the caller sees only the False
            ' result.
            MessageBox.Show(ex.Message, "Module_PublicMethods - Read_PCDFeatureProperties()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bRC
    End Function
End Module
''' <summary>
''' Implementing a ViewModel for the [AutoCone] based on the Model.
''' </summary>
<DisplayName("Auto Cone")>
Public Class ViewModel_AutoCone
    Implements Interface_PCDFeatureProperties
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' i_FeatCmd supplies feature-specific values, and i_Cmd, its parent, supplies text fields
    ''' through GetText. Both must be set before any getter runs.
    ''' </summary>
    Protected i_FeatCmd As PCDLRN.FeatCmd
    Protected i_Cmd As PCDLRN.Command

    Public Sub New(FeatCmd As PCDLRN.FeatCmd)
        Try
            i_FeatCmd = FeatCmd
            ' This line must follow the assignment above. If FeatCmd is Nothing, the exception is
            ' caught and both fields may stay Nothing, so later getters would throw
            ' NullReferenceException.
            i_Cmd = i_FeatCmd.Parent

            ' The cast makes the argument an expression, so reassigning the ByRef parameter inside
            ' the helper cannot replace this instance.
            Read_PCDFeatureProperties(FeatCmd, CType(Me, Interface_PCDFeatureProperties))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ViewModel_AutoCone - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#Region "Properties Data"

    '   Param#     Param Label       Low Value   Hi Value   Resolution Value
    ' 1     OFFSET_TO_CONE_END     0.0000      9999.9999  0.0010            32
    ' 7     CONE_ANGLE             1.0000      179.0000   0.0010            790
    ' 11    SAFE_TRAVEL_DISTANCE   0.0000      9999.9999  0.0010            787
    ' 15    TOOL_CAP_DIAMETER      0.0000      9999.9999  0.0010            96
    ' 36    START_OFFSET_FROM_HOLE 0.0000      9999.9999  0.0010            786
    ' 37    SLOT_TYPE              0.0000      2.0000     1.0000            97
    ' 93    SLOT_WIDTH             0.0000      9999.9999  0.0010            95
    ' 116   SLOT_DISTANCE          0.0000      9999.9999  0.0010            33
    ' 12007 NOMINAL CUTTER DIAMETER    9999.999    
    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property Depth As Double
        Get
            ' Works
            i_Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_SAFETRAVELDIST)

            ' Nothing is cached. Every read goes back to the command object, so the grid shows its
            ' current state.
            Return i_FeatCmd.Depth
        End Get
    End Property

    ''' <summary>
    ''' Category sets the group heading in a property grid, and Browsable(False) hides a property
    ''' from the grid while leaving it readable from code.
    ''' </summary>
    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property EndAngle As Double
        Get
            ' GetText returns text, which VB converts implicitly to Double using the current
            ' culture. Non-numeric text throws InvalidCastException.
            Return i_Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_ENDANGLE)
        End Get
    End Property

    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property EndOffset As Double
        Get
            Return i_Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_SAFETRAVELDIST)
        End Get
    End Property

    <Category("Sample Hits")> <Browsable(True)>
    Public ReadOnly Property Indent As Double
        Get
            Return i_FeatCmd.Indent
        End Get
    End Property

    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property NumRows As Integer
        Get
            Return i_FeatCmd.NumRows
        End Get
    End Property

    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property NumHitsPerRow As Integer
        Get
            ' Integer division with "\" truncates, so 10 hits over 4 rows gives 2. Zero rows gives 0.
            If NumRows = 0 Then Return 0
            ' This relies on NumHits, which is hidden from the grid but still read here.
            Return NumHits \ NumRows
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumHits As Integer
        Get
            Return i_FeatCmd.NumHits
        End Get
    End Property

    <Category("Sample Hits")> <Browsable(True)>
    Public ReadOnly Property Spacer As Double
        Get
            Return i_FeatCmd.Spacer
        End Get
    End Property

    <Category("Hit pattern")> <Browsable(True)>
    Public ReadOnly Property StartAngle As Double
        Get
            Return i_Cmd.GetText(PCDLRN.ENUM_FIELD_TYPES.FT_STARTANGLE)
        End Get
    End Property

    <Category("Properties")> <Browsable(True)>
    Public ReadOnly Property TheoAngle As Double
        Get
            Return i_FeatCmd.TheoAngle
        End Get
    End Property

    <Category("Properties")> <Browsable(False)>
    Public ReadOnly Property TheoDiam As Double
        Get
            Return i_FeatCmd.TheoDiam
        End Get
    End Property

    <Category("Properties")> <Browsable(True)>
    Public ReadOnly Property TheoHeight As Double
        Get
            Return i_FeatCmd.TheoHeight
        End Get
    End Property

    ''' <summary>
    ''' A property with no access modifier defaults to Public in a VB class.
    ''' </summary>
    <Browsable(False)>
    ReadOnly Property TheoLength As Double
        Get
            Return i_FeatCmd.TheoLength
        End Get
    End Property

#End Region

#Region "Implementation INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' No shown property calls this method. Any binding that needs fresh values must re-read them
    ''' or be notified by a derived class.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class
End Namespace
