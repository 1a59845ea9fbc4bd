' Inserts construction commands into a PCDLRN part program: best-fit and plane-plane lines,
' best-fit and parallel planes, intersection, offset and symmetry points, and blocks of jump
' labels, all driven by the CSV feature record each object holds. Each method takes a command as a
' cursor and sets its parent's insertion point after it. It then adds the new command, either
' through Schreibe_CONST_FEATURE or directly with Commands.Add, and returns it so the caller can
' chain the next insertion behind it. CSVFeature must be set first, because IDs, arm assignment
' and input names are read from it. Failures are caught and shown in a warning box, and the method
' returns Nothing (or an empty ID) instead of throwing.
Imports Common.ProcessINSFile
Imports Common.PCDWrapper
Imports IppDMSServiceLibrary.Exceptions
Imports System.Linq
Imports Common.CommonEnumerations
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Media.Media3D
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports Common.WriteToPCD.NS_WritePCDCommandsFromOPR




Namespace NS_WritePCDCommandsFromOPR

    Public Class oConstLine

        ''' <summary>
        ''' Feature record that every method reads for the feature name, ID, arm assignment and ID
        ''' numbering; it is Nothing until the constructor or the CSVFeature setter supplies it.
        ''' </summary>
        Protected _CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New(ByVal curCSVFeature As ProcessINSFile.ClsCSVFeature)
            Try
                _CSVFeature = curCSVFeature
            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstLine"), "Sub New()")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Public Property CSVFeature() As ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature

            End Get
            Set(ByVal value As ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property


        Public Property CurrentAlignment As PCDLRN.AlignCmnd
        ''' <summary>
        ''' Builds a best-fit line through the current feature and the first Elementstift feature of
        ''' its Norralor attributes, and returns the new command's ID. It returns an empty string
        ''' when cmd is Nothing or when any step fails.
        ''' </summary>
        Public Function ElementsitzToElementstiftForNorralor(ByRef cmd As PCDLRN.Command) As String
            Dim IDElemenstiftFormNorralor As String = String.Empty

            Try
                If cmd Is Nothing Then
                    IDElemenstiftFormNorralor = String.Empty
                    Return IDElemenstiftFormNorralor
                End If

                ' Positions the program cursor so the constructed line lands directly after cmd.
                cmd.Parent.InsertionPointAfter(cmd)
                ' Throws if ElementstiftCollection is empty; the exception is caught below and the
                ' method returns an empty string.
                Dim sIDElementstift As String = CSVFeature.NorralorAttributes.ElementstiftCollection(0).GetCSVFeature().CSVFeatureName 'Elementstift aus i.N.O. tpp File
                ' Example: for a feature named "A" whose first Elementstift is "B", the inputs are
                ' {"A", "B"} and "LINIE_B" is passed as the name argument.
                Dim strFeatureList As New List(Of String) From {CSVFeature.CSVFeatureName, sIDElementstift}

                ' Because cmd is ByRef, the caller's variable now refers to the new line command
                ' as well.
                cmd = Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.VIRT_OBJ_BEST_FIT_LINE, strFeatureList, CSVFeature.ArmAssignment, "LINIE_" & sIDElementstift, CSVFeature, Nothing, False)

                IDElemenstiftFormNorralor = cmd.ID

            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstLine"), "ElementsitzToElementstiftForNorralor")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Return IDElemenstiftFormNorralor
        End Function

        ''' <summary>
        ''' Constructs a line from two planes. The plane ID goes first in the input list and the
        ''' in-element ID second, the reverse of the parameter order. The new command is returned
        ''' and is also written back through the ByRef cmd.
        ''' </summary>
        Public Function InElementSenkrechtZuEbene(ByRef cmd As PCDLRN.Command,
                                        ByVal sIDInElement As String,
                                        ByVal sIDSenkrechtZuEbene As String
                                        ) As PCDLRN.Command
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    ' A missing cursor is reported through the catch below, so the caller receives
                    ' Nothing rather than an exception.
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent
                cmdParent.InsertionPointAfter(cmd)
                Dim FeatureList = New String() {sIDSenkrechtZuEbene, sIDInElement} '<--Reihenfolge aufpassen!
                cmd = Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.VIRT_OBJ_LINE_FROM_PL_PL, FeatureList.ToList, CSVFeature.ArmAssignment, String.Empty, CSVFeature, Nothing, False)
                resCmd = cmd

            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstLine"), "InElementSenkrechtZuEbene")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Return resCmd
        End Function
        ''' <summary>
        ''' Adds a best-fit line from the given feature IDs directly with Commands.Add, not through
        ''' Schreibe_CONST_FEATURE. The new line is named from the LINE counter of GetID, evaluated
        ''' and redrawn, and the cursor is left behind it.
        ''' </summary>
        Public Function BestFitLine(ByRef cmd As PCDLRN.Command, ByVal sFeatureList As List(Of String)) As PCDLRN.Command
            Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPlane"), "BestFitLine")
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent
                cmdParent.InsertionPointAfter(cmd)
                ' The new command replaces cmd, so on a later failure the caller's ByRef variable
                ' may already point at a half-configured line while the return value is Nothing.
                cmd = cmdParent.Add(PCDLRN.OBTYPE.VIRT_OBJ_BEST_FIT_LINE, True)
                cmd.Marked = True

                ' Mutates the caller's list: {"P1","P2","P3"} becomes {"","P1","P2","P3"}. Passing
                ' the same list again adds another leading empty entry.
                sFeatureList.Insert(0, String.Empty)
                With cmd.FeatureCommand
                    .ID = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.LINE)

                    .AddInputFeatures(sFeatureList.ToArray)
                    ' Evaluation computes the fitted geometry from the input features just added;
                    ' it must follow AddInputFeatures.
                    .Evaluate(PCDLRN.EVALUATION_TYPES.FindAll)
                End With

                cmd.ReDraw()

                ' Moves the insertion point past the new line so commands the caller adds next
                ' follow it.
                cmdParent.InsertionPointAfter(cmd)
                resCmd = cmd


            Catch ex As System.Exception
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End Try

            '-----------------------------------------------------------------------------------------
            return resCmd
        End Function
    End Class

    ''' <summary>
    ''' Builds plane constructions (parallel and best-fit) for one CSV feature, using the same
    ''' cursor-and-return pattern as the line class.
    ''' </summary>
    Public Class oConstPlane

        Protected _CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New(ByVal curCSVFeature As ProcessINSFile.ClsCSVFeature)
            Try
                _CSVFeature = curCSVFeature
            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPlane"), "Sub New()")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Public Property CSVFeature() As ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature

            End Get
            Set(ByVal value As ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property


        Public Property CurrentAlignment As PCDLRN.AlignCmnd
        ''' <summary>
        ''' Constructs a plane parallel to a reference plane through the in-element. The reference
        ''' plane is first checked against a set of accepted command types. An unsupported type only
        ''' produces a message box; the construction is still written afterwards.
        ''' </summary>
        Public Function InElementParallelZuEbene(ByRef cmd As PCDLRN.Command,
                                        ByVal sIDInElement As String,
                                        ByVal sIDParallelZuEbene As String
                                        ) As PCDLRN.Command
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent


                ' Looks the reference plane up by its ID among the sibling commands of cmd; any
                ' failure of this lookup or of the type check ends in the catch.
                Dim cmdSIDParallelZuEbene As PCDLRN.Command = cmdParent.Item(sIDParallelZuEbene)

                '******************************************************************
                '* PCD only knows GetText Value 0 for CMD.
                '******************************************************************
                Select Case cmdSIDParallelZuEbene.Type
                    Case PCDLRN.OBTYPE.VIRT_OBJ_PLANE,
                     PCDLRN.OBTYPE.VIRT_OBJ_BEST_FIT_PLANE,
                     PCDLRN.OBTYPE.VIRT_OBJ_EQ_HOLE_CTR_PLANE,
                     PCDLRN.OBTYPE.VIRT_OBJ_TANGENT_PLANE_CYL,
                     PCDLRN.OBTYPE.VIRT_OBJ_TANGENT_PLANE_CONE,
                     PCDLRN.OBTYPE.VIRT_OBJ_PARALLEL_PLANE
                        'OK

                    Case PCDLRN.OBTYPE.VIRT_OBJ_GD_T_13_PROJ_TOL_ZONE
                        ' Projected tolerance zones are accepted only when the name text field at
                        ' index 0 equals "PLANE" exactly, using an ordinal, case-sensitive
                        ' comparison.
                        Dim s = cmdSIDParallelZuEbene.GetText(PCDLRN.ENUM_FIELD_TYPES.TEXT_FIELD_NAME, 0)
                        If String.Equals(s, "PLANE") Then
                            'OK
                        Else
                            Dim sText As String = "This Plane Type is not yet supported: " & s
                            MessageBox.Show(sText)

                        End If

                    Case Else

                        ' The concatenation shows the numeric OBTYPE value, not its enum name.
                        MessageBox.Show("This Plane Type is not yet supported: " & cmdSIDParallelZuEbene.Type)


                End Select
                '******************************************************************

                cmdParent.InsertionPointAfter(cmd)
                ' The reference plane ID comes first and the in-element ID second, opposite to the
                ' parameter order.
                Dim FeatureList = New String() {sIDParallelZuEbene, sIDInElement} '<--Reihenfolge aufpassen!
                cmd = Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.VIRT_OBJ_PARALLEL_PLANE, FeatureList.ToList, CSVFeature.ArmAssignment, String.Empty, CSVFeature, Nothing, False)

                ' Leaves the cursor after the new plane so the caller's next insertions follow it.
                cmdParent.InsertionPointAfter(cmd)
                resCmd = cmd

            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPlane"), "InElementParallelZuEbene")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Return resCmd
        End Function

        ''' <summary>
        ''' Same steps as BestFitLine, but it creates a best-fit plane and takes its ID from the
        ''' PLANE counter. It also inserts an empty first entry into the caller's list, so the
        ''' caller's list is changed.
        ''' </summary>
        Public Function BestFitPlane(ByRef cmd As PCDLRN.Command, ByVal sFeatureList As List(Of String)) As PCDLRN.Command
            Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPlane"), "BestFitPlane")
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent
                cmdParent.InsertionPointAfter(cmd)
                cmd = cmdParent.Add(PCDLRN.OBTYPE.VIRT_OBJ_BEST_FIT_PLANE, True)
                cmd.Marked = True

                sFeatureList.Insert(0, String.Empty)
                With cmd.FeatureCommand
                    .ID = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)

                    .AddInputFeatures(sFeatureList.ToArray)
                    .Evaluate(PCDLRN.EVALUATION_TYPES.FindAll)
                End With

                cmd.ReDraw()

                cmdParent.InsertionPointAfter(cmd)
                resCmd = cmd


            Catch ex As System.Exception
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End Try

            '-----------------------------------------------------------------------------------------
            Return resCmd
        End Function

    End Class

    ''' <summary>
    ''' Builds point constructions (line-plane intersection, offset and symmetry points) for one CSV
    ''' feature and returns each new command.
    ''' </summary>
    Public Class oConstPunkt

        Protected _CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New(ByVal curCSVFeature As ProcessINSFile.ClsCSVFeature)
            Try
                _CSVFeature = curCSVFeature
            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPunkt"), "Sub New()")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Public Property CSVFeature() As ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature

            End Get
            Set(ByVal value As ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property

        Public Property CurrentAlignment As PCDLRN.AlignCmnd

        ''' <summary>
        ''' Constructs the intersection point of a line and a plane, line first, and returns it. If
        ''' IsUseCSVFeatureName is set, the point is renamed to CSVFeature.ID; otherwise it keeps
        ''' the ID given during construction. Unlike the other methods, it does not move the
        ''' insertion point after the new point.
        ''' </summary>
        Public Function SchnittpunktLineMitEbene(ByRef cmd As PCDLRN.Command,
                                                 ByVal sILinie As String,
                                                 ByVal sIDEbene As String,
                                                 Optional IsUseCSVFeatureName As Boolean = False
                                                 ) As PCDLRN.Command

            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                cmd.Parent.InsertionPointAfter(cmd)
                Dim FeatureList = New String() {sILinie, sIDEbene} '<--Reihenfolge aufpassen!
                cmd = Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.VIRT_OBJ_PT_FROM_LINE_PL, FeatureList.ToList, CSVFeature.ArmAssignment, String.Empty, CSVFeature, Nothing, False)

                If IsUseCSVFeatureName Then
                    cmd.ID = CSVFeature.ID
                End If
                resCmd = cmd

            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPunkt"), "SchnittpunktLineMitEbene")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Return resCmd
        End Function
        ''' <summary>
        ''' Creates a projected point from sFeatureID shifted by the Offset vector. The point is
        ''' evaluated and redrawn, then renamed either to CSVFeature.ID or to the next POINT ID, and
        ''' the cursor is left behind it.
        ''' </summary>
        Public Function OffsetPunkt(ByRef cmd As PCDLRN.Command, ByVal sFeatureID As String, ByVal Offset As Common.Math.WAI.Point, Optional IsUseCSVFeatureName As Boolean = False) As PCDLRN.Command
            Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPunkt"), "OffsetPunkt")
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent
                cmdParent.InsertionPointAfter(cmd)
                ' The input array has an empty first slot followed by the feature ID, the same
                ' layout the best-fit methods create by inserting an empty entry.
                Dim FeatureList = New String() {String.Empty, sFeatureID}
                cmd = cmdParent.Add(PCDLRN.OBTYPE.VIRT_OBJ_PROJECTED_PT_PL_VEC, True)

                cmd.Marked = True

                With cmd.FeatureCommand
                    ' This PLANE-counter ID is only provisional; it is overwritten below once the
                    ' point is evaluated.
                    .ID = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.PLANE)

                    .AddInputFeatures(FeatureList)

                    ' Offset indices 1, 2 and 3 carry the X, Y and Z components, e.g. Offset (0,
                    ' 0, 5) sets only the third slot to 5.
                    .SetInputOffset(1, Offset.X)
                    .SetInputOffset(2, Offset.Y)
                    .SetInputOffset(3, Offset.Z)

                    .Evaluate(PCDLRN.EVALUATION_TYPES.FindAll)
                End With
                cmd.ReDraw()

                If IsUseCSVFeatureName Then
                    cmd.ID = CSVFeature.ID
                Else
                    Dim strID As String = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)

                    cmd.ID = strID
                End If
                cmdParent.InsertionPointAfter(cmd)
                resCmd = cmd

            Catch ex As System.Exception
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            '-----------------------------------------------------------------------------------------

            Return resCmd
        End Function
        ''' <summary>
        ''' Constructs the symmetry point between two point features through Schreibe_CONST_FEATURE.
        ''' It then names the point either CSVFeature.ID or the next POINT ID, and returns it
        ''' without moving the insertion point.
        ''' </summary>
        Public Function SymmetriePunkt(ByRef cmd As PCDLRN.Command, ByVal sPunkt1 As String, ByVal sPunkt2 As String, Optional IsUseCSVFeatureName As Boolean = False) As PCDLRN.Command
            Dim sFuncName As String = String.Format("{0} - {1}", ("oConstPunkt"), "SymmetriePunkt")
            Dim resCmd As PCDLRN.Command = Nothing

            Try
                If cmd Is Nothing Then
                    Throw New System.Exception("cmd Is Nothing")
                End If

                Dim cmdParent As PCDLRN.Commands
                cmdParent = cmd.Parent
                cmdParent.InsertionPointAfter(cmd)
                Dim FeatureList = New String() {sPunkt1, sPunkt2}
                cmd = Schreibe_CONST_FEATURE(cmd, PCDLRN.OBTYPE.VIRT_OBJ_SYMMETRY_PT, FeatureList.ToList, CSVFeature.ArmAssignment, String.Empty, CSVFeature, Nothing, False)

                If IsUseCSVFeatureName Then
                    cmd.ID = CSVFeature.ID
                Else
                    Dim strID As String = GetID.GetNextID(CSVFeature, GetID.ENUM_GETNEXTID_TYPE.POINT)
                    cmd.ID = strID
                End If
                resCmd = cmd

            Catch ex As System.Exception
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            '-----------------------------------------------------------------------------------------

            Return resCmd
        End Function

    End Class

    ''' <summary>
    ''' Writes jump-label blocks around a feature in the part program and reports through a bindable
    ''' flag that such labels exist.
    ''' </summary>
    Public Class oLabel
        Implements INotifyPropertyChanged

        Protected _CSVFeature As ProcessINSFile.ClsCSVFeature

        Public Sub New(ByVal curCSVFeature As ProcessINSFile.ClsCSVFeature)
            Try
                _CSVFeature = curCSVFeature
            Catch ex As System.Exception
                Dim sFuncName As String = String.Format("{0} - {1}", ("oMove"), "Sub New()")
                MessageBox.Show(ex.Message, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End Sub

        Public Property CSVFeature() As ProcessINSFile.ClsCSVFeature
            Get
                Return _CSVFeature

            End Get
            Set(ByVal value As ProcessINSFile.ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property


        ''' <summary>
        ''' Backing field for the flag; it stays False until SchreibeLabels writes a label block.
        ''' </summary>
        Protected _IsFeatureLabelsPresentInPartProgram As Boolean
        ''' <summary>
        ''' The setter raises PropertyChanged on every assignment, even when the value is unchanged.
        ''' </summary>
        Public Property IsFeatureLabelsPresentInPartProgram As Boolean
            Get
                Return _IsFeatureLabelsPresentInPartProgram
            End Get
            Set
                _IsFeatureLabelsPresentInPartProgram = Value
                OnPropertyChanged("IsFeatureLabelsPresentInPartProgram")
            End Set
        End Property

        Public Property CurrentAlignment As PCDLRN.AlignCmnd
        ''' <summary>
        ''' Writes the label block that the feature's write mode asks for. For KeyNotSet and
        ''' DontWriteToPP the command comes back unchanged, and unlisted modes also leave it
        ''' unchanged. A Nothing Cmd fails on Parent inside the Try, so the method returns Nothing.
        ''' </summary>
        Public Function SchreibeLabels(ByRef Cmd As PCDLRN.Command) As PCDLRN.Command
            Dim resCmd As PCDLRN.Command = Nothing
            Dim sFuncName As String = String.Format("{0} - {1}()", ("oLabel"), NameOf(SchreibeLabels))

            Try
                Dim cmdParent As PCDLRN.Commands
                cmdParent = Cmd.Parent
                Select Case CSVFeature.IsWrittenAs.IsWrittenAS
                    Case ClsWriteMode.ENUM_WRITTEN_AS.KeyNotSet,
                         ClsWriteMode.ENUM_WRITTEN_AS.DontWriteToPP

                        'Do nothing
                        resCmd = Cmd

                    ' Example with ID "F1": labels F1_S and F1_SK are written, then
                    ' F1_ISMEASUREDFLIPPED if the vector flip mark is set. After those come F1_EK
                    ' and F1_E.
                    Case ClsWriteMode.ENUM_WRITTEN_AS.WriteCommentAndLabelCmdDblPt
                        Schreibe_Sprungmarke(Cmd, CSVFeature.ID & "_S", CSVFeature.ArmAssignment)
                        Schreibe_Sprungmarke(Cmd, CSVFeature.ID & "_SK", CSVFeature.ArmAssignment)
                        If CSVFeature.IsMarkedForFlipVector = True Then
                            Schreibe_Sprungmarke(Cmd, CSVFeature.ID & "_ISMEASUREDFLIPPED", CSVFeature.ArmAssignment)
                        End If

                        ' Records the command reached after the start labels, so the cursor can
                        ' return there after the end labels are written.
                        Dim cmdUidBegin As New ClsUID(Cmd)

                        Schreibe_Sprungmarke(Cmd, CSVFeature.ID & "_EK", CSVFeature.ArmAssignment)
                        Schreibe_Sprungmarke(Cmd, CSVFeature.ID & "_E", CSVFeature.ArmAssignment)

                        Dim cmdUidEnd As New ClsUID(Cmd)

                        cmdParent.InsertionPointAfter(Cmd)

                        ' Places the cursor behind the recorded start-group command instead of
                        ' after F1_E, so the caller's next commands are inserted between the start
                        ' and end labels.
                        Cmd = cmdUidBegin.FindCommandAndPositionCursorBehindIt

                        ' Setting the flag raises PropertyChanged for any listener bound to it.
                        IsFeatureLabelsPresentInPartProgram = True

                    Case Else
                        'Nothing
                End Select

                resCmd = Cmd

            Catch ex As System.Exception
                ' The feature name is appended so the failing feature can be identified from the
                ' message box.
                MessageBox.Show(ex.Message & vbNewLine & vbNewLine & CSVFeature.CSVFeatureName, sFuncName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Return resCmd

        End Function

        ''' <summary>
        ''' Overridable so derived classes can react to property changes; it raises the event with
        ''' the given property name.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    End Class

End Namespace
