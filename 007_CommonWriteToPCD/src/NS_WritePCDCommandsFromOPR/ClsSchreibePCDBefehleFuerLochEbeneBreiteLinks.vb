' Writes measurement commands into a PCDLRN command list for one CSV feature: a plane built from
' its hits, a conditional search block around a manual read point and alignment, and a single
' point feature for one hit. Each method takes the current command ByRef, adds new commands to
' that command's parent list and hands back a command positioned so the caller can keep inserting
' after the written block. Geometry always goes through ToLocalCoordinates(cmd) before it is
' written, so nominals are expressed in the alignment active at that spot. Most methods that
' return an ID yield an empty string (IfBlockFürSuchlauf2 yields Nothing) when cmd is Nothing or
' any step throws, and the exception is only shown in a message box.
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung.ClsVWSurfaceHits
Imports Common.ProcessINSFile.VWLochmessung

Imports Common.ProcessINSFile.ProcessINSFile.oCSVSettings
Imports Common.Math
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports Common.WriteToPCD.WriteToPCD.Resources
Imports Common.PCDWrapper
Imports Common.WriteToPCD.NS_Calculate_PCDTransformation
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports Common.Math.WAI

Namespace NS_WritePCDCommandsFromOPR
    ''' <summary>
    ''' Schreibt die PCD-Commands für eine Ipp-ebene
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsWritePlane
    	''' <summary>
    	''' Source of geometry, hits, arm assignment, ID numbering and the dictionary where written
    	''' elements are registered.
    	''' </summary>
    	Property CSVFeature As ClsCSVFeature
    	''' <summary>
    	''' Captured from the command list when a plane is written, so it reflects the alignment at
    	''' the insertion point.
    	''' </summary>
    	Property CurrentAlignment As PCDLRN.AlignCmnd
    	Sub New(curCSVFeature As ClsCSVFeature)
    		Try
    			Me.CSVFeature = curCSVFeature
    		Catch ex As Exception
    			Dim temp As String = String.Format("{0} - {1}", NameOf(clsWritePlane), "Sub New()")
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    	End Sub
    	''' <summary>
    	''' Returns the ID of the new plane feature, or an empty string on Nothing or failure. On
    	''' success cmd ends on the command tracked by didnom, so the caller continues behind the
    	''' whole plane block.
    	''' </summary>
    	Function MessungIstEbene1(ByRef cmd As PCDLRN.Command) As [String]
    		Dim MesspunktID As [String] = [String].Empty
    		Try
    			If cmd Is Nothing Then
    				MesspunktID = [String].Empty
    				Exit Try
    			End If
    
    
    			Dim VectorLocal As Vektor3 = CSVFeature.GetPlaneVectorFlipDependent.ToLocalCoordinates(cmd)
    			' Feature center in local coordinates, written as the plane's nominal point.
    			Dim center As Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd)
    
    			Dim cmds As PCDLRN.Commands = cmd.Parent
    			' New commands must follow the given command, not wherever the cursor was left.
    			cmds.InsertionPointAfter(cmd)
    
    			'The current Alignment must be known by the 
    			Me.CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
    
    			' The flip-dependent hit set decides both the hit count and the normal vector used
    			' for the plane and for every hit.
    			Dim hits As ClsVWSurfaceHits = CSVFeature.Hitpattern.VWLochMessung.GetIstebene1HitsFlipDependent
    			VectorLocal = hits.Vektor.ToLocalCoordinates(cmd)
    			'Plane
    			cmd = cmds.Add(CType(207, PCDLRN.OBTYPE), True)
    			Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    
    			cmd.Marked = True 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    			' pid remembers the first added command so the cursor can return to it after the
    			' second command is in place.
    			Dim pid As New ClsUID(cmd)
    
    
    
    			' Adding this command right after pid and then jumping back behind pid makes all
    			' hits land between the two, giving the order pid, hits, didnom.
    			cmd = cmds.Add(CType(213, PCDLRN.OBTYPE), True)
    			cmds.InsertionPointAfter(cmd)
    			cmd.Marked = True
    			Dim didnom As New ClsUID(cmd)
    			cmd = pid.FindCommandAndPositionCursorBehindIt
    
    			' Lets later steps find this plane by the key "Istebene1".
    			CSVFeature.GemesseneElementeDictionary.Add("Istebene1", New ClsUID(cmd))
    			Dim fc As PCDLRN.FeatCmd = cmd.FeatureCommand
    			' The hit-set vector goes in with data type code 1 and the center with code 0,
    			' both in the current alignment.
    			fc.PutDataRelease(VectorLocal.ToPCDPointData, CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    			fc.PutDataRelease(center.ToPCDPointData, CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    			fc.ID = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)
    
    			' NumHits is set before the loop so the feature expects as many hit commands as
    			' follow; with 4 hits, 4 hit commands are inserted.
    			fc.NumHits = hits.Count ' Better that hits are created and the write into the point Data
    			For Each h As ClsVWHit In hits
    				' For a plunged hole not measured in Durchzugsrichtung, each hit is wrapped by
    				' its approach move before and after.
    				If CSVFeature.IsVWPlungedHole AndAlso (Not CSVFeature.IsMeasuredInDurchzugsRichtung) Then
    					h.MoveToApproachHit.WriteMove(cmd)
    				End If
    				Dim MesspunktLocal As Point = h.Point.ToLocalCoordinates(cmd)
    				' Moving the insertion point after the latest command keeps hits and moves in
    				' the order of the hit set.
    				cmds.InsertionPointAfter(cmd)
    				cmd = cmds.Add(CType(104, PCDLRN.OBTYPE), True)
    				cmds.InsertionPointAfter(cmd)
    				cmd.Marked = True
    				Dim fc2 As PCDLRN.FeatCmd = cmd.FeatureCommand
    				fc2.PutDataRelease(VectorLocal.ToPCDPointData, CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    				fc2.PutDataRelease(MesspunktLocal.ToPCDPointData, CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    				If CSVFeature.IsVWPlungedHole AndAlso (Not CSVFeature.IsMeasuredInDurchzugsRichtung) Then
    					h.MoveToApproachHit.WriteMove(cmd)
    				End If
    			Next
    			' Evaluated only after all hit commands exist beneath the feature.
    			fc.Evaluate(CType(3, PCDLRN.EVALUATION_TYPES))
    
    			MesspunktID = fc.ID
    			' Cursor goes behind didnom so the caller resumes after the plane block.
    			cmd = didnom.FindCommandAndPositionCursorBehindIt
    
    		Catch ex As Exception
    			Dim temp As String = String.Format("{0} - {1}", NameOf(clsWritePlane), NameOf(MessungIstEbene1))
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    		Return MesspunktID
    	End Function
    End Class
    Public Class clsWriteSuchlaufCommandsForVW
    	Property CSVFeature As ClsCSVFeature
    	
    	Property CurrentAlignment As PCDLRN.AlignCmnd
    	''' <summary>
    	''' Nothing when the hit pattern has no MP; Suchlauf1 then falls back to a move derived from
    	''' the feature surface.
    	''' </summary>
    	ReadOnly Property FeatureMoves As ClsFeatureMoves
    		Get
    			If CSVFeature.Hitpattern.VWLochMessung.MP IsNot Nothing Then
    				Return CSVFeature.Hitpattern.VWLochMessung.MP.Moves
    			Else
    				Return Nothing
    			End If
    		End Get
    	End Property
    	''' <summary>
    	''' The writer gives access to SchreibeMove and SchreibeVWAusrichtung, which Suchlauf1
    	''' relies on.
    	''' </summary>
    	Sub New(curCSVFeature As ClsCSVFeature, _WritePCDCommandsFromCSVFeature As ClsWritePCDCommandsFromCSVFeature)
    		Dim temp As String = String.Format("{0} - {1}", NameOf(clsWriteSuchlaufCommandsForVW), "Sub New()")
    		Try
    			Me.CSVFeature = curCSVFeature
    			Me.WritePCDCommandsFromCSVFeature = _WritePCDCommandsFromCSVFeature
    		Catch ex As Exception
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    	End Sub
    	Property WritePCDCommandsFromCSVFeature As ClsWritePCDCommandsFromCSVFeature
    	''' <summary>
    	''' Adds one command naming "SL3" in field 133 with value "1" when LangesLochAusrichten is
    	''' NEIN and "0" otherwise; cmd ends on that new command.
    	''' </summary>
    	Sub SchreibeAssignmentForSL3(ByRef cmd As pcdlrn.Command)
    		Dim temp As String = String.Format("{0} - {1}", NameOf(clsWriteSuchlaufCommandsForVW), NameOf(SchreibeAssignmentForSL3))
    
    		Try
    
    			Dim cmds As pcdlrn.Commands = cmd.Parent
    			cmd = cmds.Add(CType(195, PCDLRN.OBTYPE), True)
    			Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    			cmd.Marked = True
    
    			cmd.PutText("SL3", 133)
    			Dim ValueString As String = "0"
    			If CSVFeature.CSVSettings.LangesLochAusrichten = ENUM_JANEIN.NEIN Then
    				ValueString = "1"
    			End If
    			cmd.PutText(ValueString, 134)
    
    		Catch ex As Exception
    
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    
    
    	End Sub
    	''' <summary>
    	''' Builds an if/else pair: the if body (condition SL1==1) moves to the feature, asks the
    	''' operator to bring the probe to its center, reads a manual point and aligns on it.
    	''' Returns the string from the alignment step, or empty on Nothing or failure; cmd ends
    	''' behind the else command.
    	''' </summary>
    	Function Suchlauf1(ByRef cmd As pcdlrn.Command) As String
    		Dim ret As String = String.Empty
    		Try
    			If cmd Is Nothing Then
    				ret = String.Empty
    				Exit Try
    			End If
    
    
    			Dim cmds As pcdlrn.Commands = cmd.Parent
    			'Der If-Block First met Durchgang 1
    			'write ifblock
    			cmd = cmds.Add(CType(89, PCDLRN.OBTYPE), True) 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    			' Placeholder text in field 134, replaced by the SL1 expression once the else
    			' command exists.
    			cmd.PutText("1", 134)
    
    			cmd.Marked = True
    			Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    			cmd.PutText("3", 58) ' All bearbeitbar
    			' The UIDs allow adding the else right after the if and then going back behind the
    			' if, so the body lands between them.
    			Dim ifblockfirst As New ClsUID(cmd)
    			cmds.InsertionPointAfter(cmd)
    			cmd = cmds.Add(CType(82, PCDLRN.OBTYPE), True)
    			Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    			cmd.Marked = True
    			cmd.PutText("3", 58) ' All bearbeitbar
    			Dim ElseBlockFirst As New ClsUID(cmd)
    
    			'Program by the end of else
    
    			'Jump in the If-Block
    			cmd = ifblockfirst.FindCommandAndPositionCursorBehindIt
    			' "SL1==" & 1 yields the condition "SL1==1".
    			cmd.SetExpression("SL1==" & 1, 134)
    			cmds.InsertionPointAfter(cmd)
    			' The null-conditional yields Nothing when FeatureMoves is Nothing, which selects
    			' the fallback move.
    			Dim MoveToApproachFeature As Point = FeatureMoves?.GetCentralMoveToApproachFeatureFlipDependent.ToLocalCoordinates(cmd)
    			If MoveToApproachFeature IsNot Nothing Then
    				MoveToApproachFeature.WriteMoveCommand(cmd)
    			Else
    				WritePCDCommandsFromCSVFeature.SchreibeMove.InElementMitteAufVorhalteabstandZumVektorDerFläche(cmd)
    			End If
    			Dim tempTextKommentar As String = ResourceWriteToPCD.PCDComment_PleaseMoveTheProbeToTheCenterOf & " " & CSVFeature.CSVFeatureName
    			Schreibe_KommentarNoReport(cmd, tempTextKommentar, CSVFeature.ArmAssignment)
    			' Commands of this type bracket the read point and alignment, first with toggle 2
    			' and afterwards with toggle 1 in field 58.
    			cmd = cmds.Add(CType(103, PCDLRN.OBTYPE), True) 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    			cmd.Marked = True
    			cmd.SetToggleString(2, 58)
    			cmd.ReDraw()
    			' ID is reserved before the point command is added so it can be assigned once the
    			' feature data is written.
    			Dim IDReadPointManuell As String = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
    			cmd = cmds.Add(CType(192, PCDLRN.OBTYPE), True) 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    			cmd.Marked = True
    			' When the added command is not a feature, no point data or "Lesepunkt" entry is
    			' written, but the alignment step still runs.
    			If cmd.IsFeature Then
    				Dim punkt As Point = CSVFeature.GetFeatureCenterFlipDependent.ToLocalCoordinates(cmd)
    				Dim Vektor As Vektor3 = CSVFeature.GetPlaneVectorFlipDependent.ToLocalCoordinates(cmd)
    				CreateObject("PCDLRN.PointData", "")
    				Dim fc As PCDLRN.FeatCmd = cmd.FeatureCommand
    
    				fc.PutData(punkt.ToPCDPointData(), CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    				fc.PutData(Vektor.ToPCDPointData(), CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    				cmd.SetToggleString(1, 39)
    				' Registers the read point under "Lesepunkt" for later lookup.
    				CSVFeature.GemesseneElementeDictionary.Add("Lesepunkt", New ClsUID(cmd))
    				fc.ID = IDReadPointManuell
    				fc.Evaluate(CType(3, PCDLRN.EVALUATION_TYPES))
    				cmd.ReDraw()
    
    			End If
    
    			' The alignment is built from the manual read point just written; its return value
    			' becomes the method's result.
    			ret = WritePCDCommandsFromCSVFeature.SchreibeVWAusrichtung.AusrichtungÜberDenManuellenReadPoint(cmd)
    			cmd = cmds.Add(CType(103, PCDLRN.OBTYPE), True) 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    			cmd.Marked = True
    			cmd.SetToggleString(1, 58)
    			cmd.ReDraw()
    			'Write the Point for the computer to move to
    			'lässt beim Ausrichten den Taster an der Lochebene entlang fahren, und bei bewegung sofort zur aktuellen Position
    			If MoveToApproachFeature IsNot Nothing Then
    				MoveToApproachFeature.WriteMoveCommand(cmd)
    			End If
    
    			' Leaves the else body empty and places the cursor behind it for the caller.
    			cmd = ElseBlockFirst.FindCommandAndPositionCursorBehindIt
    			cmds.InsertionPointAfter(cmd)
    
    
    			ret = ret
    			Exit Try
    
    
    		Catch ex As Exception
    			Dim temp As [String] = [String].Format("{0} - {1}", NameOf(clsWriteSuchlaufCommandsForVW), NameOf(Suchlauf1))
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    
    
    		End Try
    
    		Return ret
    	End Function
    	Function Suchlauf2(ByRef cmd As pcdlrn.Command) As String
    
    		Dim ret As String = String.Empty
    
    		Dim temp As String = String.Format("{0} - {1}", NameOf(clsWriteSuchlaufCommandsForVW), NameOf(Suchlauf2))
    		Try
    			If cmd Is Nothing Then
    				ret = String.Empty
    				Exit Try
    			End If
    			Dim cmds As pcdlrn.Commands = cmd.Parent
    
    			ret = ret
    
    		Catch ex As Exception
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    		Return ret
    	End Function
    	''' <summary>
    	''' Adds an if block with condition SL1==2 followed by a second command, leaving cmd behind
    	''' the if so the caller writes the body. Returns the UID of the second command so the
    	''' caller can later jump past the block; Nothing on Nothing input or failure.
    	''' </summary>
    	Function IfBlockFürSuchlauf2(ByRef cmd As pcdlrn.Command) As ClsUID
    		Dim ret As ClsUID = Nothing
    		Dim temp As String = "NameOf(clsWriteSuchlaufCommandsForVW) - NameOf(IfBlockFürSuchlauf2)"
    		Try
    			If cmd Is Nothing Then
    				ret = Nothing
    			Else
    
    
    				Dim cmds As pcdlrn.Commands = cmd.Parent
    				cmds.InsertionPointAfter(cmd)
    
    				cmd = cmds.Add(CType(89, PCDLRN.OBTYPE), True) 'here the command not directly secondinbuffer so Add has to be used with returnvalue
    				cmd.PutText("1", 134)
    				Dim ifblock As New ClsUID(cmd)
    				cmd.Marked = True
    				cmd.PutText("3", 58) ' All bearbeitbar
    				cmds.InsertionPointAfter(cmd)
    
    
    				cmd = cmds.Add(CType(82, PCDLRN.OBTYPE), True)
    
    				Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    				cmd.Marked = True
    				cmd.PutText("3", 58) ' All bearbeitbar
    				Dim doGoToOrigin As New ClsUID(cmd)
    				'Ifblock verlassen zum Ende
    				cmd = ifblock.FindCommandAndPositionCursorBehindIt
    				' "SL1==" & 2 yields "SL1==2", overwriting the placeholder "1" in field 134.
    				cmd.SetExpression("SL1==" & 2, 134)
    				cmds.InsertionPointAfter(cmd)
    				ret = doGoToOrigin
    
    			End If
    		Catch ex As Exception
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    		Return ret
    	End Function
    
    End Class
    
    Public Class clsWriteVectorPoint
    	Property CSVFeature As ClsCSVFeature
    	Property CurrentAlignment As PCDLRN.AlignCmnd
    
    	Sub New(curCSVFeature As ClsCSVFeature)
    		Try
    			Me.CSVFeature = curCSVFeature
    		Catch ex As Exception
    			Dim temp As String = String.Format("{0} - {1}", NameOf(clsWritePlane), "Sub New()")
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    	End Sub
    	''' <summary>
    	''' Writes one point feature from the hit's VP point and vector, stores its ID in _VWHit.ID
    	''' and returns it; empty string on Nothing or failure.
    	''' </summary>
    	Function VektorPunktLochmessung(ByRef cmd As PCDLRN.Command, ByRef _VWHit As ClsVWHit) As [String]
    
    		Dim ID As [String] = [String].Empty
    		Try
    			If cmd Is Nothing Then
    				ID = [String].Empty
    				Exit Try
    			End If
    
    			' Both vector and point come from the hit itself, not from the feature, in local
    			' coordinates of the insertion spot.
    			Dim VectorLocal As Vektor3 = _VWHit.VP.Vector.ToLocalCoordinates(cmd)
    			Dim center As Point = _VWHit.VP.Point.ToLocalCoordinates(cmd)
    			Dim cmds As PCDLRN.Commands = cmd.Parent
    			cmds.InsertionPointAfter(cmd)
    			'The current Alignment must be known by the 
    			Me.CurrentAlignment = cmds.CurrentAlignment.AlignmentCommand
    			'ohne Pkteinstellen
    
    
    			'Vektorpunkt
    			cmd = cmds.Add(CType(602, PCDLRN.OBTYPE), True)
    			cmds.InsertionPointAfter(cmd)
    			Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)
    			cmd.Marked = True
    			cmd.SetToggleString(3, 41)
    			' The feature's Thick value is written into field 77.
    			cmd.PutText(CSVFeature.Thick, 77)
    			cmd.SetToggleString(1, 39) 'Add to existing points
    			cmd.SetToggleString(3, 233) 'Lochtiefe schreiben
    			cmd.SetToggleString(1, 533) 'Lochtiefe ein und ausschalten
    			cmd.PutText("NO", 512)
    			cmd.SetToggleString(1, 162) 'Automatische Levels Inside Circle
    			cmd.SetToggleString(1, 287)
    			cmd.SetToggleString(1, 288)
    			cmd.PutText("", 189)
    			cmd.SetToggleString(1, 45)
    			cmd.PutText("0", 79)
    			cmd.PutText("NO", 236)
    			cmd.PutText("1", 70)
    			cmd.SetToggleString(1, 136)
    
    
    			Dim fc As PCDLRN.FeatCmd = cmd.FeatureCommand
    			' The same local vector is written under data type codes 1, 43 and 36; the center
    			' follows with code 0.
    			fc.PutDataRelease(VectorLocal.ToPCDPointData(), CType(1, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    			fc.PutDataRelease(VectorLocal.ToPCDPointData(), CType(43, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    			fc.PutDataRelease(VectorLocal.ToPCDPointData(), CType(36, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    
    			fc.PutDataRelease(center.ToPCDPointData(), CType(0, PCDLRN.FDATA_TYPES), CType(100, PCDLRN.FDATA_DATASET), CType(13, PCDLRN.FDATA_COORDSYS), cmds.CurrentAlignment.ID, 0)
    			' Numbered as a point through GetID, so it shares the point sequence with the
    			' manual read point.
    			fc.ID = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
    			fc.Evaluate(CType(3, PCDLRN.EVALUATION_TYPES))
    			cmd.ReDraw()
    			' The cursor is placed after the new point so the caller continues behind it.
    			cmds.InsertionPointAfter(cmd)
    			cmd.Marked = True
    			_VWHit.ID = fc.ID
    
    
    
    			ID = fc.ID
    		Catch ex As Exception
    			Dim temp As String = String.Format("{0} - {1}", NameOf(clsWritePlane), NameOf(VektorPunktLochmessung))
    			MessageBox.Show(ex.Message, temp, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    		End Try
    		Return ID
    	End Function
    End Class
End Namespace
