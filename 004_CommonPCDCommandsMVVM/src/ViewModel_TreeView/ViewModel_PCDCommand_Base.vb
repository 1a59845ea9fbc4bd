' Gives one PCD-DMIS command a node in a WPF tree view, with read-only properties that bindings
' can read and a tree icon chosen from the command's type. Each constructor stores a
' ClsCommandWrapper in wPCDCmd and then calls AssignImage, so the wrapper must be set before the
' icon is chosen. Most properties pass straight through to the wrapper on every read and keep no
' copy, so they always show the wrapper's current answer. AssignImage gets the icon in one of two
' ways: a DrawingImage looked up by key in the application's resources, or a PNG loaded by pack
' URI through the shared ImageSourceConverter. Errors are shown in warning message boxes and are
' not rethrown, so a node is still built when its icon fails.
Imports System.Windows
Imports System.Windows.Media
Imports Common.PCDWrapper
Imports PCDLRN
Imports Application = System.Windows.Application

Namespace ViewModel_TreeView

    ''' <summary>
    ''' Tree node for a single command; the parent node and lazy-child flag go to
    ''' ViewModel_TreeView_Base, and the rest reads the wrapper.
    ''' </summary>
    Public Class ViewModel_PCDCommand_Base
        Inherits ViewModel_TreeView_Base

        ''' <summary>
        ''' Turns the pack URI strings built in AssignImage into ImageSource objects. Each instance
        ''' of the view model holds its own converter.
        ''' </summary>
        Dim ISC As New ImageSourceConverter

        ''' <summary>
        ''' Sets neither the wrapper nor the image; the wrapper-based properties and AssignImage are
        ''' only used after one of the other constructors has run.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Builds a node that passes False to the base constructor for lazy child loading, then
        ''' stores the wrapper and picks its icon.
        ''' </summary>
        Public Sub New(ByVal _wPCDCmd As ClsCommandWrapper, ByVal parent As ViewModel_TreeView_Base)
            MyBase.New(parent, False)
            Dim sMessageBoxText As String = "NameOf(ViewModel_PCDCommand_Base) - Sub New(1)"
            ' The wrapper is stored before AssignImage because every branch of AssignImage reads
            ' wPCDCmd.
            Try
                wPCDCmd = _wPCDCmd
                AssignImage()
            Catch ex As System.Exception
                ' Any exception raised while the wrapper is stored appears here as a warning box;
                ' the object is still built, and its image may be unset.
                MessageBox.Show(ex.Message, sMessageBoxText, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Same as the other constructor except that the caller chooses whether the base loads
        ''' children lazily.
        ''' </summary>
        Public Sub New(ByVal _wPCDCmd As ClsCommandWrapper, ByVal parent As ViewModel_TreeView_Base, ByVal LoadLazyChild As Boolean)
            MyBase.New(parent, LoadLazyChild)
            Dim sMessageBoxText As String = "NameOf(ViewModel_PCDCommand_Base) - Sub New(2)"
            Try
                wPCDCmd = _wPCDCmd
                AssignImage()
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, sMessageBoxText, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Visible when the command runs on the master arm or on both arms. Hidden, unlike
        ''' Collapsed, keeps the arm indicator's layout space so rows stay aligned.
        ''' </summary>
        Public ReadOnly Property Arm1Visibility As System.Windows.Visibility
            Get
                If wPCDCmd.MasterArm OrElse wPCDCmd.BothArms Then
                    Return Visibility.Visible
                End If
                Return Visibility.Hidden
            End Get
        End Property

        ''' <summary>
        ''' Mirror of Arm1Visibility for the slave arm: a command flagged BothArms shows both
        ''' indicators, and one with neither flag shows neither.
        ''' </summary>
        Public ReadOnly Property Arm2Visibility As System.Windows.Visibility
            Get
                If wPCDCmd.SlaveArm OrElse wPCDCmd.BothArms Then
                    Return Visibility.Visible
                End If
                Return Visibility.Hidden
            End Get
        End Property

        ''' <summary>
        ''' The raw PCDLRN Command inside the wrapper, for callers that need the automation object
        ''' itself.
        ''' </summary>
        Public ReadOnly Property PCDCmd As Command
            Get
                Return wPCDCmd.Cmd
            End Get
        End Property

        ''' <summary>
        ''' Text form of the wrapper's Type value, the same value AssignImage compares against the
        ''' OBTYPE members.
        ''' </summary>
        Public ReadOnly Property Type As String
            Get
                Dim s As String = wPCDCmd.Type.ToString
                Return s
            End Get
        End Property

        ''' <summary>
        ''' Besides display, AssignImage uses this text to choose the icon for ifgoto commands, so
        ''' changes to the wrapper's wording affect which icon appears.
        ''' </summary>
        Public ReadOnly Property TypeDescription As String
            Get
                Return wPCDCmd.TypeDescription
            End Get
        End Property

        Public ReadOnly Property ID As String
            Get
                Return wPCDCmd.ID
            End Get
        End Property

        ''' <summary>
        ''' This and the other Is... properties below forward to the wrapper on each read; this
        ''' class raises no change notification for them, so a bound view refreshes only when told
        ''' to.
        ''' </summary>
        Public ReadOnly Property IsActiveTip As Boolean
            Get
                Return wPCDCmd.IsActiveTip
            End Get
        End Property

        Public ReadOnly Property IsAlignment As Boolean
            Get
                Return wPCDCmd.IsAlignment
            End Get
        End Property

        Public ReadOnly Property IsArrayIndex As Boolean
            Get
                Return wPCDCmd.IsArrayIndex
            End Get
        End Property

        Public ReadOnly Property IsAttach As Boolean
            Get
                Return wPCDCmd.IsAttach
            End Get
        End Property

        Public ReadOnly Property IsBasicScan As Boolean
            Get
                Return wPCDCmd.IsBasicScan
            End Get
        End Property

        ''' <summary>
        ''' Calls the wrapper's method on every read, not a stored flag.
        ''' </summary>
        Public ReadOnly Property IsBundledCommand As Boolean
            Get
                Return wPCDCmd.IsBundledCommand()
            End Get
        End Property

        Public ReadOnly Property IsCalibration As Boolean
            Get
                Return wPCDCmd.IsCalibration
            End Get
        End Property

        Public ReadOnly Property IsComment As Boolean
            Get
                Return wPCDCmd.IsComment
            End Get
        End Property

        Public ReadOnly Property IsConstructedFeature As Boolean
            Get
                Return wPCDCmd.IsConstructedFeature
            End Get
        End Property

        Public ReadOnly Property IsDCCFeature As Boolean
            Get
                Return wPCDCmd.IsDCCFeature
            End Get
        End Property

        Public ReadOnly Property IsDimension As Boolean
            Get
                Return wPCDCmd.IsDimension
            End Get
        End Property

        Public ReadOnly Property IsDimFormat As Boolean
            Get
                Return wPCDCmd.IsDimFormat
            End Get
        End Property

        Public ReadOnly Property IsDimInfo As Boolean
            Get
                Return wPCDCmd.IsDimInfo
            End Get
        End Property


        Public ReadOnly Property IsDisplayMetaFile As Boolean
            Get
                Return wPCDCmd.IsDisplayMetaFile
            End Get
        End Property

        Public ReadOnly Property IsExternalCommand As Boolean
            Get
                Return wPCDCmd.IsExternalCommand
            End Get
        End Property

        Public ReadOnly Property IsFeature As Boolean
            Get
                Return wPCDCmd.IsFeature
            End Get
        End Property

        Public ReadOnly Property IsFileIOCommand As Boolean
            Get
                Return wPCDCmd.IsFileIOCommand
            End Get
        End Property

        Public ReadOnly Property IsFlowControl As Boolean
            Get
                Return wPCDCmd.IsFlowControl
            End Get
        End Property

        Public ReadOnly Property IsHit As Boolean
            Get
                Return wPCDCmd.IsHit
            End Get
        End Property

        Public ReadOnly Property IsLeapfrog As Boolean
            Get
                Return wPCDCmd.IsLeapfrog
            End Get
        End Property

        Public ReadOnly Property IsLoadMachine As Boolean
            Get
                Return wPCDCmd.IsLoadMachine
            End Get
        End Property

        Public ReadOnly Property IsLoadProbe As Boolean
            Get
                Return wPCDCmd.IsLoadProbe
            End Get
        End Property

        Public ReadOnly Property IsMeasuredFeature As Boolean
            Get
                Return wPCDCmd.IsMeasuredFeature
            End Get
        End Property

        Public ReadOnly Property IsModal As Boolean
            Get
                Return wPCDCmd.IsModal
            End Get
        End Property

        Public ReadOnly Property IsMove As Boolean
            Get
                Return wPCDCmd.IsMove
            End Get
        End Property

        Public ReadOnly Property IsOptionProbe As Boolean
            Get
                Return wPCDCmd.IsOptionProbe
            End Get
        End Property

        Public ReadOnly Property IsOptMotion As Boolean
            Get
                Return wPCDCmd.IsOptMotion
            End Get
        End Property

        Public ReadOnly Property IsScan As Boolean
            Get
                Return wPCDCmd.IsScan
            End Get
        End Property

        Public ReadOnly Property IsStatistic As Boolean
            Get
                Return wPCDCmd.IsStatistic
            End Get
        End Property

        Public ReadOnly Property IsTempComp As Boolean
            Get
                Return wPCDCmd.IsTempComp
            End Get
        End Property

        Public ReadOnly Property IsToolkitCommand As Boolean
            Get
                Return wPCDCmd.IsToolkitCommand
            End Get
        End Property

        Public ReadOnly Property IsTraceField As Boolean
            Get
                Return wPCDCmd.IsTraceField
            End Get
        End Property


        ''' <summary>
        ''' Forwards the wrapper's Skipped state, read anew each time.
        ''' </summary>
        Public ReadOnly Property Skipped As Boolean
            Get
                Return wPCDCmd.Skipped
            End Get
        End Property

        ''' <summary>
        ''' Chooses the tree icon for the command and stores it in Image. Returns True when no
        ''' exception occurs, even when no case matches and Image stays empty; it returns False only
        ''' after an error has been shown. The constructors ignore the result.
        ''' </summary>
        Public Function AssignImage() As Boolean
            Dim Result As Boolean = False
            Dim PropName As String = $"{NameOf(ViewModel_PCDCommand_Base)} - {NameOf(AssignImage)}"
            Try
                ' Holds a pack URI for the branches that use PNG files; it is resolved into Image
                ' only at the end of the method, or in the alignment block.
                Dim img As Uri = Nothing
                ' Alignment commands first try the PNG path. Only AlignSave has a file here; any
                ' other alignment type leaves img Nothing and falls through to the main Select.
                If wPCDCmd.IsAlignment Then
                    Select Case wPCDCmd.Type
                        Case OBTYPE.AlignSave
                            img = New Uri($"pack://application:,,,/Common.PCDCommandsMVVM;component/Images/PCDCommands/AlignmentSave.png")
                    End Select
                    ' The file is loaded only when no icon has been set yet, so an existing Image
                    ' is never replaced by the PNG.
                    If Image Is Nothing AndAlso
                   img IsNot Nothing AndAlso
                   img.IsWellFormedOriginalString Then
                        Image = CType(ISC.ConvertFromInvariantString(img.AbsoluteUri), ImageSource)
                        ' Returns early so the main Select, which has no AlignSave case, does not
                        ' send this command to the trace branch.
                        Return True
                    End If
                End If

                ' Main type switch. Resource branches overwrite Image unconditionally; branches
                ' that set img only fill an Image that is still empty.
                Select Case wPCDCmd.Type
                    Case OBTYPE.AlignStart
                        ' A missing resource key gives Nothing, so Image stays empty. A resource
                        ' of a non-DrawingImage type makes CType throw, and the catch below
                        ' reports it.
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Start"), DrawingImage)

                    Case OBTYPE.AlignRotate  'AlignSetRotation
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Rotate"), DrawingImage)

                    Case OBTYPE.AlignTransAlign
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Trans_Align"), DrawingImage)

                    Case OBTYPE.AlignTransoffAlign
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Transoff_Align"), DrawingImage)

                    Case OBTYPE.AlignLevelAlign
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Level_Align"), DrawingImage)

                    Case OBTYPE.ALIGNEND
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_End"), DrawingImage)

                    Case OBTYPE.ALIGNRECALL_ALIGN
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Recall_Align"), DrawingImage)

                    ' Recalled rotations share the plain rotation icon.
                    Case OBTYPE.ALIGNRECALL_ROTATE
                        Image = CType(Application.Current.Resources("DrawingImage_Alignment_Rotate"), DrawingImage)

                    Case OBTYPE.ACTIVE_TIP
                        Image = CType(Application.Current.Resources("DrawingImage_ActiveTip"), DrawingImage)

                    Case OBTYPE.Auto_Adjust_Cone
                        Image = CType(Application.Current.Resources("DrawingImage_Auto_Cone"), DrawingImage)

                    Case OBTYPE.CIRCLE
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_Circle"), DrawingImage)

                    Case OBTYPE.MEASUREDPLANE
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_Plane"), DrawingImage)

                    Case OBTYPE.ROUNDSLOT, OBTYPE.SQUARESLOT
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_RoundSlot"), DrawingImage)

                    ' Three point types share one icon. For example, an AUTO_VECTOR_POINT resolves
                    ' to the DrawingImage_Measured_Point resource.
                    Case OBTYPE.BASICPOINT, OBTYPE.POINT, OBTYPE.AUTO_VECTOR_POINT
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_Point"), DrawingImage)

                    Case OBTYPE.LINE
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_Line"), DrawingImage)

                    Case OBTYPE.BASICHIT
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_Basic_Hit"), DrawingImage)

                    Case OBTYPE.FEATUREEND
                        Image = CType(Application.Current.Resources("DrawingImage_Measured_End"), DrawingImage)

                    Case OBTYPE.CONLINE
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_Line"), DrawingImage)

                    Case OBTYPE.CONCIRCLE, OBTYPE.CONCIRCLE_CAST
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_Circle"), DrawingImage)

                    Case OBTYPE.CONCIRCLE_IBF  ' is for constructed_circle with the best_fit_checkbox ticked.
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_Circle_BestFit"), DrawingImage)

                    Case OBTYPE.CONPOINT, OBTYPE.CONPOINT_CAST, OBTYPE.CONPOINT_MID, OBTYPE.CONPOINT_INT
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_Point"), DrawingImage)

                    Case OBTYPE.CONPOINTPROJ
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_Point_Projection"), DrawingImage)

                    ' All six round and square constructed-slot variants use the round slot
                    ' drawing.
                    Case OBTYPE.CONROUND_SLOT, OBTYPE.CONROUND_SLOT_12, OBTYPE.CONROUND_SLOT_1234,
                         OBTYPE.CONSQUARE_SLOT, OBTYPE.CONSQUARE_SLOT_12, OBTYPE.CONSQUARE_SLOT_1234
                        Image = CType(Application.Current.Resources("DrawingImage_Constructed_RoundSlot"), DrawingImage)

                    Case OBTYPE.COMMENT
                        Image = CType(Application.Current.Resources("DrawingImage_Comment"), DrawingImage)

                    Case OBTYPE.MOVEPT
                        Image = CType(Application.Current.Resources("DrawingImage_Move_Point"), DrawingImage)

                    ' Incremental moves reuse the move-point icon, so MOVEPT and MOVEINC look the
                    ' same in the tree.
                    Case OBTYPE.MOVEINC
                        Image = CType(Application.Current.Resources("DrawingImage_Move_Point"), DrawingImage)

                    Case OBTYPE.FC_ONERROR
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_OnError"), DrawingImage)
                    Case OBTYPE.FC_ASSIGNMENT
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_Assignment"), DrawingImage)

                    Case OBTYPE.LABELCMD
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_Label_Cmd"), DrawingImage)
                    Case OBTYPE.fc_ifgoto
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_IfGoto"), DrawingImage)
                    ' Plain ifgoto commands cover several variants that differ only in their
                    ' description text, so the icon is chosen by TypeDescription. The match is
                    ' exact and case-sensitive.
                    Case OBTYPE.ifgoto
                        Select Case wPCDCmd.TypeDescription
                            Case "Goto"
                                Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_Goto"), DrawingImage)

                            Case "End If"
                                Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_EndIfGoto"), DrawingImage)

                            ' Gets no icon: Image is left as it was. Any other description also
                            ' matches nothing and leaves Image untouched.
                            Case "End Else If"

                        End Select

                    Case OBTYPE.do_start  ' also covers do_while
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_Loop_Start"), DrawingImage)

                    Case OBTYPE.do_end
                        Image = CType(Application.Current.Resources("DrawingImage_FlowControlCmd_Loop_End"), DrawingImage)

                    ' Group start uses a PNG. Image is set at the end of the method, and only if
                    ' it is still Nothing.
                    Case OBTYPE.groupstart
                        img = New Uri($"pack://application:,,,/Common.PCDCommandsMVVM;component/Images/PCDCommands/GroupStart.png")

                    Case OBTYPE.MODAL_PREHITDIST
                        Image = CType(Application.Current.Resources("DrawingImage_Modal_Prehit"), DrawingImage)

                    Case OBTYPE.MODAL_RETRACTDIST
                        Image = CType(Application.Current.Resources("DrawingImage_Modal_Retract"), DrawingImage)

                    Case OBTYPE.MODAL_CHECKDIST
                        Image = CType(Application.Current.Resources("DrawingImage_Modal_CheckDistance"), DrawingImage)

                    Case OBTYPE.MODAL_PRB_TYPE
                        Image = CType(Application.Current.Resources("DrawingImage_Modal_Mode"), DrawingImage)

                    ' Probe identification is shown with the LoadProbe PNG through the same
                    ' deferred URI path.
                    Case OBTYPE.PROBE_IDENTIFICATION
                        img = New Uri($"pack://application:,,,/Common.PCDCommandsMVVM;component/Images/PCDCommands/LoadProbe.png")

                    ' Dimension formats use a PNG, not a drawing resource. For example, a
                    ' DIMFORMAT command on a new node leaves Image Nothing here, and the final
                    ' block converts this URI.
                    Case OBTYPE.DIMFORMAT ' Dimension command
                        img = New Uri($"pack://application:,,,/Common.PCDCommandsMVVM;component/Images/PCDCommands/DimensionFormat.png")

                    Case OBTYPE.DIMENSION_START_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location"), DrawingImage)

                    Case OBTYPE.DIMENSION_X_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_X"), DrawingImage)

                    Case OBTYPE.DIMENSION_Y_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_Y"), DrawingImage)

                    Case OBTYPE.DIMENSION_Z_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_Z"), DrawingImage)

                    Case OBTYPE.DIMENSION_D_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_D"), DrawingImage)

                    Case OBTYPE.DIMENSION_L_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_L"), DrawingImage)

                    Case OBTYPE.DIMENSION_T_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_T"), DrawingImage)

                    Case OBTYPE.DIMENSION_RT_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_RT"), DrawingImage)

                    Case OBTYPE.DIMENSION_END_LOCATION
                        Image = CType(Application.Current.Resources("DrawingImage_Dimension_Location_End"), DrawingImage)

                    ' Toolkit commands share one OBTYPE, so the icon depends on the toolkit data
                    ' stored under the VWMP key.
                    Case OBTYPE.TOOLKITCOMMAND
#Region "Toolkit commands"
                        ' The data is converted to a string and matched against four-letter codes.
                        ' Each code maps to the resource key "DrawingImage_" plus the code; for
                        ' example, "VWLB" selects DrawingImage_VWLB. A value matching no case
                        ' leaves Image unchanged.
                        Select Case CStr(wPCDCmd.GetToolkitData("VWMP"))
                            Case "VWCA" ' Circle Scan
                                Image = CType(Application.Current.Resources("DrawingImage_VWCA"), DrawingImage)

                            Case "VWCB" ' Extend Line Scan 
                                Image = CType(Application.Current.Resources("DrawingImage_VWCB"), DrawingImage)

                            Case "VWCD" ' Grid Scan 
                                Image = CType(Application.Current.Resources("DrawingImage_VWCD"), DrawingImage)

                            Case "VWHA" ' Helix Scan 
                                Image = CType(Application.Current.Resources("DrawingImage_VWHA"), DrawingImage)

                            Case "VWHB" ' Helix Angle circle 
                                Image = CType(Application.Current.Resources("DrawingImage_VWHB"), DrawingImage)

                            Case "VWHD" ' Line Scan  
                                Image = CType(Application.Current.Resources("DrawingImage_VWHD"), DrawingImage)

                            Case "VWDG" '  Arc Dimension 
                                Image = CType(Application.Current.Resources("DrawingImage_VWDG"), DrawingImage)

                            Case "VWDH" '  Arc Circumference 
                                Image = CType(Application.Current.Resources("DrawingImage_VWDH"), DrawingImage)

                            Case "VWDI" '  Circular Pitch 
                                Image = CType(Application.Current.Resources("DrawingImage_VWDI"), DrawingImage)

                            Case "VWIG" '  Arc 
                                Image = CType(Application.Current.Resources("DrawingImage_VWIG"), DrawingImage)

                            Case "VWIH" '   Angle 
                                Image = CType(Application.Current.Resources("DrawingImage_VWIH"), DrawingImage)

                            Case "VWII" '   Chamfer 
                                Image = CType(Application.Current.Resources("DrawingImage_VWII"), DrawingImage)

                            Case "VWEG" '   Tool compensation  
                                Image = CType(Application.Current.Resources("DrawingImage_VWEG"), DrawingImage)

                            Case "VWEH" '   Tool tool_tip diameter 
                                Image = CType(Application.Current.Resources("DrawingImage_VWEH"), DrawingImage)

                            Case "VWEI" '   Tool tool_tip moment
                                Image = CType(Application.Current.Resources("DrawingImage_VWEI"), DrawingImage)

                            Case "VWGA" ' Statistical  process control mean 
                                Image = CType(Application.Current.Resources("DrawingImage_VWGA"), DrawingImage)

                            Case "VWGB" ' Range                                 
                                Image = CType(Application.Current.Resources("DrawingImage_VWGB"), DrawingImage)

                            Case "VWGD" ' Standard deviation                             
                                Image = CType(Application.Current.Resources("DrawingImage_VWGD"), DrawingImage)

                            Case "VWAA" ' X and Y distance                                
                                Image = CType(Application.Current.Resources("DrawingImage_VWAA"), DrawingImage)

                            Case "VWAC" ' Dual angle 
                                Image = CType(Application.Current.Resources("DrawingImage_VWAC"), DrawingImage)

                            Case "VWBA" ' useful 2d Box 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBA"), DrawingImage)

                            Case "VWBD" ' 3d Box 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBD"), DrawingImage)

                            Case "VWBF" ' Point Cloud 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBF"), DrawingImage)

                            Case "VWBH" ' Translation Levelling 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBH"), DrawingImage)

                            Case "VWBM" ' Align 3 Plane                               
                                Image = CType(Application.Current.Resources("DrawingImage_VWBM"), DrawingImage)

                            Case "VWBN" ' Align 2 Line 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBN"), DrawingImage)

                            Case "VWBP" ' Align Sphere 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBP"), DrawingImage)

                            Case "VWBK" ' Align with Centre of Overall Point Cloud Data 
                                Image = CType(Application.Current.Resources("DrawingImage_VWBK"), DrawingImage)

                            Case "VWLA" ' py_init 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLA"), DrawingImage)

                            Case "VWLB" ' py_run 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLB"), DrawingImage)

                            Case "VWLC" ' py_call 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLC"), DrawingImage)

                            Case "VWLD" ' py_number 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLD"), DrawingImage)

                            Case "VWLE" ' py_string 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLE"), DrawingImage)

                            Case "VWLF" ' py_exit 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLF"), DrawingImage)

                            Case "VWLG" ' py_BuildPointList 
                                Image = CType(Application.Current.Resources("DrawingImage_VWLG"), DrawingImage)

                        End Select
#End Region

                    ' Feature holder titles get no icon and no trace line; this empty case keeps
                    ' them out of Case Else.
                    Case OBTYPE.FEATURE_HOLDER_TITLE

                    Case Else
                        ' Any type without a case is written to the trace output with its command
                        ' text, which shows the types that still need an icon.
                        Trace.WriteLine($"{PropName} {wPCDCmd.ToString}")
                End Select

                ' Resolves a pack URI chosen above only when no resource icon was assigned and the
                ' URI string is well formed.
                If Image Is Nothing AndAlso
               img IsNot Nothing AndAlso
               img.IsWellFormedOriginalString Then
                    Image = CType(ISC.ConvertFromInvariantString(img.AbsoluteUri), ImageSource)
                End If
                ' Reached after any branch, including those that assign nothing, so True means
                ' that no exception occurred, not that an icon was found.
                Result = True

            Catch ex As System.Exception
                ' Lookup, cast and conversion errors are reported under the method's name and
                ' swallowed, which leaves Result False.
                MessageBox.Show(ex.Message, PropName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' Result is False here only when the catch above has run.
            Return Result
        End Function

    End Class
End Namespace
