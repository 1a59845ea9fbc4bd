' Copies stored default settings from the m_Def… objects onto the PCDLRN feature command held in
' the shared cmd field, with one method per auto feature kind, and inserts group start and end
' commands into the shared cmds list. Each fill method reads cmd.FeatureCommand into a local, sets
' toggle fields through SetToggleString or PutText on cmd and numeric values on the feature
' command, then usually redraws. Callers must point cmd at the right feature before calling a fill
' method. CreateGroupCommand reassigns cmd itself, so after it returns cmd refers to the new group
' end command. Every method reports exceptions through GenericExeptionMessage instead of
' rethrowing them.
Imports System.Windows
Imports Common.BasisKlassen.DimensioningUtilities
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.ProcessIPDFile

Namespace WriteFeaturesToPP

    Partial Public Class ClsWriteFeaturesToPP

#Region "Variablen"

#End Region

        ''' <summary>
        ''' Fills a round slot feature in two passes, with a ReDraw between them. The first pass
        ''' sets display, coordinate, read-position and found-hole toggles plus the hit counts. The
        ''' second pass sets the error, move, thickness, pin, angle, spacer, depth and void
        ''' settings. Because everything runs inside one Try, a failing value stops the method
        ''' partway and leaves the fields already written in place.
        ''' </summary>
        Public Sub Auto_RoundslotMitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoRoundSlot.Display_Hits, PCDLRN.ENUM_FIELD_TYPES.DISPLAY_HITS)
                    .SetToggleString(m_DefAutoRoundSlot.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoRoundSlot.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoRoundSlot.ReadPos_Type, PCDLRN.ENUM_FIELD_TYPES.READ_POSITION)
                    .SetToggleString(m_DefAutoRoundSlot.FoundHole_Type, PCDLRN.ENUM_FIELD_TYPES.FOUND_HOLE)
                    ' CInt rounds a fractional value to the nearest integer, with ties going to
                    ' the even number (2.5 becomes 2, 3.5 becomes 4). A value that cannot be
                    ' converted throws, and the Catch reports it.
                    featCmd.NumHits = CInt(m_DefAutoRoundSlot.N_Hits)
                    featCmd.InitHits = CInt(m_DefAutoRoundSlot.Init_Hits)
                    featCmd.PermHits = CInt(m_DefAutoRoundSlot.Perm_Hits)
                    .ReDraw()
                    .SetToggleString(m_DefAutoRoundSlot.Auto_Onerror_Type, PCDLRN.ENUM_FIELD_TYPES.AUTO_IF_FAIL_STR)
                    .SetToggleString(m_DefAutoRoundSlot.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    featCmd.AutoMoveDistance = m_DefAutoRoundSlot.F_AutoMove
                    .SetToggleString(m_DefAutoRoundSlot.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoRoundSlot.F_Thickness
                    ' The pin toggle string is read from m_DefAutoCircle, not m_DefAutoRoundSlot,
                    ' so changing the circle default also changes round slots.
                    .SetToggleString(m_DefAutoCircle.UsePin_Type, PCDLRN.ENUM_FIELD_TYPES.USE_PIN_STR)
                    ' UsePin is forced to False after the toggle is applied, so the feature
                    ' command ends without a pin whatever the default toggle says.
                    .FeatureCommand.UsePin = False
                    ' The measure angle is written as text with PutText rather than through a
                    ' toggle or a numeric property.
                    .PutText(m_DefAutoRoundSlot.Meas_Angle, PCDLRN.ENUM_FIELD_TYPES.MEAS_ANGLE)
                    featCmd.Spacer = m_DefAutoRoundSlot.F_Spacer
                    featCmd.Depth = m_DefAutoRoundSlot.F_Depth
                    .SetToggleString(m_DefAutoRoundSlot.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                    .ReDraw()
                End With
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "Auto_RoundslotMitIPDDefaultsFüllen")
            End Try

        End Sub

        ''' <summary>
        ''' Fills a circle feature. Unlike the round slot, it also sets the circle/slot type and
        ''' best-fit math toggles. It sets the move distance before the hit counts and redraws only
        ''' once, at the end.
        ''' </summary>
        Public Sub Auto_CircleMitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoCircle.Display_Hits, PCDLRN.ENUM_FIELD_TYPES.DISPLAY_HITS)
                    .SetToggleString(m_DefAutoCircle.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoCircle.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoCircle.FoundHole_Type, PCDLRN.ENUM_FIELD_TYPES.FOUND_HOLE)
                    .SetToggleString(m_DefAutoCircle.Circ_Type, PCDLRN.ENUM_FIELD_TYPES.CIRC_SLOT)
                    .SetToggleString(m_DefAutoCircle.BF_Math_Type, PCDLRN.ENUM_FIELD_TYPES.LEAST_SQ_BF)
                    .SetToggleString(m_DefAutoCircle.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    .SetToggleString(m_DefAutoCircle.ReadPos_Type, PCDLRN.ENUM_FIELD_TYPES.READ_POSITION)
                    featCmd.AutoMoveDistance = m_DefAutoCircle.F_AutoMove
                    .SetToggleString(m_DefAutoCircle.UsePin_Type, PCDLRN.ENUM_FIELD_TYPES.USE_PIN_STR)
                    ' As with the round slot, UsePin ends up False regardless of the UsePin_Type
                    ' toggle just applied.
                    .FeatureCommand.UsePin = False
                    featCmd.NumHits = CInt(m_DefAutoCircle.N_Hits)
                    featCmd.InitHits = CInt(m_DefAutoCircle.Init_Hits)
                    featCmd.PermHits = CInt(m_DefAutoCircle.Perm_Hits)

                    .SetToggleString(m_DefAutoCircle.Auto_Onerror_Type, PCDLRN.ENUM_FIELD_TYPES.AUTO_IF_FAIL_STR)
                    .SetToggleString(m_DefAutoCircle.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoCircle.F_Thickness
                    featCmd.Spacer = m_DefAutoCircle.F_Spacer
                    featCmd.Depth = m_DefAutoCircle.F_Depth
                    .SetToggleString(m_DefAutoCircle.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                    .ReDraw()
                End With
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "Auto_CircleMitIPDDefaultsFüllen")
            End Try

        End Sub

        ''' <summary>
        ''' Fills a polygon feature with the same toggles as the circle. It sets no initial hit
        ''' count and no pin setting, so those fields keep whatever the command already had.
        ''' </summary>
        Public Sub Auto_PolygonMitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoPolygon.Display_Hits, PCDLRN.ENUM_FIELD_TYPES.DISPLAY_HITS)
                    .SetToggleString(m_DefAutoPolygon.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoPolygon.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoPolygon.FoundHole_Type, PCDLRN.ENUM_FIELD_TYPES.FOUND_HOLE)
                    .SetToggleString(m_DefAutoPolygon.Circ_Type, PCDLRN.ENUM_FIELD_TYPES.CIRC_SLOT)
                    .SetToggleString(m_DefAutoPolygon.BF_Math_Type, PCDLRN.ENUM_FIELD_TYPES.LEAST_SQ_BF)
                    .SetToggleString(m_DefAutoPolygon.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    .SetToggleString(m_DefAutoPolygon.ReadPos_Type, PCDLRN.ENUM_FIELD_TYPES.READ_POSITION)
                    featCmd.AutoMoveDistance = m_DefAutoPolygon.F_AutoMove

                    featCmd.NumHits = CInt(m_DefAutoPolygon.N_Hits)
                    featCmd.PermHits = CInt(m_DefAutoPolygon.Perm_Hits)

                    .SetToggleString(m_DefAutoPolygon.Auto_Onerror_Type, PCDLRN.ENUM_FIELD_TYPES.AUTO_IF_FAIL_STR)
                    .SetToggleString(m_DefAutoPolygon.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoPolygon.F_Thickness
                    featCmd.Spacer = m_DefAutoPolygon.F_Spacer
                    featCmd.Depth = m_DefAutoPolygon.F_Depth
                    .SetToggleString(m_DefAutoPolygon.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                    .ReDraw()
                End With
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "Auto_CircleMitIPDDefaultsFüllen")
            End Try

        End Sub
        ''' <summary>
        ''' Fills a sphere feature. The hits per row come from N_Rows, and two start/end angle pairs
        ''' are set, one pair for each angular direction of the feature. Like the round slot, it
        ''' redraws after the hit counts and again at the end.
        ''' </summary>
        Public Sub Auto_SphereMitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoSphere.Display_Hits, PCDLRN.ENUM_FIELD_TYPES.DISPLAY_HITS)
                    .SetToggleString(m_DefAutoSphere.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoSphere.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoSphere.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    featCmd.AutoMoveDistance = m_DefAutoSphere.F_AutoMove
                    featCmd.NumHits = CInt(m_DefAutoSphere.N_Hits)
                    ' The per-row count is converted with CInt just like NumHits, so the same
                    ' rounding and conversion failure rules apply.
                    featCmd.NumHitsPerRow = CInt(m_DefAutoSphere.N_Rows)
                    featCmd.InitHits = CInt(m_DefAutoSphere.Init_Hits)
                    featCmd.PermHits = CInt(m_DefAutoSphere.Perm_Hits)
                    .ReDraw()
                    .SetToggleString(m_DefAutoSphere.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoSphere.F_Thickness
                    featCmd.Spacer = m_DefAutoSphere.F_Spacer
                    featCmd.StartAngle = m_DefAutoSphere.Start_Ang
                    featCmd.EndAngle = m_DefAutoSphere.End_Ang
                    featCmd.StartAngle2 = m_DefAutoSphere.Start_Ang2
                    featCmd.EndAngle2 = m_DefAutoSphere.End_Ang2
                    .SetToggleString(m_DefAutoSphere.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                    .ReDraw()
                End With
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "Auto_SphereMitIPDDefaultsFüllen")
            End Try

        End Sub

        ''' <summary>
        ''' Fills a surface point feature. It sets a snap toggle and the initial and permanent hit
        ''' counts but no total hit count. No ReDraw is called here, so any refresh of the command's
        ''' display is left to the caller.
        ''' </summary>
        Public Sub Auto_Surface_FeatureMitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoSurfacePoint.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoSurfacePoint.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoSurfacePoint.Snap_Type, PCDLRN.ENUM_FIELD_TYPES.SNAP_TYPE)
                    featCmd.InitHits = CInt(m_DefAutoSurfacePoint.Init_Hits)
                    featCmd.PermHits = CInt(m_DefAutoSurfacePoint.Perm_Hits)
                    featCmd.AutoMoveDistance = m_DefAutoSurfacePoint.F_AutoMove
                    .SetToggleString(m_DefAutoSurfacePoint.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    .SetToggleString(m_DefAutoSurfacePoint.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoSurfacePoint.F_Thickness
                    featCmd.Spacer = m_DefAutoSurfacePoint.F_Spacer
                    .SetToggleString(m_DefAutoSurfacePoint.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                End With
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "Auto_Surface_FeatureMitIPDDefaultsFüllen")
            End Try

        End Sub

        ''' <summary>
        ''' Fills an edge feature. Besides the ordinary thickness, it sets a separate edge thickness
        ''' with its own type toggle, plus measure order, indent and depth. It sets only the
        ''' permanent hit count.
        ''' </summary>
        Public Sub Auto_Edge_Feature_MitIPDDefaultsFüllen()
            Try
                With cmd
                    Dim featCmd As PCDLRN.FeatCmd = cmd.FeatureCommand
                    .SetToggleString(m_DefAutoEdge.Show_Details, PCDLRN.ENUM_FIELD_TYPES.SHOW_DETAILS)
                    .SetToggleString(m_DefAutoEdge.Coord_Type, PCDLRN.ENUM_FIELD_TYPES.COORD_TYPE)
                    .SetToggleString(m_DefAutoEdge.Move_Type, PCDLRN.ENUM_FIELD_TYPES.MOVE_TYPE)
                    featCmd.AutoMoveDistance = m_DefAutoEdge.F_AutoMove
                    featCmd.PermHits = CInt(m_DefAutoEdge.Perm_Hits)
                    .SetToggleString(m_DefAutoEdge.Auto_Onerror_Type, PCDLRN.ENUM_FIELD_TYPES.AUTO_IF_FAIL_STR)
                    .SetToggleString(m_DefAutoEdge.Measure_Order_Type, PCDLRN.ENUM_FIELD_TYPES.MEAS_ORDER_TYPE)
                    .SetToggleString(m_DefAutoEdge.Thickness_Type, PCDLRN.ENUM_FIELD_TYPES.THICKNESS_TYPE)
                    featCmd.Thickness = m_DefAutoEdge.F_Thickness
                    .SetToggleString(m_DefAutoEdge.EdgeThickness_type, PCDLRN.ENUM_FIELD_TYPES.EDGE_THICKNESS_TYPE_STR)
                    featCmd.EdgeThickness = m_DefAutoEdge.F_EdgeThickness
                    featCmd.Spacer = m_DefAutoEdge.F_Spacer
                    featCmd.Indent = m_DefAutoEdge.F_Indent
                    featCmd.Depth = m_DefAutoEdge.F_Depth
                    .SetToggleString(m_DefAutoEdge.Void_Detect, PCDLRN.ENUM_FIELD_TYPES.VOID_DETECT)
                    .ReDraw()
                End With
            Catch ex As Exception
                GenericExeptionMessage(ex, "Auto_SpherAuto_Edge_Feature_MitIPDDefaultsFüllen")
            End Try

        End Sub


#Region "Group Commands"

        ''' <summary>
        ''' Inserts a group start command directly after CurCmd and a group end command directly
        ''' after that start. The result is the order CurCmd, start, end, with both new commands
        ''' marked and redrawn. The ByRef outputs hand both commands back to the caller. The
        ''' function returns True only when both adds succeed. If the second add fails, the start
        ''' command stays in the list, Start_GroupCmd is already set, and the result is False.
        ''' </summary>
        Public Function CreateGroupCommand(ByVal CurCmd As PCDLRN.Command, ByVal sGroupID As String, ByRef Start_GroupCmd As PCDLRN.Command, ByRef End_GroupCmd As PCDLRN.Command) As Boolean
            CreateGroupCommand = False
            Try
                ' cmd is overwritten here and not restored, so any fill method called afterwards
                ' works on the last command created, not on CurCmd.
                cmd = CurCmd
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(PCDLRN.OBTYPE.PC_GROUP, True)
                cmd.ID = sGroupID
                cmd.Marked = True
                cmd.ReDraw()
                Start_GroupCmd = cmd

                ' The insertion point moves to the new start command so that the end command lands
                ' after it and not between CurCmd and the start.
                cmds.InsertionPointAfter(cmd)
                cmd = cmds.Add(PCDLRN.OBTYPE.PC_GROUPEND, True)
                cmd.Marked = True
                cmd.ReDraw()
                End_GroupCmd = cmd
                CreateGroupCommand = True
            Catch Ex As Exception
                GenericExeptionMessage(Ex, "CreateGroupCommands")
            End Try
        End Function
#End Region

#Region "Exeption and Debug Message"

        ''' <summary>
        ''' Shows the exception message, a blank line and the given method name in a warning box.
        ''' The box is titled with the application's product name and has a single OK button.
        ''' </summary>
        Public Sub GenericExeptionMessage(ByVal locEx As Exception, ByVal sSubOrFunctionName As String)
            Try
                MessageBox.Show(locEx.Message & vbNewLine & vbNewLine & sSubOrFunctionName, My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Catch ex As Exception
                ' If showing the first box itself throws, a second box reports that exception
                ' under this method's name; a failure here is not caught and propagates to the
                ' caller.
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "GenericExeptionMessage", My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

    End Class

End Namespace
