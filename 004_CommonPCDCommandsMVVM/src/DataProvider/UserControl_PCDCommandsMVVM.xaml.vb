' Static helpers that fetch PC-DMIS objects for the view models. Two of them connect through the
' shared helper, store the instance in m_PCD and return the active part program's command
' collection. Get_PPCommand yields Nothing, and Get_DMISMatrix builds a DmisMatrix from fixed
' literal values. Errors inside each Try are shown in a warning box, and whatever result was set
' so far is returned.
Imports System.Windows
Imports System.Windows.Controls.Primitives

Namespace DataProvider

    Public Class DataProvider

        Public Shared Function Get_VM_Feature() As PCDLRN.Commands
            Dim rPCDCommands As PCDLRN.Commands = Nothing

            Try

                Dim alreadyrunning As Boolean
                Dim useractiveinpcdmis As Boolean
                Dim Banner As String = ""
                m_PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(alreadyrunning, useractiveinpcdmis, Banner)

                ' Commands are returned only when the helper reports alreadyrunning and a part
                ' program is active; otherwise the result is Nothing, which callers must handle.
                If alreadyrunning Then
                    Dim tmp_PP As PCDLRN.PartProgram = m_PCD.ActivePartProgram
                    If tmp_PP IsNot Nothing Then
                        rPCDCommands = tmp_PP.Commands
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_VM_Feature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return rPCDCommands
        End Function

        ''' <summary>
        ''' Same body as Get_VM_Feature; only the message box title differs.
        ''' </summary>
        Public Shared Function Get_PPCommands() As PCDLRN.Commands
            Dim rPCDCommands As PCDLRN.Commands = Nothing

            Try

                Dim alreadyrunning As Boolean
                Dim useractiveinpcdmis As Boolean
                Dim Banner As String = ""
                m_PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(alreadyrunning, useractiveinpcdmis, Banner)

                If alreadyrunning Then
                    Dim tmp_PP As PCDLRN.PartProgram = m_PCD.ActivePartProgram
                    If tmp_PP IsNot Nothing Then
                        rPCDCommands = tmp_PP.Commands
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_PPCommands", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return rPCDCommands
        End Function

        Public Shared Function Get_PPCommand() As Common.PCDWrapper.ClsCommandWrapper

            Dim rCmd As Common.PCDWrapper.ClsCommandWrapper = Nothing
            Try

                ' Every path returns Nothing.
                rCmd = Nothing
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_PPCommand", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return rCmd

        End Function

        Public Shared Function Get_DMISMatrix() As PCDLRN.DmisMatrix
            ' The matrix is created before the Try, so if the COM object cannot be created the
            ' exception reaches the caller instead of the warning box.
            Dim rDmisMatrix As PCDLRN.DmisMatrix = CreateObject("PCDLRN.DmisMatrix")
            Try

                ' The offset is created by ProgID through CreateObject, while the axes are
                ' constructed with New PointDataClass; both yield PointData objects that are
                ' filled with literal values.
                Dim tmp_offset As PCDLRN.PointData = CreateObject("PCDLRN.PointData")
                tmp_offset.X = 123.456
                tmp_offset.Y = -234.567
                tmp_offset.Z = -1345.418
                Dim tmp_primenxis As PCDLRN.PointData = New PCDLRN.PointDataClass
                tmp_primenxis.X = 1
                tmp_primenxis.Y = 2
                tmp_primenxis.Z = 3
                Dim tmp_Secondaxis As PCDLRN.PointData = New PCDLRN.PointDataClass
                tmp_Secondaxis.X = 4
                tmp_Secondaxis.Y = 5
                tmp_Secondaxis.Z = 6
                Dim tmp_Terseaxis As PCDLRN.PointData = New PCDLRN.PointDataClass
                tmp_Terseaxis.X = 7
                tmp_Terseaxis.Y = 8
                tmp_Terseaxis.Z = 9

                rDmisMatrix.Offset = tmp_offset
                rDmisMatrix.PrimaryAxis = tmp_primenxis
                rDmisMatrix.SecondaryAxis = tmp_Secondaxis
                rDmisMatrix.TertiaryAxis = tmp_Terseaxis

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_DMISMatrix", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' If setting any part fails, the catch shows a warning and the partly filled matrix is
            ' still returned.
            Return rDmisMatrix

        End Function

    End Class

End Namespace
