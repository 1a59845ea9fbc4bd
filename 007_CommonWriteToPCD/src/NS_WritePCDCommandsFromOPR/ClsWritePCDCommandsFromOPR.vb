' Writes PC-DMIS part-program commands through the PCDLRN automation objects for one OPR entry,
' which carries a name, input lines, a parent CSV feature and an ordered list of features
' (FeatureInExecutionOrder). Each writer method takes a command, works in that command's parent
' Commands collection, adds features, constructions, assignments or comments there, and usually
' moves the insertion point behind what it added, so chained calls produce commands in call order.
' Several methods keep the commands they create in properties that later methods read, so the
' producing method must run first on the same instance. Per-feature output such as trace fields,
' labels, comments and dimensions is handed to ClsWritePCDCommandsFromCSVFeature, built on this
' instance's CSV feature and background worker. An exception that reaches a method's outer handler
' is shown in a message box, and the function then returns Nothing.
Imports System.Collections.ObjectModel
Imports PCDLRN
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports IppDMSServiceLibrary.oIppDmsService
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.CommonEnumerations
Imports Common.Math.WAI


Namespace NS_WritePCDCommandsFromOPR
    ''' <summary>
    ''' Holds per-instance state: the cached command properties and the three Pitch4Commands
    ''' collections are filled by one writer method and read by another. A result stored by one call
    ''' is therefore visible only to later calls on the same instance.
    ''' </summary>
    Public Class ClsWritePCDCommandsFromOPR

        ''' <summary>
        ''' Used by the newer methods to build their message box caption, for example
        ''' "ClsWritePCDCommandsFromOPR - Schreibe_SchnittPunkt".
        ''' </summary>
        Private Const ConstClassName As String = "ClsWritePCDCommandsFromOPR"

        Protected _OPR As ProcessINSFile.CSV_OPR
        Protected _CSVFeature As ProcessINSFile.ClsCSVFeature
        Protected _CSVSettings As ProcessINSFile.oCSVSettings
        ''' <summary>
        ''' Schreibe_RTDimensionsForPAR sets both dimension commands, and
        ''' Schreibe_ProfileDimensionsFürFRM also sets the first.
        ''' Schreibe_GenericFeatureFromRTDimensionsForPAR reads the IDs of both, so without an
        ''' earlier call it fails on Nothing and only shows the message box.
        ''' </summary>
        Protected _cmdDimOneOutputNoneForPAR As PCDLRN.Command
        Protected _cmdDimTwoOutputNoneForPAR As PCDLRN.Command

        ''' <summary>
        ''' Assigned by Schreibe_Pitch3MidPointFeature when it creates its point.
        ''' Schreibe_MidPointFeature assigns it from its lookup as well, so it also holds a midpoint
        ''' that already existed.
        ''' </summary>
        Protected _cmdMidPoint As PCDLRN.Command
        ''' <summary>
        ''' Schreibe_ProjezierterPunkt assigns this in both of its branches: either the command
        ''' found under the requested ID or the projected point it adds.
        ''' </summary>
        Protected _cmdProjPoint As PCDLRN.Command
        Protected _cmdBfPlane As PCDLRN.Command

        ''' <summary>
        ''' Set only when Schreibe_Pitch3ConstLineFeature actually creates the line. If that line
        ''' already existed, this stays Nothing, and Schreibe_Pitch3_GenericPlaneFeature then throws
        ''' its own exception.
        ''' </summary>
        Protected _cmdPitch3Line3D As PCDLRN.Command
        ''' <summary>
        ''' Set by Schreibe_Pitch3_GenericPlaneFeature, and only when it adds a new plane rather
        ''' than finding one with the same ID.
        ''' </summary>
        Protected _cmdPitch3GenericPlaneInLineDirection As PCDLRN.Command
        ''' <summary>
        ''' Set by Schreibe_Pitch3MidPointFeature on creation only. An existing midpoint that is
        ''' returned early does not update it.
        ''' </summary>
        Protected _cmdPitch3MidPoint As PCDLRN.Command
        ''' <summary>
        ''' Overwritten by each generic-feature writer: the VA, PIT, plain and RT-dimension
        ''' variants. It always holds the one written last.
        ''' </summary>
        Protected _cmdGenericFeature As PCDLRN.Command
        Protected _FordIDAttributes As ProcessINSFile.ClsFordIDAttributes

        ''' <summary>
        ''' Created in the constructor. Schreibe_Pitch4_GenericLineFeature appends one entry for
        ''' each axis line it newly creates.
        ''' </summary>
        Protected _Pitch4LineCollection As Pitch4Commands
        ''' <summary>
        ''' Not created by the constructor. It stays Nothing until a caller assigns the property.
        ''' </summary>
        Protected _Pitch3GenericPlaneCollection As Pitch4Commands
        ''' <summary>
        ''' Created in the constructor. Schreibe_ConstPointPierceLinePlane appends one entry for
        ''' each pierce point it newly creates.
        ''' </summary>
        Protected _Pitch4PointPierceLinePlaneCollection As Pitch4Commands

        ''' <summary>
        ''' Passed on to every ClsWritePCDCommandsFromCSVFeature helper that this class creates.
        ''' </summary>
        Private _AsyncWorker As System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' Derives the CSV feature from the OPR and the settings from that feature's parent. If OPR
        ''' or its chain is Nothing, the exception is shown and the object is left with only the
        ''' fields assigned before the failure.
        ''' </summary>
        Public Sub New(ByVal OPRToBeWrittenToPP As ProcessINSFile.CSV_OPR, ByVal AsyncBackgroundWorker As System.ComponentModel.BackgroundWorker)

            Try

                _OPR = OPRToBeWrittenToPP
                _CSVFeature = OPR.CSVFeature
                ' Reads the property that the line above just filled, so these two assignments
                ' must stay in this order.
                _CSVSettings = Me.CSVFeature.Parent.CSVSettings

                ' Only these two collections are created here, because later methods call Add on
                ' them directly.
                _Pitch4LineCollection = New Pitch4Commands
                _Pitch4PointPierceLinePlaneCollection = New Pitch4Commands

                AsyncWorker = AsyncBackgroundWorker

            Catch ex As Exception

                ' The exception is not rethrown, so the caller still receives an instance,
                ' possibly half initialised.
                MessageBox.Show(ex.Message, "ClsWritePCDCommandsFromOPR - New()", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Try

        End Sub

        Public Property OPR() As ProcessINSFile.CSV_OPR
            Get
                Return _OPR
            End Get
            Set(ByVal value As ProcessINSFile.CSV_OPR)
                _OPR = value
            End Set
        End Property


        Public Property CSVFeature() As ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(ByVal value As ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Public Property CSVSettings() As ProcessINSFile.oCSVSettings
            Get
                Return _CSVSettings
            End Get
            Set(ByVal value As ProcessINSFile.oCSVSettings)
                _CSVSettings = value
            End Set
        End Property

        Public Property cmdDimOneOutputNoneForPAR() As PCDLRN.Command
            Get
                Return _cmdDimOneOutputNoneForPAR
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdDimOneOutputNoneForPAR = value
            End Set
        End Property

        Public Property cmdDimTwoOutputNoneForPAR() As PCDLRN.Command
            Get
                Return _cmdDimTwoOutputNoneForPAR
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdDimTwoOutputNoneForPAR = value
            End Set
        End Property
        Public Property cmdMidPoint() As PCDLRN.Command
            Get
                Return _cmdMidPoint
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdMidPoint = value
            End Set
        End Property

        Public Property cmdProjPoint() As PCDLRN.Command
            Get
                Return _cmdProjPoint
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdProjPoint = value
            End Set
        End Property
        Public Property cmdBfPlane() As PCDLRN.Command
            Get
                Return _cmdBfPlane
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdBfPlane = value
            End Set
        End Property
        Public Property cmdPitch3Line3D() As PCDLRN.Command
            Get
                Return _cmdPitch3Line3D
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdPitch3Line3D = value
            End Set
        End Property

        Public Property cmdPitch3GenericPlaneInLineDirection() As PCDLRN.Command
            Get
                Return _cmdPitch3GenericPlaneInLineDirection
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdPitch3GenericPlaneInLineDirection = value
            End Set
        End Property

        Public Property cmdPitch3MidPoint() As PCDLRN.Command
            Get
                Return _cmdPitch3MidPoint
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdPitch3MidPoint = value
            End Set
        End Property

        Public Property cmdGenericFeature() As PCDLRN.Command
            Get
                Return _cmdGenericFeature
            End Get
            Set(ByVal value As PCDLRN.Command)
                _cmdGenericFeature = value
            End Set
        End Property

        ''' <summary>
        ''' Reads through to the attributes of CSVFeature on every access, rather than returning the
        ''' backing field declared above. It therefore follows any later change of CSVFeature, and
        ''' it throws if CSVFeature is Nothing.
        ''' </summary>
        Public ReadOnly Property FordIDAttributes() As ProcessINSFile.ClsFordIDAttributes
            Get
                Return Me.CSVFeature.FordIDAttributes
            End Get
        End Property

        Public Property Pitch4LineCollection() As Pitch4Commands
            Get
                Return _Pitch4LineCollection
            End Get
            Set(ByVal value As Pitch4Commands)
                _Pitch4LineCollection = value
            End Set
        End Property

        Public Property Pitch3GenericPlaneCollection() As Pitch4Commands
            Get
                Return _Pitch3GenericPlaneCollection
            End Get
            Set(ByVal value As Pitch4Commands)
                _Pitch3GenericPlaneCollection = value
            End Set
        End Property

        Public Property Pitch4PointPierceLinePlaneCollection() As Pitch4Commands
            Get
                Return _Pitch4PointPierceLinePlaneCollection
            End Get
            Set(ByVal value As Pitch4Commands)
                _Pitch4PointPierceLinePlaneCollection = value
            End Set
        End Property

        Public Property AsyncWorker As System.ComponentModel.BackgroundWorker
            Get
                Return _AsyncWorker
            End Get
            Set(ByVal value As System.ComponentModel.BackgroundWorker)
                _AsyncWorker = value
            End Set
        End Property


#Region "Public properties and methods for BMW"

        ''' <summary>
        ''' Pairs a command with the axis letter it was built for.
        ''' Schreibe_ConstPointPierceLinePlane reuses the letter to name its pierce point and to tag
        ''' the entry it stores.
        ''' </summary>
        Public Class Pitch4Command

            Protected _AxisLetter As String
            Protected _cmdGenericFeature As PCDLRN.Command

            ''' <summary>
            ''' Cmd is only read here, so although it is passed ByRef the caller's variable is left
            ''' unchanged.
            ''' </summary>
            Public Sub New(ByRef Cmd As PCDLRN.Command, ByVal sAxisLetter As String)

                Try

                    _cmdGenericFeature = Cmd
                    _AxisLetter = sAxisLetter

                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Pitch4Command - Sub New()", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End Try

            End Sub

            Public Property AxisLetter As String
                Get
                    Return _AxisLetter
                End Get
                Set(value As String)
                    _AxisLetter = value
                End Set
            End Property
            Public Property cmdGenericFeature As PCDLRN.Command
                Get
                    Return _cmdGenericFeature
                End Get
                Set(value As PCDLRN.Command)
                    _cmdGenericFeature = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' An ordered Collection(Of Pitch4Command). Entries come back in the order they were added,
        ''' and the same command may be added more than once.
        ''' </summary>
        Public Class Pitch4Commands
            Inherits Collection(Of Pitch4Command)

            Public Sub New()



            End Sub


        End Class

        ''' <summary>
        ''' Hands trace-field writing to a per-feature helper built on this OPR's CSV feature. It
        ''' then moves the insertion point behind the command that the helper returned, and hands
        ''' that command back through both ByRef Cmd and the return value.
        ''' </summary>
        Public Function Schreibe_Tracefield(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                ' Captured before Cmd is replaced, so the insertion point is moved in the
                ' collection of the command that was passed in.
                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent


                Dim TCFWriter As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, AsyncWorker)

                Cmd = TCFWriter.Schreibe_Tracefield(Cmd)

                ' Lets the next writer call append directly behind the trace field.
                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Tracefield()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function
        ''' <summary>
        ''' Same delegation pattern as Schreibe_Tracefield, here for the feature label: the helper
        ''' writes the label, and the insertion point follows the command it returns.
        ''' </summary>
        Public Function Schreibe_FeatureLabel(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent


                Dim TCFWriter As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, AsyncWorker)

                Cmd = TCFWriter.Schreibe_FeatureLabel(Cmd)

                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_FeatureLabel()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function
        ''' <summary>
        ''' Chooses output by the company setting of the OPR's CSV feature. The first listed company
        ''' writes nothing. The second delegates to the helper's feature comment when attribute data
        ''' exists. Every other company gets a framed two-line comment built here. On every path
        ''' without a Return, including a Nothing OPR or CSV feature, the function yields Nothing
        ''' and Cmd is unchanged.
        ''' </summary>
        Public Function Schreibe_Comment(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                '#####################################################################################################################
                'Wird dieser Befehl überhaupt gebraucht???
                '#####################################################################################################################

                ' ""NewCSVLine: E.S_l.TRANS.X=-466.205101:E.S_l.TRANS.Y=-4628.71094:E.S_l.TRANS.Z=1060.89502:
                '               E.S_l.ROT.X=178.418793:E.S_l.ROT.Y=-179.668427:E.S_l.ROT.Z=-179.986374,500,E.S_l


                'Hier Behandlung der einzelnen Fords

                If OPR IsNot Nothing Then

                    ' Both null checks guard the CSVSettings access in the Select below.
                    If OPR.CSVFeature IsNot Nothing Then

                        Select Case OPR.CSVFeature.CSVSettings.Firma

                            Case ENUM_COMPANIES.VW

                            Case ENUM_COMPANIES.BMW

                                ' Only when both attribute levels exist is anything written.
                                ' Otherwise control leaves the Select and Nothing is returned.
                                If OPR.CSVFeature.BMWAttributes IsNot Nothing Then

                                    If OPR.CSVFeature.BMWAttributes.FeatureAttributes IsNot Nothing Then

                                        ' Built on this instance's CSVFeature, which is
                                        ' OPR.CSVFeature unless the property was reassigned after
                                        ' construction.
                                        Dim TCFWriter As New Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature.ClsWritePCDCommandsFromCSVFeature(CSVFeature, AsyncWorker)

                                        Cmd = TCFWriter.Schreibe_FeatureComment(Cmd)

                                        Return Cmd

                                    End If

                                End If

                            Case Else


                                'Ausgabe wie bei FORD


                                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                                ' Places the new comment directly behind the incoming command. The
                                ' repeated call below sets the same position again.
                                cmdsCurr.InsertionPointAfter(Cmd)

                                cmdsCurr.InsertionPointAfter(Cmd)

                                Cmd = cmdsCurr.Add(OBTYPE.CO_COMMENT, True)
                                ' CommentCommand gives the comment-specific view of the same
                                ' command, which is needed to set its type and lines.
                                Dim cmdCmnt_1 As Comment = Cmd.CommentCommand
                                cmdCmnt_1.CommentType = ENUM_PCD_COMMENT_TYPES.RECTANGULAR_FRAME

                                Cmd.SetToggleString(1, ENUM_FIELD_TYPES.FT_FRAME_POS, 0)

                                cmdCmnt_1.SetLine(1, SharedPattern.SharedStrings.CSVFidesLineIndicator & " " & OPR.CSVInputLine)
                                cmdCmnt_1.SetLine(2, SharedPattern.SharedStrings.CSVFidesLineIndicator & " " & CSVFeature.CSVInputLine)

                                ' Refreshes the command's display after its fields were changed.
                                Cmd.ReDraw()

                                ' Moves the insertion point behind the comment so the following
                                ' output comes after it.
                                cmdsCurr.InsertionPointAfter(Cmd)

                                Return Cmd

                        End Select

                    End If

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_FeatureComment()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function
        ''' <summary>
        ''' Delegates the dimension output for this OPR's CSV feature to the helper, then moves the
        ''' insertion point behind the command the helper returns.
        ''' </summary>
        Public Function Schreibe_Dimension(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent


                Dim TCFWriter As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, AsyncWorker)

                Cmd = TCFWriter.Schreibe_Dimension(Cmd)

                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Dimension()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Writes one RT dimension with output none for each of the first two features in execution
        ''' order, using a separate helper per feature. Both are stored for
        ''' Schreibe_GenericFeatureFromRTDimensionsForPAR. With fewer than two features, the index
        ''' access throws and only the message box appears.
        ''' </summary>
        Public Function Schreibe_RTDimensionsForPAR(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try


                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim TCFWriter As New ClsWritePCDCommandsFromCSVFeature(OPR.FeatureInExecutionOrder(0), AsyncWorker)
                cmdDimOneOutputNoneForPAR = TCFWriter.Schreibe_RTDimensionToOutputNone(Cmd)

                Dim TCFWriter1 As New ClsWritePCDCommandsFromCSVFeature(OPR.FeatureInExecutionOrder(1), AsyncWorker)
                cmdDimTwoOutputNoneForPAR = TCFWriter1.Schreibe_RTDimensionToOutputNone(Cmd)

                ' Cmd is not reassigned in this method, so this sets the insertion point behind
                ' the command passed in, and the caller gets that same command back.
                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_RTDimensionsForPAR()", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End Try

        End Function

        ''' <summary>
        ''' Writes the dimension comment first and then, relative to that comment, the profile
        ''' dimensions. The profile result goes into cmdDimOneOutputNoneForPAR, and the comment
        ''' command is what is returned.
        ''' </summary>
        Public Function Schreibe_ProfileDimensionsFürFRM(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                ' This local shadows the CSVFeature property inside the Try only. The Catch block
                ' cannot see it and reads the instance property instead.
                Dim CSVFeature As ProcessINSFile.ClsCSVFeature = OPR.CSVFeature

                Dim TCFWriter As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, AsyncWorker)

                Cmd = TCFWriter.Schreibe_DimensionComment(Cmd)

                cmdDimOneOutputNoneForPAR = TCFWriter.Schreibe_ProfileDimensionsFürFRM(Cmd)

                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_ProfileDimensionsFürFRM()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Writes eight assignments and then a generic feature that reads them. The six per-axis
        ''' variables are absolute differences between the two named features. The two length
        ''' variables are the Euclidean norms of those differences. Variable names are the OPR name
        ''' plus a suffix. For example, with OPR name "VA1" the first assignment is VA1_DTX =
        ''' ABS(P1.TX-P2.TX).
        ''' </summary>
        Public Function Schreibe_GenericFeatureForVA(ByRef Cmd As PCDLRN.Command, ByVal sFeat1 As String, ByVal sFeat2 As String, ByVal FeatureType As Integer) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                ' ABS makes each difference independent of which feature is first. The TX and X
                ' values are read when the part program evaluates the expression, not here.
                Dim sExprTX As String = "ABS(" & sFeat1 & ".TX-" & sFeat2 & ".TX)"
                Dim sExprTY As String = "ABS(" & sFeat1 & ".TY-" & sFeat2 & ".TY)"
                Dim sExprTZ As String = "ABS(" & sFeat1 & ".TZ-" & sFeat2 & ".TZ)"
                Dim sExprX As String = "ABS(" & sFeat1 & ".X-" & sFeat2 & ".X)"
                Dim sExprY As String = "ABS(" & sFeat1 & ".Y-" & sFeat2 & ".Y)"
                Dim sExprZ As String = "ABS(" & sFeat1 & ".Z-" & sFeat2 & ".Z)"

                ' The feature created below takes OPR.Name itself as its ID. The underscore
                ' suffixes keep these variable names distinct from it.
                Dim sVarDTX As String = OPR.Name & "_DTX"
                Dim sVarDTY As String = OPR.Name & "_DTY"
                Dim sVarDTZ As String = OPR.Name & "_DTZ"
                Dim sVarDTL As String = OPR.Name & "_DTL"
                Dim sVarDX As String = OPR.Name & "_DX"
                Dim sVarDY As String = OPR.Name & "_DY"
                Dim sVarDZ As String = OPR.Name & "_DZ"
                Dim sVarDL As String = OPR.Name & "_DL"

                ' Example: if the DTX, DTY and DTZ variables evaluate to 3, 4 and 0, then
                ' SQRT(3^2+4^2+0^2) gives a DTL value of 5.
                Dim sExprDTL As String = "SQRT(" & sVarDTX & "^2+" & sVarDTY & "^2+" & sVarDTZ & "^2)"
                Dim sExprDL As String = "SQRT(" & sVarDX & "^2+" & sVarDY & "^2+" & sVarDZ & "^2)"

                ' Zuweisungen DTX, DTY, DTZ
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDTX, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprTX, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDTY, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprTY, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDTZ, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprTZ, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                ' Zuweisungen DX, DY, DZ
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDX, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprX, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDY, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprY, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDZ, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprZ, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                ' Zuweisungen DTL, DL
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDTL, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprDTL, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Cmd.Marked = True
                Cmd.PutText(sVarDL, ENUM_FIELD_TYPES.FT_DEST_EXPR, 0)
                Cmd.PutText(sExprDL, ENUM_FIELD_TYPES.FT_SRC_EXPR, 0)
                Cmd.ReDraw()

                ' The generic feature maps the variables onto its fields. TX, TY and TZ take the
                ' DT components and TA the DTL length. X, Y and Z take the D components and L the
                ' DL length.
                cmdGenericFeature = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)
                cmdGenericFeature.ID = OPR.Name

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                cmdGenericFeature.SetExpression(sVarDTX, ENUM_FIELD_TYPES.FT_TX, 0)
                cmdGenericFeature.SetExpression(sVarDTY, ENUM_FIELD_TYPES.FT_TY, 0)
                cmdGenericFeature.SetExpression(sVarDTZ, ENUM_FIELD_TYPES.FT_TZ, 0)
                cmdGenericFeature.SetExpression(sVarDTL, ENUM_FIELD_TYPES.FT_TA, 0)
                cmdGenericFeature.SetExpression(sVarDX, ENUM_FIELD_TYPES.FT_X, 0)
                cmdGenericFeature.SetExpression(sVarDY, ENUM_FIELD_TYPES.FT_Y, 0)
                cmdGenericFeature.SetExpression(sVarDZ, ENUM_FIELD_TYPES.FT_Z, 0)
                cmdGenericFeature.SetExpression(sVarDL, ENUM_FIELD_TYPES.FT_L, 0)

                cmdGenericFeature.ReDraw()

                ' Leaves the insertion point behind the feature, and the feature is the command
                ' handed back.
                cmdsCurr.InsertionPointAfter(cmdGenericFeature)

                Cmd = cmdGenericFeature

                Return Cmd


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_GenericFeatureForVA()", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End Try

        End Function

        ''' <summary>
        ''' Reads the measured centroids of both named features and uses them to choose the
        ''' subtraction order on each axis. The generic feature written afterwards holds
        ''' expressions, evaluated at run time, that subtract the feature with the smaller
        ''' coordinate from the one with the larger.
        ''' </summary>
        Public Function Schreibe_GenericFeatureForPIT(ByRef Cmd As PCDLRN.Command, ByVal sFeat1 As String, ByVal sFeat2 As String, ByVal FeatureType As Integer) As PCDLRN.Command

            Try
                Dim Point1 As PCDLRN.PointData = TryCast(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)
                Dim Point2 As PCDLRN.PointData = TryCast(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                ' Two levels up from the command list, typed as PartPrograms, gives the open part
                ' programs that are searched for feature references containing a colon.
                Dim oPP As PartPrograms = cmdsCurr.Parent.Parent
                ' A reference is either a plain ID, looked up in this program, or text with one
                ' colon, where only the part after the colon is looked up across all programs. Any
                ' other number of colons throws. The full strings, colon included, still go into
                ' the expressions below.
                Dim sArrFeat1() As String = sFeat1.Split(":"c)
                Dim sArrFeat2() As String = sFeat2.Split(":"c)

                Dim cmdFeat1 As PCDLRN.Command = Nothing
                Dim cmdFeat2 As PCDLRN.Command = Nothing

                Select Case sArrFeat1.Count

                    Case Is = 1

                        cmdFeat1 = cmdsCurr.Item(sFeat1)
                        ' Centroid of the measured data in part coordinates of the current
                        ' alignment. The result is written into Point1.
                        cmdFeat1.FeatureCommand.GetData(Point1, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_MEAS, FDATA_COORDSYS.FDATA_PART, cmdsCurr.CurrentAlignment.ID, ENUM_PLANE_TYPE.PT_XY)

                    Case Is = 2

                        ' The COM collection is 1-based and the first program containing the ID
                        ' wins. If none contains it, Point1 keeps its initial values and no error
                        ' is raised here.
                        For i As Integer = 1 To oPP.Count

                            With oPP(i).Commands

                                cmdFeat1 = .Item(sArrFeat1(1))


                                If cmdFeat1 IsNot Nothing Then

                                    ' This moves the insertion point of the program where the
                                    ' feature was found, which is why the current program's
                                    ' insertion point is set again further down.
                                    .InsertionPointAfter(cmdFeat1)

                                    cmdFeat1.FeatureCommand.GetData(Point1, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_MEAS, FDATA_COORDSYS.FDATA_PART, .CurrentAlignment.ID, ENUM_PLANE_TYPE.PT_XY)

                                    ' Applies the forward CAD-to-part transform of this program's
                                    ' current alignment to the point read from the other program,
                                    ' so both points are transformed the same way before being
                                    ' compared.
                                    cmdsCurr.CurrentAlignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(Point1, ENUM_TRANSFORMATION_TYPES.TT_POSITION, ENUM_PLANE_TYPE.PT_XY)

                                    Exit For

                                End If

                            End With

                        Next i

                    Case Else
                        Throw New Exception("sArrFeat1.Count = " & sArrFeat1.Count)

                End Select

                ' Same resolution as for the first feature, filling Point2 instead.
                Select Case sArrFeat2.Count

                    Case Is = 1

                        cmdFeat2 = cmdsCurr.Item(sFeat2)
                        cmdFeat2.FeatureCommand.GetData(Point2, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_MEAS, FDATA_COORDSYS.FDATA_PART, cmdsCurr.CurrentAlignment.ID, ENUM_PLANE_TYPE.PT_XY)

                    Case Is = 2

                        For i As Integer = 1 To oPP.Count

                            With oPP(i).Commands

                                cmdFeat2 = .Item(sArrFeat2(1))

                                If cmdFeat2 IsNot Nothing Then

                                    .InsertionPointAfter(cmdFeat2)

                                    cmdFeat2.FeatureCommand.GetData(Point2, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_MEAS, FDATA_COORDSYS.FDATA_PART, .CurrentAlignment.ID, ENUM_PLANE_TYPE.PT_XY)

                                    cmdsCurr.CurrentAlignment.AlignmentCommand.CadToPartMatrix.TransformDataForward(Point2, ENUM_TRANSFORMATION_TYPES.TT_POSITION, ENUM_PLANE_TYPE.PT_XY)

                                    Exit For

                                End If

                            End With

                        Next i

                    Case Else
                        Throw New Exception("sArrFeat2.Count = " & sArrFeat2.Count)

                End Select

                ' Restores the insertion point behind the incoming command, because the
                ' cross-program lookups above may have moved insertion points.
                cmdsCurr.InsertionPointAfter(Cmd)

                cmdGenericFeature = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)
                cmdGenericFeature.ID = OPR.Name

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                ' -----------------------------------
                ' FIDES OPR Tx, Ty, Tz

                If Point1.X >= Point2.X Then
                    ' Example: with Point1.X = 120 and Point2.X = 80, X uses "(P1.X-P2.X)". With
                    ' Point1.X = 50 it switches to "(P2.X-P1.X)". Equal values keep the first
                    ' feature first. TX follows the same choice as X.
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".TX-" & sFeat2 & ".TX)", ENUM_FIELD_TYPES.FT_TX, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".X-" & sFeat2 & ".X)", ENUM_FIELD_TYPES.FT_X, 0)
                Else
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".TX-" & sFeat1 & ".TX)", ENUM_FIELD_TYPES.FT_TX, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".X-" & sFeat1 & ".X)", ENUM_FIELD_TYPES.FT_X, 0)
                End If


                ' Y and TY follow the same rule, decided by the measured Y values.
                If Point1.Y >= Point2.Y Then
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".TY-" & sFeat2 & ".TY)", ENUM_FIELD_TYPES.FT_TY, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".Y-" & sFeat2 & ".Y)", ENUM_FIELD_TYPES.FT_Y, 0)
                Else
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".TY-" & sFeat1 & ".TY)", ENUM_FIELD_TYPES.FT_TY, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".Y-" & sFeat1 & ".Y)", ENUM_FIELD_TYPES.FT_Y, 0)
                End If

                ' Z and TZ follow the same rule, decided by the measured Z values.
                If Point1.Z >= Point2.Z Then
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".TZ-" & sFeat2 & ".TZ)", ENUM_FIELD_TYPES.FT_TZ, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat1 & ".Z-" & sFeat2 & ".Z)", ENUM_FIELD_TYPES.FT_Z, 0)
                Else
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".TZ-" & sFeat1 & ".TZ)", ENUM_FIELD_TYPES.FT_TZ, 0)
                    cmdGenericFeature.SetExpression("(" & sFeat2 & ".Z-" & sFeat1 & ".Z)", ENUM_FIELD_TYPES.FT_Z, 0)
                End If

                cmdGenericFeature.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdGenericFeature)

                Cmd = cmdGenericFeature

                Return Cmd


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_GenericFeatureForPIT()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Writes a generic feature whose fields reference variables named by a prefix plus
        ''' OPR.Name. Called with OPR.Name as its ID, Schreibe_DeltaAssignments assigns DT_ and D_,
        ''' one of DTD_ or DTL_, and one of DD_ or DL_, depending on the strategy name. FeatureType
        ''' is passed straight into the feature toggle.
        ''' </summary>
        Public Function Schreibe_GenericFeature(ByRef Cmd As PCDLRN.Command, ByVal sFeat1 As String, ByVal sFeat2 As String, ByVal FeatureType As Integer) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent


                cmdGenericFeature = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)
                cmdGenericFeature.ID = OPR.Name

                ' The caller's number chooses the toggle entry of the feature field. The other
                ' generic-feature writers use fixed values.
                cmdGenericFeature.SetToggleString(FeatureType, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                ' -----------------------------------
                ' FIDES OPR Tx, Ty, Tz
                cmdGenericFeature.SetExpression("DT_" & OPR.Name.ToString & ".TX", ENUM_FIELD_TYPES.FT_TX, 0)                               ' Tx
                ' TX, TY and TZ read the three components of the DT_ vector variable, for example
                ' DT_A1.TY for OPR name "A1".
                cmdGenericFeature.SetExpression("DT_" & OPR.Name.ToString & ".TY", ENUM_FIELD_TYPES.FT_TY, 0)                               ' Ty
                cmdGenericFeature.SetExpression("DT_" & OPR.Name.ToString & ".TZ", ENUM_FIELD_TYPES.FT_TZ, 0)                               ' Tz
                ' FT_A takes DTD_ and, on the next line, FT_TA takes DTL_. Which of the two names
                ' carries a value depends on which one the assignments wrote.
                cmdGenericFeature.SetExpression("DTD_" & OPR.Name.ToString, ENUM_FIELD_TYPES.FT_A, 0)                   ' DT_Gesamt

                '' FIDES OPR X, Y, Z
                cmdGenericFeature.SetExpression("DTL_" & OPR.Name.ToString, ENUM_FIELD_TYPES.FT_TA, 0)
                ' X, Y and Z read the components of the D_ vector variable. FT_D and FT_L then
                ' take the DD_ and DL_ lengths.
                cmdGenericFeature.SetExpression("D_" & OPR.Name.ToString & ".X", ENUM_FIELD_TYPES.FT_X, 0)
                cmdGenericFeature.SetExpression("D_" & OPR.Name.ToString & ".Y", ENUM_FIELD_TYPES.FT_Y, 0)
                cmdGenericFeature.SetExpression("D_" & OPR.Name.ToString & ".Z", ENUM_FIELD_TYPES.FT_Z, 0)
                cmdGenericFeature.SetExpression("DD_" & OPR.Name.ToString, ENUM_FIELD_TYPES.FT_D, 0)
                cmdGenericFeature.SetExpression("DL_" & OPR.Name.ToString, ENUM_FIELD_TYPES.FT_L, 0)

                cmdGenericFeature.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdGenericFeature)

                Cmd = cmdGenericFeature

                Return Cmd


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_GenericFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Builds a generic feature from the two stored RT dimensions. The axis named by the
        ''' direction-of-check attribute receives the difference of their measured values, and both
        ''' normal and vector are set to that axis. For example, dimensions D1 and D2 with direction
        ''' "Y" give FT_Y = "D1.RT.MEAS-D2.RT.MEAS" and (0,1,0).
        ''' </summary>
        Public Function Schreibe_GenericFeatureFromRTDimensionsForPAR(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim sDirectionOfCheck As String = OPR.CSVFeature.FordIDAttributes.DirectionOfCheck

                cmdGenericFeature = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)
                cmdGenericFeature.ID = OPR.Name

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGenericFeature.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                ' FIDES OPR Tx, Ty, Tz
                Select Case sDirectionOfCheck

                    Case "X"

                        ' Needs both dimension properties set by an earlier call. Otherwise
                        ' reading .ID throws and only the message box appears.
                        cmdGenericFeature.SetExpression(cmdDimOneOutputNoneForPAR.ID & ".RT.MEAS-" & cmdDimTwoOutputNoneForPAR.ID & ".RT.MEAS", ENUM_FIELD_TYPES.FT_X, 0)
                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_NX, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NY, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NZ, 0)

                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_I, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_J, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_K, 0)

                    Case "Y"

                        cmdGenericFeature.SetExpression(cmdDimOneOutputNoneForPAR.ID & ".RT.MEAS-" & cmdDimTwoOutputNoneForPAR.ID & ".RT.MEAS", ENUM_FIELD_TYPES.FT_Y, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NX, 0)
                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_NY, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NZ, 0)

                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_I, 0)
                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_J, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_K, 0)

                    Case "Z"

                        cmdGenericFeature.SetExpression(cmdDimOneOutputNoneForPAR.ID & ".RT.MEAS-" & cmdDimTwoOutputNoneForPAR.ID & ".RT.MEAS", ENUM_FIELD_TYPES.FT_Z, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NX, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_NY, 0)
                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_NZ, 0)

                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_I, 0)
                        cmdGenericFeature.PutText("0", ENUM_FIELD_TYPES.FT_J, 0)
                        cmdGenericFeature.PutText("1", ENUM_FIELD_TYPES.FT_K, 0)

                End Select

                cmdGenericFeature.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdGenericFeature)

                Cmd = cmdGenericFeature

                Return Cmd


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_GenericFeatureFromRTDimensionsForPAR()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function


        ''' <summary>
        ''' Returns the axis line "L" plus the letter plus "_" plus the OPR name, for example
        ''' "LX_OPR7", creating it if absent. A new line passes through the last feature in
        ''' execution order, points along the chosen axis, and is added to Pitch4LineCollection. A
        ''' line that already exists is returned without touching the collection or the insertion
        ''' point.
        ''' </summary>
        Public Function Schreibe_Pitch4_GenericLineFeature(ByRef Cmd As PCDLRN.Command, ByVal sAxisLetter As String) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim vWPitch4Line As WAI.Vektor3 = Nothing

                ' Only "X", "Y" or "Z" produce a vector. Any other letter leaves it Nothing, which
                ' throws at the first .I access when a new line is built.
                Select Case sAxisLetter

                    Case Is = "X"
                        vWPitch4Line = New Vektor3(1, 0, 0)
                    Case Is = "Y"
                        vWPitch4Line = New Vektor3(0, 1, 0)
                    Case Is = "Z"
                        vWPitch4Line = New Vektor3(0, 0, 1)

                End Select

                ' Index of the last feature, for example 2 when there are three. An empty list
                ' gives -1, and the access throws.
                Dim oCount As Integer = OPR.FeatureInExecutionOrder.Count - 1
                Dim sIDLastFeat As String = OPR.FeatureInExecutionOrder(oCount).IDInAttachPP

                Dim sAxisLineID As String = "L" & sAxisLetter & "_" & OPR.Name

                Dim cmdAxisLine As PCDLRN.Command = cmdsCurr.Item(sAxisLineID)

                If cmdAxisLine IsNot Nothing Then

                    Return cmdAxisLine


                Else

                    cmdAxisLine = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)

                    cmdAxisLine.ID = sAxisLineID

                    cmdAxisLine.SetToggleString(3, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                    cmdAxisLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                    cmdAxisLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                    cmdAxisLine.SetExpression(sIDLastFeat & ".TX", ENUM_FIELD_TYPES.FT_TX, 0)
                    cmdAxisLine.SetExpression(sIDLastFeat & ".TY", ENUM_FIELD_TYPES.FT_TY, 0)
                    cmdAxisLine.SetExpression(sIDLastFeat & ".TZ", ENUM_FIELD_TYPES.FT_TZ, 0)

                    cmdAxisLine.SetExpression(sIDLastFeat & ".X", ENUM_FIELD_TYPES.FT_X, 0)
                    cmdAxisLine.SetExpression(sIDLastFeat & ".Y", ENUM_FIELD_TYPES.FT_Y, 0)
                    cmdAxisLine.SetExpression(sIDLastFeat & ".Z", ENUM_FIELD_TYPES.FT_Z, 0)

                    ' The components are whole numbers 0 and 1, written as text into both the
                    ' normal and the vector fields so that both point along the axis.
                    cmdAxisLine.SetExpression(vWPitch4Line.I.ToString, ENUM_FIELD_TYPES.FT_NX, 0)
                    cmdAxisLine.SetExpression(vWPitch4Line.J.ToString, ENUM_FIELD_TYPES.FT_NY, 0)
                    cmdAxisLine.SetExpression(vWPitch4Line.K.ToString, ENUM_FIELD_TYPES.FT_NZ, 0)

                    cmdAxisLine.SetExpression(vWPitch4Line.I.ToString, ENUM_FIELD_TYPES.FT_I, 0)
                    cmdAxisLine.SetExpression(vWPitch4Line.J.ToString, ENUM_FIELD_TYPES.FT_J, 0)
                    cmdAxisLine.SetExpression(vWPitch4Line.K.ToString, ENUM_FIELD_TYPES.FT_K, 0)

                    cmdAxisLine.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdAxisLine)

                    Cmd = cmdAxisLine

                    ' Records the new line with its axis letter so that pierce points can later be
                    ' built per axis.
                    Pitch4LineCollection.Add(New Pitch4Command(cmdAxisLine, sAxisLetter))

                    Return Cmd

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Pitch4_GenericLineFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Requires cmdPitch3Line3D, even when the plane already exists, because the line's
        ''' direction is read first. The measured end direction vector is reduced to a PCD axis
        ''' type, and both signs of an axis map to the same positive unit vector. The plane "GP_"
        ''' plus the OPR name then passes through the last feature, with that vector as its normal.
        ''' </summary>
        Public Function Schreibe_Pitch3_GenericPlaneFeature(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim vWLine As WAI.Vektor3 = Nothing

                If cmdPitch3Line3D Is Nothing Then
                    Throw New Exception("cmdPitch3Line3D Is Nothing" & vbNewLine & vbNewLine & OPR.Name)
                End If

                Dim pntDataLine As New PCDLRN.PointData
                ' Reads the measured direction of the line into pntDataLine. No alignment ID is
                ' passed for this read.
                cmdPitch3Line3D.FeatureCommand.GetData(pntDataLine, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_MEAS, FDATA_COORDSYS.FDC_END_DIRVEC, "", ENUM_PLANE_TYPE.PT_XY)
                Dim pcdAxis As ENUM_AXIS_TYPE = WAI.Structures.Vektor3.GetPCDLevelAxisForVW(New WAI.Vektor3(pntDataLine.I, pntDataLine.J, pntDataLine.K), False)

                ' Example: if the helper returns AT_NEG_Y for the line direction, the plane normal
                ' becomes (0,1,0). An axis type outside the six listed leaves vWLine Nothing, and
                ' building a new plane throws.
                Select Case pcdAxis

                    Case Is = ENUM_AXIS_TYPE.AT_NEG_X, ENUM_AXIS_TYPE.AT_POS_X
                        vWLine = New Vektor3(1, 0, 0)
                    Case Is = ENUM_AXIS_TYPE.AT_POS_Y, ENUM_AXIS_TYPE.AT_NEG_Y
                        vWLine = New Vektor3(0, 1, 0)
                    Case Is = ENUM_AXIS_TYPE.AT_POS_Z, ENUM_AXIS_TYPE.AT_NEG_Z
                        vWLine = New Vektor3(0, 0, 1)

                End Select

                ' Takes the location from the last feature in execution order, as the axis-line
                ' writer does.
                Dim oCount As Integer = OPR.FeatureInExecutionOrder.Count - 1
                Dim sIDLastFeat As String = OPR.FeatureInExecutionOrder(oCount).IDInAttachPP


                Dim sGenericPlaneID As String = "GP_" & OPR.Name

                Dim cmdPlane3D As PCDLRN.Command = cmdsCurr.Item(sGenericPlaneID)

                If cmdPlane3D IsNot Nothing Then

                    Return cmdPlane3D

                Else

                    cmdPlane3D = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)

                    cmdPlane3D.ID = sGenericPlaneID

                    cmdPlane3D.SetToggleString(3, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                    cmdPlane3D.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                    cmdPlane3D.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                    cmdPlane3D.SetExpression(sIDLastFeat & ".TX", ENUM_FIELD_TYPES.FT_TX, 0)
                    cmdPlane3D.SetExpression(sIDLastFeat & ".TY", ENUM_FIELD_TYPES.FT_TY, 0)
                    cmdPlane3D.SetExpression(sIDLastFeat & ".TZ", ENUM_FIELD_TYPES.FT_TZ, 0)

                    cmdPlane3D.SetExpression(sIDLastFeat & ".X", ENUM_FIELD_TYPES.FT_X, 0)
                    cmdPlane3D.SetExpression(sIDLastFeat & ".Y", ENUM_FIELD_TYPES.FT_Y, 0)
                    cmdPlane3D.SetExpression(sIDLastFeat & ".Z", ENUM_FIELD_TYPES.FT_Z, 0)

                    cmdPlane3D.SetExpression(vWLine.I.ToString, ENUM_FIELD_TYPES.FT_NX, 0)
                    cmdPlane3D.SetExpression(vWLine.J.ToString, ENUM_FIELD_TYPES.FT_NY, 0)
                    cmdPlane3D.SetExpression(vWLine.K.ToString, ENUM_FIELD_TYPES.FT_NZ, 0)

                    cmdPlane3D.SetExpression(vWLine.I.ToString, ENUM_FIELD_TYPES.FT_I, 0)
                    cmdPlane3D.SetExpression(vWLine.J.ToString, ENUM_FIELD_TYPES.FT_J, 0)
                    cmdPlane3D.SetExpression(vWLine.K.ToString, ENUM_FIELD_TYPES.FT_K, 0)

                    cmdPlane3D.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdPlane3D)

                    Cmd = cmdPlane3D

                    ' Sets the return value through the function name. There is no Return, so
                    ' execution runs on to assign the cached property before the function ends.
                    Schreibe_Pitch3_GenericPlaneFeature = Cmd

                    cmdPitch3GenericPlaneInLineDirection = cmdPlane3D

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Pitch3_GenericPlaneFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds a generic line through the given feature's location, along that feature's
        ''' FeatureVector, with ID "LI_" plus the feature ID plus "_01", for example "LI_H12_01". No
        ''' existence check is made, so a second call adds another command with the same ID. The
        ''' parameter _CSVFeature hides the field of that name, while the Catch uses the instance
        ''' property.
        ''' </summary>
        Public Function Schreibe_GenericLineInFeature(ByRef Cmd As PCDLRN.Command, ByVal _CSVFeature As ProcessINSFile.ClsCSVFeature) As ClsCommandWrapper
            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_GenericLineInFeature")
            ' Preset so that the failure path, after the message box, returns Nothing.
            Schreibe_GenericLineInFeature = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim sLastFeatIDInAttachPP As String = _CSVFeature.IDInAttachPP

                Dim cmdGLILine As PCDLRN.Command

                'Nach dem letzten gemessenen Feature kommt der Messpunkt als Linie

                cmdGLILine = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)

                ' String.Format puts the feature ID between the fixed prefix and suffix.
                Dim sGLIID As String = String.Format("LI_{0}_01", _CSVFeature.ID)
                cmdGLILine.ID = sGLIID

                cmdGLILine.SetToggleString(3, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                cmdGLILine.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGLILine.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".TX", ENUM_FIELD_TYPES.FT_TX, 0)
                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".TY", ENUM_FIELD_TYPES.FT_TY, 0)
                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".TZ", ENUM_FIELD_TYPES.FT_TZ, 0)

                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".X", ENUM_FIELD_TYPES.FT_X, 0)
                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".Y", ENUM_FIELD_TYPES.FT_Y, 0)
                cmdGLILine.SetExpression(sLastFeatIDInAttachPP & ".Z", ENUM_FIELD_TYPES.FT_Z, 0)

                ' The vector components are handed to SetExpression as they are, both as normal
                ' and as direction, so the line runs along the feature's own vector.
                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.I, ENUM_FIELD_TYPES.FT_NX, 0)
                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.J, ENUM_FIELD_TYPES.FT_NY, 0)
                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.K, ENUM_FIELD_TYPES.FT_NZ, 0)

                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.I, ENUM_FIELD_TYPES.FT_I, 0)
                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.J, ENUM_FIELD_TYPES.FT_J, 0)
                cmdGLILine.SetExpression(_CSVFeature.FeatureVector.K, ENUM_FIELD_TYPES.FT_K, 0)

                cmdGLILine.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdGLILine)

                Cmd = cmdGLILine

                ' Wraps the new line with Nothing as the second constructor argument.
                Return New ClsCommandWrapper(Cmd, Nothing)

            Catch ex As Exception

                MessageBox.Show($"{ex.Message}{vbNewLine}{vbNewLine}{CSVFeature.CSVFeatureName}", strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Same construction as Schreibe_GenericLineInFeature, but with toggle 2 in the feature
        ''' field and an ID chosen by the caller. The feature's location and FeatureVector become
        ''' the point and normal. There is no existence check, and the parameter _CSVFeature again
        ''' hides the field.
        ''' </summary>
        Public Function Schreibe_GenericPlaneInFeature(ByRef Cmd As PCDLRN.Command, ByVal _CSVFeature As ProcessINSFile.ClsCSVFeature, ByVal _FeatureID As String) As ClsCommandWrapper
            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_GenericPlaneInFeature")
            Schreibe_GenericPlaneInFeature = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim sLastFeatIDInAttachPP As String = _CSVFeature.IDInAttachPP

                Dim cmdGPIPlane As PCDLRN.Command

                cmdGPIPlane = cmdsCurr.Add(OBTYPE.CO_FEATURE, True)

                cmdGPIPlane.ID = _FeatureID

                cmdGPIPlane.SetToggleString(2, ENUM_FIELD_TYPES.FT_FEATURE, 0)

                cmdGPIPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_COLOR, 0)
                cmdGPIPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".TX", ENUM_FIELD_TYPES.FT_TX, 0)
                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".TY", ENUM_FIELD_TYPES.FT_TY, 0)
                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".TZ", ENUM_FIELD_TYPES.FT_TZ, 0)

                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".X", ENUM_FIELD_TYPES.FT_X, 0)
                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".Y", ENUM_FIELD_TYPES.FT_Y, 0)
                cmdGPIPlane.SetExpression(sLastFeatIDInAttachPP & ".Z", ENUM_FIELD_TYPES.FT_Z, 0)

                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.I, ENUM_FIELD_TYPES.FT_NX, 0)
                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.J, ENUM_FIELD_TYPES.FT_NY, 0)
                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.K, ENUM_FIELD_TYPES.FT_NZ, 0)

                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.I, ENUM_FIELD_TYPES.FT_I, 0)
                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.J, ENUM_FIELD_TYPES.FT_J, 0)
                cmdGPIPlane.SetExpression(_CSVFeature.FeatureVector.K, ENUM_FIELD_TYPES.FT_K, 0)

                cmdGPIPlane.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdGPIPlane)

                Cmd = cmdGPIPlane

                Return New ClsCommandWrapper(Cmd, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function
        ''' <summary>
        ''' Constructs the point "MD_" plus the OPR name from the first two features in execution
        ''' order, and caches it in both cmdMidPoint and cmdPitch3MidPoint. Both input features must
        ''' exist in this program by their IDInAttachPP, or it throws. An existing point of that ID
        ''' is returned without caching.
        ''' </summary>
        Public Function Schreibe_Pitch3MidPointFeature(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                ''HOT FIX
                Dim sFeat1 As String = OPR.FeatureInExecutionOrder(0).IDInAttachPP
                Dim sFeat2 As String = OPR.FeatureInExecutionOrder(1).IDInAttachPP


                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception("Schreibe_MidPointFeature() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Dim sMidPointID As String = "MD_" & OPR.Name

                Dim cmdExisting As PCDLRN.Command = cmdsCurr.Item(sMidPointID)

                If cmdExisting IsNot Nothing Then

                    Return cmdExisting

                Else

                    cmdMidPoint = cmdsCurr.Add(OBTYPE.CO_CONSTRUCT, True)

                    ' Parameter slots are 1-based: the first feature goes into slot 1 and the
                    ' second into slot 2.
                    cmdMidPoint.SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    cmdMidPoint.SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)

                    cmdMidPoint.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    cmdMidPoint.SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)

                    cmdMidPoint.ID = sMidPointID

                    cmdMidPoint.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdMidPoint)

                    Cmd = cmdMidPoint

                    Schreibe_Pitch3MidPointFeature = cmdMidPoint

                    cmdPitch3MidPoint = cmdMidPoint

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Pitch3MidPointFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Constructs a point with the OPR name as its ID from the first two features in execution
        ''' order. If either ID is not found directly, both names are resolved again through
        ''' GiveMe.TheFeatureNameFromPartProgram, and a second miss throws. When the two features
        ''' are on different arms, a trace field command is added in front of the construction.
        ''' </summary>
        Public Function Schreibe_MidPointFeature(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim AddTraceField As Boolean = False

                Dim sFeat1 As String = OPR.FeatureInExecutionOrder(0).IDInAttachPP
                Dim sFeat2 As String = OPR.FeatureInExecutionOrder(1).IDInAttachPP


                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then

                    sFeat1 = ProcessINSFile.GiveMe.TheFeatureNameFromPartProgram(OPR.FeatureInExecutionOrder(0), cmdsCurr)
                    sFeat2 = ProcessINSFile.GiveMe.TheFeatureNameFromPartProgram(OPR.FeatureInExecutionOrder(1), cmdsCurr)

                    cmdFeat1 = cmdsCurr.Item(sFeat1)
                    cmdFeat2 = cmdsCurr.Item(sFeat2)

                    If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then

                        Throw New Exception("Schreibe_MidPointFeature()" & vbNewLine & vbNewLine & "Feat1 Is Nothing OrElse Feat2 Is Nothing")
                    End If
                End If

                Dim sMidPointID As String = OPR.Name

                ' Assigns the cache from the lookup, so an existing point is both cached and
                ' returned.
                cmdMidPoint = cmdsCurr.Item(sMidPointID)

                If cmdMidPoint IsNot Nothing Then

                    Return cmdMidPoint

                Else

                    ' Any exception while reading the arm properties is swallowed, so the
                    ' construction is still written, only without the trace field.
                    Try
                        ' Example: feature 1 on the master arm and feature 2 on the slave arm, or
                        ' the reverse, sets the flag. Two features on the same arm do not.
                        If cmdFeat1.MasterArm AndAlso cmdFeat2.SlaveArm Then
                            AddTraceField = True
                        ElseIf cmdFeat1.SlaveArm AndAlso cmdFeat2.MasterArm Then
                            AddTraceField = True
                        End If

                        If AddTraceField Then
                            Cmd = cmdsCurr.Add(OBTYPE.CO_TRACEFIELD, True)
                        End If
                    Catch ex As Exception

                    End Try

                    ' Params are set before the ID, and the display is refreshed last.
                    cmdMidPoint = cmdsCurr.Add(OBTYPE.CO_CONSTRUCT, True)


                    cmdMidPoint.SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    cmdMidPoint.SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)
                    cmdMidPoint.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)

                    cmdMidPoint.SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)


                    cmdMidPoint.ID = sMidPointID

                    cmdMidPoint.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdMidPoint)
                    Cmd = cmdMidPoint


                    Return cmdMidPoint


                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_MidPointFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds a projected-feature command with sFeat1 in slot 1 and sFeat2 in slot 2 under the
        ''' caller's ID, or returns the command already holding that ID. Both input features must
        ''' exist. The mixed-arm trace field rule of Schreibe_MidPointFeature applies here too.
        ''' </summary>
        Public Function Schreibe_ProjezierterPunkt(ByRef Cmd As PCDLRN.Command, ByVal sProjPointID As String, ByVal sFeat1 As String, ByVal sFeat2 As String) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim AddTraceField As Boolean = False
                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception("Schreibe_ProjezierterPunkt() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                cmdProjPoint = cmdsCurr.Item(sProjPointID)

                If cmdProjPoint IsNot Nothing Then

                    Return cmdProjPoint

                Else
                    Try
                        If cmdFeat1.MasterArm AndAlso cmdFeat2.SlaveArm Then
                            AddTraceField = True
                        ElseIf cmdFeat1.SlaveArm AndAlso cmdFeat2.MasterArm Then
                            AddTraceField = True
                        End If

                        If AddTraceField Then
                            Cmd = cmdsCurr.Add(OBTYPE.CO_TRACEFIELD, True)
                        End If
                    Catch ex As Exception

                    End Try

                    cmdProjPoint = cmdsCurr.Add(OBTYPE.CO_FEAT_PROJECTED, True)
                    With cmdProjPoint

                        .SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                        .SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)
                        .SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                        .SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                        .ID = sProjPointID
                        .ReDraw()

                    End With

                    ' Evaluate is called after all fields are set, so the point is computed right
                    ' away and not only when the program runs.
                    cmdProjPoint.FeatureCommand.Evaluate()

                    cmdsCurr.InsertionPointAfter(cmdProjPoint)
                    Cmd = cmdProjPoint


                    Return cmdProjPoint

                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_ProjezierterPunkt()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds a plane-in-center construction from the single feature sFeat1 under the caller's
        ''' ID, with no existence check, and returns it wrapped.
        ''' </summary>
        Public Function Schreibe_EbeneImSchwerpunkt(ByRef Cmd As PCDLRN.Command, ByVal sCreatedFeatureID As String, _
                             ByVal sFeat1 As String) As ClsCommandWrapper

            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_EbeneImSchwerpunkt")

            Schreibe_EbeneImSchwerpunkt = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdMidPl As PCDLRN.Command = cmdsCurr.Add(OBTYPE.CO_PLANE_IN_CENTER, True)

                With cmdMidPl

                    .SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                    .ID = sCreatedFeatureID

                    ' The ID is assigned before Evaluate, and the display is redrawn afterwards.
                    .FeatureCommand.Evaluate()
                    .ReDraw()

                End With

                cmdsCurr.InsertionPointAfter(cmdMidPl)

                Cmd = cmdMidPl

                Return New ClsCommandWrapper(cmdMidPl, Nothing)

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds an internal construction from two existing features, with the ID taken from
        ''' sProjPointID, evaluates it and returns it wrapped. Nothing is returned if either feature
        ''' is missing.
        ''' </summary>
        Public Function Schreibe_SchnittPunkt(ByRef Cmd As PCDLRN.Command, ByVal sProjPointID As String, ByVal sFeat1 As String, ByVal sFeat2 As String) As ClsCommandWrapper

            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_SchnittPunkt")
            Schreibe_SchnittPunkt = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception("Schreibe_ProjezierterPunkt() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Dim cmdPktSchnitt As PCDLRN.Command = cmdsCurr.Add(OBTYPE.CO_INTERNAL, True)

                With cmdPktSchnitt

                    .SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    .SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                    .ID = sProjPointID

                    .ReDraw()

                    cmdPktSchnitt.FeatureCommand.Evaluate()

                End With

                cmdsCurr.InsertionPointAfter(cmdPktSchnitt)

                Cmd = cmdPktSchnitt

                Return New ClsCommandWrapper(cmdPktSchnitt, Nothing)


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds an intersect-line construction from two existing features under the given ID,
        ''' evaluates it before redrawing, and returns it wrapped.
        ''' </summary>
        Public Function Schreibe_SchnittGerade(ByRef Cmd As PCDLRN.Command, ByVal sProjPointID As String, ByVal sFeat1 As String, ByVal sFeat2 As String) As ClsCommandWrapper

            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_SchnittGerade")
            Schreibe_SchnittGerade = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception($"{strMethod}{System.Environment.NewLine}{System.Environment.NewLine}cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Dim cmdSchnittGerade As PCDLRN.Command = cmdsCurr.Add(OBTYPE.CO_INTERSECT_LINE, True)

                With cmdSchnittGerade

                    .SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    .SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)

                    .ID = sProjPointID

                    cmdSchnittGerade.FeatureCommand.Evaluate()
                    .ReDraw()

                End With

                cmdsCurr.InsertionPointAfter(cmdSchnittGerade)

                Cmd = cmdSchnittGerade

                Return New ClsCommandWrapper(cmdSchnittGerade, Nothing)


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Adds a plane-normal construction with sFeat1 in slot 1 and sFeat2 in slot 2 under the
        ''' caller's ID, evaluates it and returns it wrapped. Both features must already exist.
        ''' </summary>
        Public Function Schreibe_EbeneParallelZu(ByRef Cmd As PCDLRN.Command, ByVal sCreatedFeatureID As String, _
                           ByVal sFeat1 As String, ByVal sFeat2 As String) As ClsCommandWrapper

            Dim strMethod As String = String.Format("{0} - {1}", ConstClassName, "Schreibe_EbeneParallelZu")
            Schreibe_EbeneParallelZu = Nothing
            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception($"{strMethod}{System.Environment.NewLine}{System.Environment.NewLine}cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Dim cmdEbeneNormaleRichtg As PCDLRN.Command = cmdsCurr.Add(OBTYPE.CO_PNORMAL, True)

                With cmdEbeneNormaleRichtg

                    .SetExpression(sFeat1, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    .SetExpression(sFeat2, ENUM_FIELD_TYPES.FT_PARAM, 2)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    .SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                    .ID = sCreatedFeatureID
                    .FeatureCommand.Evaluate()
                    .ReDraw()

                End With

                cmdsCurr.InsertionPointAfter(cmdEbeneNormaleRichtg)

                Cmd = cmdEbeneNormaleRichtg

                Return New ClsCommandWrapper(cmdEbeneNormaleRichtg, Nothing)


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, strMethod, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Writes four assignments in order: DT_ (nominal vector difference), a nominal length, D_
        ''' (measured vector difference) and a measured length. Each is inserted behind the one
        ''' before it, and the last is returned. There is no existence check, so repeated calls add
        ''' duplicate assignments. The mixed-arm trace field rule applies before the first
        ''' assignment.
        ''' </summary>
        Public Function Schreibe_DeltaAssignments(ByRef Cmd As PCDLRN.Command, ByVal sFeatureID As String, _
                                ByVal sFeat1 As String, ByVal sFeat2 As String) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent
                Dim AddTraceField As Boolean = False


                Dim cmdFeat1 As PCDLRN.Command = cmdsCurr.Item(sFeat1)
                Dim cmdFeat2 As PCDLRN.Command = cmdsCurr.Item(sFeat2)

                If cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing Then
                    Throw New Exception("Schreibe_ProjezierterPunkt() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Try
                    If cmdFeat1.MasterArm AndAlso cmdFeat2.SlaveArm Then
                        AddTraceField = True
                    ElseIf cmdFeat1.SlaveArm AndAlso cmdFeat2.MasterArm Then
                        AddTraceField = True
                    End If

                    If AddTraceField Then
                        Cmd = cmdsCurr.Add(OBTYPE.CO_TRACEFIELD, True)
                    End If
                Catch ex As Exception

                End Try

                Dim sLeft, sRight As String

                '###################################################

                ' DT, DD
                sRight = sFeat1 & ".TXYZ" & "-" & sFeat2 & ".TXYZ"
                sLeft = "DT_" & sFeatureID
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Dim cmdDTAssign As PCDLRN.Command = Cmd
                ' The left and right sides are set through the flow-control interface instead of
                ' through field text.
                cmdDTAssign.FlowControlCommand.SetLeftSideOfAssignment(sLeft)
                cmdDTAssign.FlowControlCommand.SetRightSideOfAssignment(sRight)
                cmdsCurr.InsertionPointAfter(Cmd)

                ' Abfrage ob VWG oder Ford => DD oder DL zuweisen

                Select Case OPR.CSVFeature.MST.StrategyName

                    ' The strategy name changes only the variable name, to DTL_ for the one name
                    ' matched here and DTD_ for all others. The expression stays the same.
                    Case "VWG_VB"
                        sLeft = "DTL_" & sFeatureID
                    Case Else
                        sLeft = "DTD_" & sFeatureID

                End Select

                ' Example: if DT_A1 evaluates to (3,4,12), then SQRT(9+16+144) gives 13. This must
                ' come after the DT_ assignment because it reads that vector's components.
                sRight = "SQRT(DT_" & sFeatureID & ".TX^2+DT_" & sFeatureID & ".TY^2+DT_" & sFeatureID & ".TZ^2)"
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Dim cmdDDAssign As PCDLRN.Command = Cmd
                cmdDDAssign.FlowControlCommand.SetLeftSideOfAssignment(sLeft)
                cmdDDAssign.FlowControlCommand.SetRightSideOfAssignment(sRight)
                cmdsCurr.InsertionPointAfter(Cmd)

                ' D
                sRight = sFeat1 & ".XYZ" & "-" & sFeat2 & ".XYZ"
                sLeft = "D_" & sFeatureID
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Dim cmdDAssign As PCDLRN.Command = Cmd
                cmdDAssign.FlowControlCommand.SetLeftSideOfAssignment(sLeft)
                cmdDAssign.FlowControlCommand.SetRightSideOfAssignment(sRight)
                cmdsCurr.InsertionPointAfter(Cmd)

                ' Abfrage ob VWG oder Ford => DD oder DL zuweisen
                Select Case OPR.CSVFeature.MST.StrategyName

                    ' Same switch for the measured length: DL_ for the matched strategy name, DD_
                    ' otherwise.
                    Case "VWG_VB"
                        sLeft = "DL_" & sFeatureID
                    Case Else
                        sLeft = "DD_" & sFeatureID

                End Select

                ' Reads the components of the D_ vector assigned just above, so this assignment
                ' must stay after it.
                sRight = "SQRT(D_" & sFeatureID & ".X^2+D_" & sFeatureID & ".Y^2+D_" & sFeatureID & ".Z^2)"
                Cmd = cmdsCurr.Add(OBTYPE.CO_ASSIGN, True)
                Dim cmdDLAssign As PCDLRN.Command = Cmd
                cmdDLAssign.FlowControlCommand.SetLeftSideOfAssignment(sLeft)
                cmdDLAssign.FlowControlCommand.SetRightSideOfAssignment(sRight)
                cmdsCurr.InsertionPointAfter(Cmd)

                Return Cmd

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_DeltaAssignments()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Collects the IDInAttachPP of every feature in execution order, throwing if any of them
        ''' is missing from this program. Only after that check is the set with the OPR name as its
        ''' ID looked up or created. An empty feature list creates a set with no parameters.
        ''' </summary>
        Public Function Schreibe_FeatureSet(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim sFeatureIDList As New List(Of String)
                Dim strCurrID As String

                For Each Feature In OPR.FeatureInExecutionOrder

                    strCurrID = Feature.IDInAttachPP

                    Dim cmdFeature As PCDLRN.Command = cmdsCurr.Item(strCurrID)
                    If cmdFeature Is Nothing Then
                        Throw New Exception("cmdFeature Is Nothing" & vbNewLine & vbNewLine & strCurrID)
                    End If

                    sFeatureIDList.Add(strCurrID)

                Next

                Dim sSetID As String = OPR.Name

                Dim cmdsFeatSet As PCDLRN.Command = cmdsCurr.Item(sSetID)

                If cmdsFeatSet IsNot Nothing Then
                    Return cmdsFeatSet
                End If

                cmdsFeatSet = cmdsCurr.Add(OBTYPE.CO_SET, True)

                For Each IDFeature In sFeatureIDList
                    ' IndexOf returns the first match, so a repeated ID is written into the same
                    ' slot again. For the list A, B, A, slot 1 is written twice and slot 3 stays
                    ' unset.
                    Dim index As Integer = sFeatureIDList.IndexOf(IDFeature)
                    cmdsFeatSet.SetExpression(IDFeature, ENUM_FIELD_TYPES.FT_PARAM, (index + 1))
                Next


                cmdsFeatSet.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                cmdsFeatSet.SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                cmdsFeatSet.SetToggleString(1, ENUM_FIELD_TYPES.FT_HRI_PROJECTALONG, 0)
                cmdsFeatSet.SetToggleString(1, ENUM_FIELD_TYPES.FT_TBD_TOGGLE, 0)

                cmdsFeatSet.ID = sSetID

                cmdsFeatSet.ReDraw()

                cmdsCurr.InsertionPointAfter(cmdsFeatSet)

                Cmd = cmdsFeatSet

                Return cmdsFeatSet

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_FeatureSet()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function


        ''' <summary>
        ''' Constructs the plane "PL_" plus the OPR name from the first three features in execution
        ''' order, which must all exist. A new plane is cached in cmdConstPlanePitch4. With fewer
        ''' than three features, the index access throws.
        ''' </summary>
        Public Function Schreibe_Pitch4ConstPlaneFeature(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim sFeatureID0 As String = OPR.FeatureInExecutionOrder(0).IDInAttachPP
                Dim sFeatureID1 As String = OPR.FeatureInExecutionOrder(1).IDInAttachPP
                Dim sFeatureID2 As String = OPR.FeatureInExecutionOrder(2).IDInAttachPP


                Dim cmdFeature0 As PCDLRN.Command = cmdsCurr.Item(sFeatureID0)
                Dim cmdFeature1 As PCDLRN.Command = cmdsCurr.Item(sFeatureID1)
                Dim cmdFeature2 As PCDLRN.Command = cmdsCurr.Item(sFeatureID2)

                If cmdFeature0 Is Nothing OrElse cmdFeature1 Is Nothing OrElse cmdFeature2 Is Nothing Then
                    Throw New Exception("Schreibe_ConstPlaneFeature() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing OrElse cmdFeat3 Is Nothing")
                End If

                Dim sPlaneID As String = "PL_" & OPR.Name

                Dim cmdExistingPlane As PCDLRN.Command = cmdsCurr.Item(sPlaneID)

                If cmdExistingPlane IsNot Nothing Then

                    Return cmdExistingPlane

                Else

                    cmdExistingPlane = cmdsCurr.Add(OBTYPE.CO_CONSTRUCT_PLANE, True)

                    ' The three features fill parameter slots 1 to 3 in execution order.
                    cmdExistingPlane.SetExpression(sFeatureID0, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    cmdExistingPlane.SetExpression(sFeatureID1, ENUM_FIELD_TYPES.FT_PARAM, 2)
                    cmdExistingPlane.SetExpression(sFeatureID2, ENUM_FIELD_TYPES.FT_PARAM, 3)

                    cmdExistingPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0)
                    cmdExistingPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                    cmdExistingPlane.SetToggleString(2, ENUM_FIELD_TYPES.FT_HRI_CONSTRUCTPLANE_PROJECTALONG, 0)
                    cmdExistingPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_HRI_PROJECTALONG, 0)
                    cmdExistingPlane.SetToggleString(1, ENUM_FIELD_TYPES.FT_TBD_TOGGLE, 0)

                    cmdExistingPlane.ID = sPlaneID

                    cmdExistingPlane.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdExistingPlane)

                    Cmd = cmdExistingPlane

                    Schreibe_Pitch4ConstPlaneFeature = cmdExistingPlane

                    cmdConstPlanePitch4 = cmdExistingPlane

                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Pitch4ConstPlaneFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function

        ''' <summary>
        ''' Constructs the line "LN_" plus the OPR name from the first two features in execution
        ''' order. Only a newly created line is cached in cmdPitch3Line3D, which
        ''' Schreibe_Pitch3_GenericPlaneFeature requires. An existing line is returned but not
        ''' cached.
        ''' </summary>
        Public Function Schreibe_Pitch3ConstLineFeature(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim sFeatureID0 As String = OPR.FeatureInExecutionOrder(0).IDInAttachPP
                Dim sFeatureID1 As String = OPR.FeatureInExecutionOrder(1).IDInAttachPP

                Dim cmdFeature0 As PCDLRN.Command = cmdsCurr.Item(sFeatureID0)
                Dim cmdFeature1 As PCDLRN.Command = cmdsCurr.Item(sFeatureID1)

                If cmdFeature0 Is Nothing OrElse cmdFeature1 Is Nothing Then
                    Throw New Exception("Schreibe_Pitch3ConstLineFeature() - cmdFeat1 Is Nothing OrElse cmdFeat2 Is Nothing")
                End If

                Dim sLineID As String = "LN_" & OPR.Name

                Dim cmdExistingLine As PCDLRN.Command = cmdsCurr.Item(sLineID)

                If cmdExistingLine IsNot Nothing Then

                    Return cmdExistingLine

                Else

                    cmdExistingLine = cmdsCurr.Add(OBTYPE.CO_CONSTRUCT_LINE, True)

                    cmdExistingLine.SetExpression(sFeatureID0, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    cmdExistingLine.SetExpression(sFeatureID1, ENUM_FIELD_TYPES.FT_PARAM, 2)

                    cmdExistingLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_VALID, 0) 'Gültig
                    cmdExistingLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_HRI_INTERSECT_TYPE, 0) 'Normal 1-3D Aufgabe
                    cmdExistingLine.SetToggleString(2, ENUM_FIELD_TYPES.FT_VECTREQ_TOGGLE_OTHER, 0) 'in Richtung der dritten Aufgabe
                    cmdExistingLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_SEAMTYPE_TOGGLE, 0)
                    cmdExistingLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_HRI_PROJECTALONG, 0) 'Single Direction
                    cmdExistingLine.SetToggleString(1, ENUM_FIELD_TYPES.FT_TBD_TOGGLE, 0) 'Linie

                    cmdExistingLine.ID = sLineID

                    cmdExistingLine.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdExistingLine)

                    Cmd = cmdExistingLine

                    Schreibe_Pitch3ConstLineFeature = cmdExistingLine

                    cmdPitch3Line3D = cmdExistingLine

                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_Pitch3ConstLineFeature()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function


        ''' <summary>
        ''' Adds the intersection of a Pitch4 line with a plane, named "P" plus the entry's axis
        ''' letter plus "_" plus the OPR name, for example "PZ_OPR7". It is evaluated immediately
        ''' and recorded in Pitch4PointPierceLinePlaneCollection under the same letter. An existing
        ''' point of that ID is returned without being recorded.
        ''' </summary>
        Public Function Schreibe_ConstPointPierceLinePlane(ByRef Cmd As PCDLRN.Command, ByVal sPlaneID As String, _
                                                           ByVal curPitch4Line As ClsWritePCDCommandsFromOPR.Pitch4Command) As PCDLRN.Command

            Try

                Dim cmdsCurr As PCDLRN.Commands = Cmd.Parent

                Dim sPointPierceID As String = "P" & curPitch4Line.AxisLetter & "_" & OPR.Name

                Dim cmdExistingLine As PCDLRN.Command = cmdsCurr.Item(sPointPierceID)

                If cmdExistingLine IsNot Nothing Then

                    Return cmdExistingLine

                Else

                    cmdExistingLine = cmdsCurr.Add(OBTYPE.CO_INTERSECT_PLANE_LINE, True)

                    cmdExistingLine.ID = sPointPierceID

                    ' The line goes into slot 1 and the plane into slot 2, both as ID text. The
                    ' line is the command stored in the given Pitch4Command.
                    cmdExistingLine.PutText(curPitch4Line.cmdGenericFeature.ID, ENUM_FIELD_TYPES.FT_PARAM, 1)
                    cmdExistingLine.PutText(sPlaneID, ENUM_FIELD_TYPES.FT_PARAM, 2)

                    cmdExistingLine.FeatureCommand.Evaluate()

                    cmdExistingLine.ReDraw()

                    cmdsCurr.InsertionPointAfter(cmdExistingLine)

                    Cmd = cmdExistingLine

                    Schreibe_ConstPointPierceLinePlane = cmdExistingLine

                    Pitch4PointPierceLinePlaneCollection.Add(New Pitch4Command(cmdExistingLine, curPitch4Line.AxisLetter))

                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, "ClsWritePCDCommandsFromOPR - Schreibe_ConstPointPierceLinePlane()", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

        End Function
#End Region

        ''' <summary>
        ''' Backing store for cmdConstPlanePitch4, which Schreibe_Pitch4ConstPlaneFeature fills when
        ''' it creates a plane.
        ''' </summary>
        Protected Property _cmdConstPlanePitch4 As Command = Nothing
        Public Property cmdConstPlanePitch4 As Command
            Get
                Return _cmdConstPlanePitch4
            End Get
            Set(value As Command)
                _cmdConstPlanePitch4 = value
            End Set
        End Property

    End Class


End Namespace
