' Inserts new measured point commands into a PCD part program directly after a given command. The
' string overload of AddAVectorPointtoThePP picks a laser on-surface or a contact vector-point
' type by the active probe. It then writes the vector and the position each into the nominal,
' best-fit and probe-compensation fields. The Point/Vektor3 overload converts its values to
' strings and delegates. AddAEdgePointtoThePP inserts an edge point the same way but sets CAD data
' through the feature command. On failure a message box is shown and Nothing is returned.
Imports System.Windows
Imports Common.Math.WAI

Friend Module Write

#Region "Methods"

    Public Function AddAVectorPointtoThePP(ByVal sID As String, ByVal sX As String, ByVal sY As String, ByVal sZ As String, ByVal sI As String, ByVal sJ As String, ByVal sK As String, ByVal _Cmd As PCDLRN.Command) As PCDLRN.Command
        Dim _Cmd_Point As PCDLRN.Command = Nothing
        Try

            Dim _cmds As PCDLRN.Commands = _Cmd.Parent
            ' Setting the insertion point makes the following Add place the new command right
            ' after _Cmd in the same command list.
            _cmds.InsertionPointAfter(_Cmd)

            If ProcessINSFile.ProcessINSFile.VerifyIf.IsLaserProbeActive(_Cmd) Then
                _Cmd_Point = _cmds.Add(PCDLRN.OBTYPE.eVectorPointOnSurfaceCmd, True)
            Else
                _Cmd_Point = _cmds.Add(PCDLRN.OBTYPE.eMeasPointVectorCmd, True)
            End If

            ' When Add returns Nothing, the function returns Nothing without any message.
            If _Cmd_Point Is Nothing Then Return _Cmd_Point

            ' An empty or Nothing ID leaves the ID that PCD assigned on Add.
            If Not String.IsNullOrEmpty(sID) Then _Cmd_Point.ID = sID
            _Cmd_Point.Marked = True

            ' The same direction goes into the nominal, best-fit and probe-compensation fields, so
            ' all three start identical. Index 0 addresses the first value of each field.
            _Cmd_Point.PutText(sI, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomI, 0)
            _Cmd_Point.PutText(sJ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomJ, 0)
            _Cmd_Point.PutText(sK, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomK, 0)

            _Cmd_Point.PutText(sI, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFitI, 0)
            _Cmd_Point.PutText(sJ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFitJ, 0)
            _Cmd_Point.PutText(sK, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFitK, 0)

            _Cmd_Point.PutText(sI, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompI, 0)
            _Cmd_Point.PutText(sJ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompJ, 0)
            _Cmd_Point.PutText(sK, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompK, 0)

            ' The position is written into the same three field groups in the same way as the
            ' vector.
            _Cmd_Point.PutText(sX, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosX, 0)
            _Cmd_Point.PutText(sY, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosY, 0)
            _Cmd_Point.PutText(sZ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_NomPosz, 0)

            _Cmd_Point.PutText(sX, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFit_X, 0)
            _Cmd_Point.PutText(sY, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFit_Y, 0)
            _Cmd_Point.PutText(sZ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_BestFit_Z, 0)

            _Cmd_Point.PutText(sX, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompX, 0)
            _Cmd_Point.PutText(sY, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompY, 0)
            _Cmd_Point.PutText(sZ, PCDLRN.ENUM_FIELD_TYPES.eFeatK_OnPrbCompZ, 0)

            _Cmd_Point.ReDraw()
            _Cmd_Point.ShowIDOnCad = True

            Return _Cmd_Point

        Catch ex As Exception
            ' After the message the function falls through and returns Nothing, the default for a
            ' reference-typed result.
            MessageBox.Show(ex.Message, "AddAVectorPointtoThePP", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

    Public Function AddAVectorPointtoThePP(ByVal _Id As String, ByVal _Point As Common.Math.WAI.Point, _Vector As Vektor3, ByVal _Cmd As PCDLRN.Command) As PCDLRN.Command
        Dim _Cmd_Point As PCDLRN.Command = Nothing
        Try
            ' CStr formats with the current culture, so 1.5 becomes "1,5" under a German locale,
            ' and these strings reach PutText unchanged.
            _Cmd_Point = AddAVectorPointtoThePP(_Id, CStr(_Point.X), CStr(_Point.Y), CStr(_Point.Z), CStr(_Vector.I), CStr(_Vector.J), CStr(_Vector.K), _Cmd)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AddAVectorPointtoThePP", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return _Cmd_Point

    End Function

    Public Function AddAEdgePointtoThePP(ByVal _RunoutPoint As ProcessINSFile.ProcessINSFile.oRunoutPoint, ByVal _Cmd As PCDLRN.Command) As PCDLRN.Command
        Dim _Cmd_Point As PCDLRN.Command = Nothing
        Try

            Dim _cmds As PCDLRN.Commands = _Cmd.Parent
            ' Same insertion pattern as the vector point: the new edge command lands directly
            ' after _Cmd.
            _cmds.InsertionPointAfter(_Cmd)

            If ProcessINSFile.ProcessINSFile.VerifyIf.IsLaserProbeActive(_Cmd) Then
                _Cmd_Point = _cmds.Add(PCDLRN.OBTYPE.eEdgePointOnSurfaceCmd, True)
            Else
                _Cmd_Point = _cmds.Add(PCDLRN.OBTYPE.eMeasPointEdgeCmd, True)
            End If

            If _Cmd_Point Is Nothing Then Return _Cmd_Point

            If Not String.IsNullOrEmpty(_RunoutPoint.Name) Then _Cmd_Point.ID = _RunoutPoint.Name
            _Cmd_Point.Marked = True
            With _Cmd_Point.FeatureCommand
                ' Surface vector, edge vector and point go into the CAD dataset with no coordinate
                ' system conversion, tagged with the ID of the list's current alignment.
                .PutData(_RunoutPoint.SurfaceVector.ToPCDPointData, PCDLRN.FDATA_TYPES.eFDATAPLANEVECTOR, PCDLRN.FDATA_DATASET.eCADDATASET, PCDLRN.FDATA_COORDSYS.eFDATANONE_COORDSYS, _cmds.CurrentAlignment.ID)
                .PutData(_RunoutPoint.EdgeVector.ToPCDPointData, PCDLRN.FDATA_TYPES.eFDATAEDGEVECTOR, PCDLRN.FDATA_DATASET.eCADDATASET, PCDLRN.FDATA_COORDSYS.eFDATANONE_COORDSYS, _cmds.CurrentAlignment.ID)
                .PutData(_RunoutPoint.Point.ToPCDPointData, PCDLRN.FDATA_TYPES.eFDATAPOINT, PCDLRN.FDATA_DATASET.eCADDATASET, PCDLRN.FDATA_COORDSYS.eFDATANONE_COORDSYS, _cmds.CurrentAlignment.ID)
            End With
            _Cmd_Point.ReDraw()
            _Cmd_Point.ShowIDOnCad = True

            Return _Cmd_Point

        Catch ex As Exception
            ' As with the vector point, a failure shows a message and the function returns
            ' Nothing.
            MessageBox.Show(ex.Message, "AddAEdgePointtoThePP", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Function

#End Region

End Module
