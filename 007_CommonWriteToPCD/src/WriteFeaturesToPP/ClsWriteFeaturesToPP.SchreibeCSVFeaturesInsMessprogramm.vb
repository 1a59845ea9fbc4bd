' Writes imported CSV features and operations into the open measurement program as automation
' commands. The main routine walks the list of feature view models and, for each item, reports
' progress and positions the insertion cursor. It skips items that cannot or should not be
' written, then hands operations and features to their own writers. For each item written, it
' records on the view model where the command landed. It shares the class fields cmd, cmds, m_Pp,
' m_CSVFeaturesToWrite, m_AllCSVFeatures and m_ArmAssignment with the other writers of this class.
' Helpers check whether a set or operation holds marked features, show message boxes on the UI
' thread, and build a corner point from four measured features.
Imports System.Collections.ObjectModel
Imports System.Threading
Imports PCDLRN
Imports Common.ClsCompareVectorAndPoint
Imports Common.WriteToPCD.ClsWriteHelpFunc
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.BasisKlassen
Imports CSVConverter.Viewmodel.Base
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.VWLochmessung
Imports Common.PCDWrapper.ClsCommandWrapper
Imports Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP
Imports System.Windows
Imports Common.Localization
Imports Common.Localization.CSVKonverter.Resources

Namespace WriteFeaturesToPP
    Partial Public Class ClsWriteFeaturesToPP

#Region "Class level fields"

#End Region 'Class level fields

#Region "Module level constants"

        ''' <summary>
        ''' Class name that prefixes the method label used in trace lines and error-box captions.
        ''' </summary>
        Private Const ConstClassName As String = "ClsWriteFeaturesToPP"

#End Region 'Module level constants

#Region "Methods"

        ''' <summary>
        ''' Writes each entry of FeaturesToBeWrittenList at the current command.
        ''' RecentAddedCommandsList is replaced with a new collection that every processed feature
        ''' shares, so the caller can read back the commands added by this call. Cancellation is
        ''' polled before each item and again after each written item. Choosing Cancel in a
        ''' CAD-access warning returns at once. Any exception ends the loop and shows an error box,
        ''' so no exception reaches the caller.
        ''' </summary>
        Public Sub Schreibe_CSVFeaturesInsMessprogramm(FeaturesToBeWrittenList As List(Of ViewModelBase_Feature),
                                                       ByRef CSVFeaturesToWrite As ClsCSVFeatures,
                                                       ByRef curcmd As Command,
                                                       ByRef bElementeGruppieren As Boolean,
                                                       InsertAtSelectedPosition As Boolean,
                                                       AddFeaturesInMarkedIndexOrder As Boolean,
                                                       ByRef RecentAddedCommandsList As ObservableCollection(Of ClsCommandWrapper),
                                                       Optional progress As IProgress(Of ClsStatusBarInfo) = Nothing,
                                                       Optional cancellationToken As CancellationToken = Nothing)
            ' Label of the form "ClsWriteFeaturesToPP - Schreibe_CSVFeaturesInsMessprogramm", used
            ' for trace output and as the caption of the final error box.
            Dim methodeName As String = String.Format("{0} - {1}", ConstClassName, NameOf(Schreibe_CSVFeaturesInsMessprogramm))
            ' Incremented for every item that gets past the standard-part check, whether or not
            ' the item is then written.
            Dim anzahl_geschriebener_Features As Integer
            Dim s As String

            Try
                ' A fresh collection on every call, so commands from an earlier run are not
                ' carried over.
                RecentAddedCommandsList = New ObservableCollection(Of ClsCommandWrapper)

                ' The shared command field is seeded from curcmd only when it is still Nothing, so
                ' a cursor left by an earlier call is kept.
                If cmd Is Nothing Then
                    cmd = curcmd
                End If

                ' Stores the caller's grouping choice in the application settings.
                My.Settings.bGruppieren = bElementeGruppieren

                ' Both fields refer to the same object. HasOPRMarkedFeaturesToWrite resolves
                ' feature names through m_AllCSVFeatures.
                m_CSVFeaturesToWrite = CSVFeaturesToWrite
                m_AllCSVFeatures = CSVFeaturesToWrite

                ' The arm is taken from the program's current arm only when the import itself does
                ' not assign the arm environment. A current arm other than 1 or 2 leaves
                ' m_ArmAssignment as it was.
                If Not m_AllCSVFeatures.CSVSettings.IsAssignArmEnvironmentDuringImport Then
                    Select Case m_Pp.CurrentArm
                        Case 1
                            m_ArmAssignment = ENUM_ARMASSIGNMENT.arm1
                        Case 2
                            m_ArmAssignment = ENUM_ARMASSIGNMENT.arm2
                    End Select
                End If

                ' Reads the RMeasMode setting by evaluating a GetSetting expression through the
                ' current command; the two meanings are noted below.
                Dim rMeasModeValue As Object = cmd.SolveExpression("GetSetting(""RMeasMode"")")
                ' rMeasModeValue = 2: alle Messungen steuerungsinitiert
                ' rMeasModeValue = 1: alle Messungen wieder "live" durch den Benutzer

                m_CSVFeaturesToWrite.allNotYetSupportedFeaturesAndOperations = m_CSVFeaturesToWrite.AllCSVFeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsFeatureSupported = False).ToList
                ' Items that are marked, not yet in the program and whose vector point is not yet
                ' present. The Count of this list decides whether a CAD-access warning offers to
                ' continue.
                Dim Local_CSVFeaturesAndOperationToWrite As List(Of ICSVFeature) = CSVFeaturesToWrite.AllCSVFeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsMarkedForWriteIt = True AndAlso
                                                                                                                                                          x.IsAlreadyPresentInPP = False AndAlso
                                                                                                                                                          x.IsVectorPointAlreadyPresentInPP = False).ToList

                ' Makes sure a coordinate system named "WKS" exists before any feature is written,
                ' using the Firma value from the CSV settings.
                Common.WriteToPCD.WriteFeaturesToPP.Schreibe_DMISLikeToPP.SchreibeAusrichtung.WKSIfNotYetPresent(cmd, "WKS", CSVFeaturesToWrite.CSVSettings.Firma)

                ' Reorders only the local list, by the index in which the items were marked.
                If AddFeaturesInMarkedIndexOrder Then
                    Local_CSVFeaturesAndOperationToWrite = Local_CSVFeaturesAndOperationToWrite.OrderBy(Function(x) x.IndexInMarkedItems).ToList
                End If

                ' One status object is reused for all items; only its value and texts change per
                ' item. The bar maximum is the length of the list passed in.
                Dim StatusbarInfo As New ClsStatusBarInfo With {
                   .MessageFix = CSVFeaturesToWrite.Localize.Activity.Activity_WritingAutomationCommandsFor,
                    .PGBMaximum = FeaturesToBeWrittenList.Count,
                    .ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.primaryProgressbar
                }
                Dim ItemsToWorkCount As Integer = FeaturesToBeWrittenList.Count

                For Each item In FeaturesToBeWrittenList
                    Dim Feature_or_Operation As ICSVFeature = item.FeatureOrOperation
                    Dim bOPRWritten As Boolean = False
                    ' The position comes from a search of the list, not from a counter. If the
                    ' same view model appears twice, both iterations get the first position.
                    Dim PositionInList As Integer = FeaturesToBeWrittenList.IndexOf(item)

                    ' Every feature gets the same collection, so the commands it adds end up in
                    ' the caller's list.
                    Feature_or_Operation.RecentAddedCommandsList = RecentAddedCommandsList

                    ' One-based counter. For the third of ten items, x_Value is 3 and the bar text
                    ' reads "3" followed by the localized "of" and "10".
                    Dim x_Value As Integer = PositionInList + 1
                    StatusbarInfo.Value = x_Value ' The Progressbar uses the property "Value" as its value of the progress absolut! The progress reporter will recalculate it to % progress, so don't do it on your side!
                    StatusbarInfo.AnyKindOfObject = Feature_or_Operation
                    StatusbarInfo.ProgressbarOne.Text = String.Format("{0} {1} {2}", x_Value, ResourceCSVConverter.Activity_Of, ItemsToWorkCount)
                    StatusbarInfo.Hauptaktivität = String.Format("{0} {1}", StatusbarInfo.MessageFix, Feature_or_Operation.ID)
                    StatusbarInfo.ReportProgressInPercentage(progress, x_Value, ItemsToWorkCount, False)

                    ' A token equal to Nothing is the default token and is not polled. Exit For
                    ' ends the run normally, without the error box.
                    If Not cancellationToken = Nothing Then
                        If cancellationToken.IsCancellationRequested Then
                            Exit For
                        End If
                    End If

                    ' Ensure that the cursor will really be moved to the end of the PP not based on the current selected command,
                    ' instead move it to the end of the command list
                    If InsertAtSelectedPosition Then
                        ' Recomputed for every item because each write moves the current command.
                        ' The returned command becomes the anchor for this item's insertion.
                        cmd = PositionCursor.BasedOnSettings(cmds, CSVFeaturesToWrite.CSVSettings, PositionCursor.ENUM_FOR.add)
                    End If

                    ' The write mode is derived from the underlying feature and the current
                    ' command, then stored on the feature. The auto-move type comes from
                    ' IsMoveAfter: True gives AfterEnd, False gives BeforeStart.
                    Dim CSVFeature_or_CSVOperation As ClsCSVFeature = Feature_or_Operation.GetCSVFeature
                    Dim WriteMode As New ClsWriteMode(CSVFeature_or_CSVOperation, cmd)
                    CSVFeature_or_CSVOperation.IsWrittenAs = WriteMode
                    CSVFeature_or_CSVOperation.AutoMoveType = If(My.Settings.IsMoveAfter, ENUM_AUTOMOVE.AfterEnd, ENUM_AUTOMOVE.BeforeStart)
                    CSVFeature_or_CSVOperation.AutoMoveDistance = My.Settings.MoveDistance

                    ' Cleared first, so a failure flag from an earlier run does not survive a
                    ' successful write.
                    item.IsFeatureCouldNotBeWritten = False

                    ' A vdaSPS standard part is skipped when its write mode is one of the three
                    ' "nothing" values. In that case the failure flag is set, and the reason text
                    ' is filled in only when Localize is available. Other standard-part types and
                    ' other write modes fall through to normal writing.
                    If CSVFeature_or_CSVOperation.Normteil IsNot Nothing Then
                        Select Case CSVFeature_or_CSVOperation.Normteil.Typ
                            Case NORMTEILTYP.vdaSPS
                                Select Case WriteMode.IsWrittenAS
                                    Case ClsWriteMode.ENUM_WRITTEN_AS.nothingPMP, ClsWriteMode.ENUM_WRITTEN_AS.nothingCMD, ClsWriteMode.ENUM_WRITTEN_AS.nothing
                                        If Debugger.IsAttached Then Debugger.Break()
                                        If Localize IsNot Nothing Then
                                            item.ReasonWhyFeatureCouldNotBeWritten = String.Format("{0} - {1} ({2})", WriteMode.IsWrittenAS, ResourceCSVConverter.TheAssignedNormteilTypIsNotSupported_ToolTip, NORMTEILTYP.vdaSPS)
                                        End If
                                        item.IsFeatureCouldNotBeWritten = True
                                        Continue For
                                End Select
                        End Select
                    End If
                    ' Per-item working variables are reset so nothing leaks from the previous
                    ' iteration.
                    s = String.Empty
                    Dim CSVOperation As CSV_OPR = Nothing
                    Dim CSVFeature As ClsCSVFeature = Nothing

                    anzahl_geschriebener_Features += 1

                    ' Only items marked for writing and not selected as an alignment or
                    ' Einstellpunkt are written. Other items pass through having only been
                    ' counted.
                    If item.IsMarkedForWriteIt AndAlso Feature_or_Operation.IsSelectedAsAlignmentOrEinstellpunkt = False Then

                        ' Copies the mark onto the underlying feature object, which the writers
                        ' read.
                        item.FeatureOrOperation.IsMarkedForWriteIt = True

                        ' Operation branch. A True result from Schreibe_OPR makes the item
                        ' eligible for the registration step below.
                        CSVOperation = TryCast(Feature_or_Operation, CSV_OPR)
                        If CSVOperation IsNot Nothing Then
                            If SchreibeOprFeature.Schreibe_OPR(item, CSVOperation, cmd, False, StatusbarInfo, progress) = True Then
                                bOPRWritten = True
                            End If
                            'Prüfen, ob Featurepunkte eines Lochmusters nicht ausgewertet werden können
                            If CSVOperation.CSVFeature.Hitpattern IsNot Nothing Then
                                ' After an operation is written, a hit pattern whose measurement
                                ' object reports errors while accessing CAD makes the user decide
                                ' whether to go on.
                                Dim VWLochMessung As ClsVWLochMessung = CSVOperation.CSVFeature.Hitpattern.VWLochMessung
                                If VWLochMessung IsNot Nothing Then
                                    If VWLochMessung.MP IsNot Nothing AndAlso VWLochMessung.MP.HasErrorsDuringAccessCAD Then
                                        Dim sError As String = String.Empty
                                        Dim sCaption As String = String.Empty
                                        Dim sQuestion As String = String.Empty
                                        Dim myLocalize As CSVConverterView.ViewModel.LocalizeCSV
                                        ' Localized texts come from the application resource
                                        ' "AppLocalize". If it is not found, the message, caption
                                        ' and question stay empty strings.
                                        myLocalize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), CSVConverterView.ViewModel.LocalizeCSV)

                                        If myLocalize IsNot Nothing Then
                                            sError = String.Format("{0}:{1}{1}{2}", myLocalize.Message.Error_FeatureCannotBeWritten, Environment.NewLine, CSVOperation.CSVFeature.CSVFeatureName)
                                            sCaption = myLocalize.Message.Caption_ErrorDuringImport
                                            sQuestion = myLocalize.Message.Question_DoYouWantToContinue
                                        End If

                                        ' The continue question is offered only while more items
                                        ' follow. With four items in the local list, item 2 gets a
                                        ' Yes/No/Cancel box and item 4 only an OK box. Cancel
                                        ' returns from the whole method; Yes and No both carry on.
                                        If x_Value < Local_CSVFeaturesAndOperationToWrite.Count Then
                                            sError = String.Format("{0}{2}{2}{1}", sError, sQuestion, Environment.NewLine)
                                            Dim YesNoCancel As MessageBoxResult = ShowCustomMessageBoxOnUIThread(sError, sCaption, MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)
                                            If YesNoCancel = MessageBoxResult.Cancel Then
                                                Return
                                            End If
                                        Else
                                            ShowCustomMessageBoxOnUIThread(sError, sCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Feature branch, checked independently of the operation branch.
                        ' Unsupported features are skipped without setting the failure flag. A
                        ' False result from Schreibe_CSVFeature moves on to the next item,
                        ' bypassing registration and the cancellation check below.
                        CSVFeature = TryCast(Feature_or_Operation, ClsCSVFeature)
                        If CSVFeature IsNot Nothing Then
                            If CSVFeature.IsFeatureSupported Then
                                If SchreibeCSVFeature.Schreibe_CSVFeature(item, CSVFeature, cmd, False, StatusbarInfo, progress) = False Then
                                    Continue For
                                Else
                                    ' The same CAD-access warning as in the operation branch,
                                    ' raised here only after the feature itself was written
                                    ' successfully.
                                    If CSVFeature.Hitpattern IsNot Nothing Then
                                        Dim VWLochMessung As ClsVWLochMessung = CSVFeature.Hitpattern.VWLochMessung
                                        If VWLochMessung IsNot Nothing Then
                                            If VWLochMessung.MP IsNot Nothing Then
                                                If VWLochMessung.MP.HasErrorsDuringAccessCAD Then
                                                    Dim sError As String = String.Empty
                                                    Dim sCaption As String = String.Empty
                                                    Dim sQuestion As String = String.Empty
                                                    Dim myLocalize As CSVConverterView.ViewModel.LocalizeCSV
                                                    myLocalize = TryCast(System.Windows.Application.Current.TryFindResource("AppLocalize"), CSVConverterView.ViewModel.LocalizeCSV)

                                                    If myLocalize IsNot Nothing Then
                                                        sError = String.Format("{0}:{1}{1}{2}", myLocalize.Message.Error_FeatureCannotBeWritten, Environment.NewLine, CSVFeature.CSVFeatureName)
                                                        sCaption = myLocalize.Message.Caption_ErrorDuringImport
                                                        sQuestion = myLocalize.Message.Question_DoYouWantToContinue
                                                    End If

                                                    If x_Value < Local_CSVFeaturesAndOperationToWrite.Count Then
                                                        sError = String.Format("{0}{2}{2}{1}", sError, sQuestion, Environment.NewLine)
                                                        Dim YesNoCancel As MessageBoxResult = ShowCustomMessageBoxOnUIThread(sError, sCaption, MessageBoxButton.YesNoCancel, MessageBoxImage.Warning)
                                                        If YesNoCancel = MessageBoxResult.Cancel Then
                                                            Return
                                                        End If
                                                    Else
                                                        ShowCustomMessageBoxOnUIThread(sError, sCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The same flag serves features and operations, so one
                                    ' registration block handles both.
                                    bOPRWritten = True
                                    Trace.WriteLine(String.Format("{0}  Feature {1} was written", methodeName, CSVFeature.ID))
                                End If
                            End If
                        End If

                        ' Registration: the view model is marked as fully present. Its command is
                        ' then looked up in cmds by the view model's ID, and its location is
                        ' stored.
                        If bOPRWritten Then
                            Dim ListCSVfeature As ViewModelBase_Feature = FeaturesToBeWrittenList.Item(PositionInList)
                            ListCSVfeature.IsAlreadyPresentInPP = True
                            ListCSVfeature.IsAlreadyPresentPartially = False
                            Dim Command As Command = cmds.Item(ListCSVfeature.ID)
                            If Command IsNot Nothing Then
                                ' The program file path is taken from the FullName of the
                                ' command's parent's parent.
                                ListCSVfeature.FileInfoPP = New System.IO.FileInfo(Command.Parent.Parent.FullName)
                                Try
                                    ' A failure of IndexOf is swallowed, leaving IndexInPP at its
                                    ' previous value while the remaining registration still runs.
                                    Dim PgIndexOf As Integer = cmds.IndexOf(Command)
                                    ListCSVfeature.IndexInPP = PgIndexOf
                                Catch ex As Exception

                                End Try
                                ' The UID is built from the command together with the command
                                ' collection.
                                ListCSVfeature.UidPCDCmd = New ClsUID(Command, cmds)
                            End If
                        End If

                        ' A cancellation seen after an item was written ends the method before the
                        ' next item starts.
                        If Not cancellationToken = Nothing Then
                            If cancellationToken.IsCancellationRequested Then
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Any unexpected failure aborts the remaining items. Items already written keep
                ' their registration.
                MessageBox.Show(ex.Message, methodeName, MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Shows a message box on the UI thread. It shows directly when there is no application or
        ''' dispatcher, or when already on that thread. Otherwise Invoke blocks the worker until the
        ''' user answers and then returns the button pressed.
        ''' </summary>
        Private Shared Function ShowCustomMessageBoxOnUIThread(message As String, caption As String, buttons As MessageBoxButton, image As MessageBoxImage) As MessageBoxResult
            ' Get the active UI thread Dispatcher.
            Dim myDispatcher As System.Windows.Threading.Dispatcher = System.Windows.Application.Current?.Dispatcher
            If myDispatcher Is Nothing OrElse myDispatcher.CheckAccess() Then
                Return MessageBox.Show(message, caption, buttons, image)
            End If

            Return myDispatcher.Invoke(Function() MessageBox.Show(message, caption, buttons, image))
        End Function

        ''' <summary>
        ''' Returns True when any feature of the set is marked, after first unmarking every
        ''' unsupported feature. The loop always runs to the end so that every unsupported feature
        ''' is unmarked. On an exception, the result set so far is returned.
        ''' </summary>
        Private Function HasSETMarkedFeaturesToWrite(ByRef curSet As CSV_SET) As Boolean
            HasSETMarkedFeaturesToWrite = False

            Try
                For Each oFeature As ClsCSVFeature In curSet.Features
                    If oFeature.IsFeatureSupported = False Then
                        oFeature.IsMarkedForWriteIt = False
                    End If
                    If oFeature.IsMarkedForWriteIt Then
                        HasSETMarkedFeaturesToWrite = True
                    End If
                Next
            Catch ex As Exception
                GenericExeptionMessage(ex, "HasSETMarkedFeaturesToWrite")
            End Try
        End Function
        ''' <summary>
        ''' For VWG_EDGE operations, the features held in the pairs are checked, except those with
        ''' the corner-plane role. Other operations resolve each feature name through
        ''' m_AllCSVFeatures, and names that are not found are ignored. The function returns True at
        ''' the first marked feature. On error it shows a warning with the operation name and
        ''' returns the value reached so far.
        ''' </summary>
        Public Shared Function HasOPRMarkedFeaturesToWrite(ByRef curOpr As CSV_OPR) As Boolean
            HasOPRMarkedFeaturesToWrite = False
            Try
                Dim key As String

                key = curOpr.OperationType

                Select Case key
                    Case "VWG_EDGE"
                        For Each p As oPair In curOpr.Pairs
                            Select Case p.RoleName
                                ' Corner-plane pairs never count as marked features.
                                Case "VWG_CORNER_PLN"

                                Case Else
                                    If p.CSVFeature.IsMarkedForWriteIt Then
                                        HasOPRMarkedFeaturesToWrite = True
                                        Exit Function
                                    End If
                            End Select
                        Next

                    Case Else
                        For Each f As String In curOpr.Features
                            Dim pf As ClsCSVFeature = m_AllCSVFeatures.FindCSVFeatureByName(f)
                            If pf IsNot Nothing Then
                                If pf.IsMarkedForWriteIt Then
                                    HasOPRMarkedFeaturesToWrite = True
                                    Exit Function
                                End If
                            End If
                        Next
                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & vbCrLf & curOpr.Name, "ClsWriteFeaturesToPP - HasOPRMarkedFeaturesToWrite()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Builds a corner point from four measured features. It writes all four and takes the
        ''' normals of items 2 and 3 as the two plane normals. It then adds a line constructed from
        ''' those planes and a point command that references the line and the corner's own plane.
        ''' With any count other than four, only the comment lines for item 0 are written.
        ''' </summary>
        Public Sub SchreibenDerFünfCornerpunktElemente(RMeasFeatures As PMPFeatures, Cornerpunkt As PMPFeature)
            Try
                Dim plFeature1 As PMPFeature = New PMPFeature
                Dim plFeature2 As PMPFeature = New PMPFeature
                ' Comment lines for item 0 are written whatever the count.
                SchreibeKommentarZeilenCornerpunkt(RMeasFeatures.Item(0))
                If RMeasFeatures.Count = 4 Then
                    ' Each following item is written before three fields of the previous item's
                    ' command are set to 0 through cmd.PutText keyed by that item's ID, so this
                    ' order has to stay.
                    SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(0), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(1), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    cmd.PutText(RMeasFeatures.Item(0).ID, CType(524, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(0).ID, CType(525, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(0).ID, CType(526, ENUM_FIELD_TYPES), 0)
                    SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(2), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    cmd.PutText(RMeasFeatures.Item(1).ID, CType(524, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(1).ID, CType(525, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(1).ID, CType(526, ENUM_FIELD_TYPES), 0)
                    ' Only items 2 and 3, the two planes, get a comment line and a quality
                    ' criterion; items 0 and 1 do not.
                    SchreibeKommentareZeile(RMeasFeatures.Item(2), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(2), myAUDIPlanProperties.ZweiarmProgrammJaNein, False)
                    SchreibeAutoElementKoordinatenUndVektor(RMeasFeatures.Item(3), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    cmd.PutText(RMeasFeatures.Item(2).ID, CType(524, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(2).ID, CType(525, ENUM_FIELD_TYPES), 0)
                    cmd.PutText(RMeasFeatures.Item(2).ID, CType(526, ENUM_FIELD_TYPES), 0)
                    cmd.ReDraw()
                    SchreibeKommentareZeile(RMeasFeatures.Item(3), myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    SchreibeZugehörendesQualitätskriterium(RMeasFeatures.Item(3), myAUDIPlanProperties.ZweiarmProgrammJaNein, False)
                    Dim NormalVektorPlane1 As New Common.Math.WAI.Vektor3
                    Dim NormalVektorPlane2 As New Common.Math.WAI.Vektor3
                    Dim NormalVektorCornerpoint As New Common.Math.WAI.Vektor3
                    ' The corner normal is the cross product of the two plane normals in this
                    ' order. For example, (1,0,0) × (0,1,0) gives (0,0,1). Swapping the planes
                    ' flips the sign, and parallel planes give a zero vector.
                    NormalVektorPlane1.I = RMeasFeatures.Item(2).XVec
                    NormalVektorPlane1.J = RMeasFeatures.Item(2).YVec
                    NormalVektorPlane1.K = RMeasFeatures.Item(2).ZVec
                    NormalVektorPlane2.I = RMeasFeatures.Item(3).XVec
                    NormalVektorPlane2.J = RMeasFeatures.Item(3).YVec
                    NormalVektorPlane2.K = RMeasFeatures.Item(3).ZVec
                    NormalVektorCornerpoint = Common.Math.WAI.Structures.Vektor3.Cross(NormalVektorPlane1, NormalVektorPlane2)
                    With Cornerpunkt
                        .XVec = NormalVektorCornerpoint.I
                        .YVec = NormalVektorCornerpoint.J
                        .ZVec = NormalVektorCornerpoint.K
                    End With
                    ' Dependent plane elements for both planes are written before the line that
                    ' refers to them is created.
                    SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(2))
                    SchreibeAbhängigeEbeneImElement(RMeasFeatures.Item(3))
                    ' Each added command becomes cmd, so the next insertion follows directly after
                    ' it.
                    cmds.InsertionPointAfter(cmd)
                    cmd = cmds.Add(CType(546, OBTYPE), True)
                    cmd.Marked = True
                    With cmd
                        ' The line is identified as "LINE_" plus the corner ID. It references its
                        ' two planes by the names "PLANE_" plus the IDs of items 2 and 3.
                        .ID = "LINE_" & Cornerpunkt.ID
                        .PutText("PLANE_" & RMeasFeatures.Item(2).ID, CType(3, ENUM_FIELD_TYPES), 1)
                        .PutText("PLANE_" & RMeasFeatures.Item(3).ID, CType(3, ENUM_FIELD_TYPES), 2)
                        .SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)
                        .SetToggleString(1, CType(50, ENUM_FIELD_TYPES), 0)
                        .SetToggleString(1, CType(794, ENUM_FIELD_TYPES), 0)
                        .ReDraw()
                    End With

                    ' Writes the corner's own dependent plane, which the point command references
                    ' below as "PLANE_" plus the corner ID.
                    SchreibeAbhängigeEbeneImElement(Cornerpunkt)

                    cmds.InsertionPointAfter(cmd)
                    ' The point command takes the corner's ID. Its vector is the cross product
                    ' stored on Cornerpunkt above, and its position is Cornerpunkt's own
                    ' coordinates.
                    cmd = cmds.Add(CType(515, OBTYPE), True)
                    cmd.Marked = True
                    cmd.ID = Cornerpunkt.ID
                    'Messwert im Orientierungsbildschirm nicht anzeigen
                    cmd.SetToggleString(1, CType(43, ENUM_FIELD_TYPES), 0)
                    'Normalvektor des Basiselements
                    With cmd.FeatureCommand
                        .PutVector(CType(1, FVECTOR_TYPES), CType(100, FDATA_DATASET),
                                   Cornerpunkt.XVec, Cornerpunkt.YVec, Cornerpunkt.ZVec)
                        .PutPoint(CType(0, FPOINT_TYPES), CType(100, FDATA_DATASET),
                                  Cornerpunkt.XVal, Cornerpunkt.YVal, Cornerpunkt.ZVal)
                    End With
                    ' References the line and the plane created just above by name, and sets the
                    ' same three toggles as the line.
                    cmd.PutText("LINE_" & Cornerpunkt.ID, CType(3, ENUM_FIELD_TYPES), 1)
                    cmd.PutText("PLANE_" & Cornerpunkt.ID, CType(3, ENUM_FIELD_TYPES), 2)
                    cmd.SetToggleString(1, CType(39, ENUM_FIELD_TYPES), 0)          'set toggle to goto "ask if GOTO should be executed"
                    cmd.SetToggleString(1, CType(50, ENUM_FIELD_TYPES), 0)     'set toggle to lowercase "(lowercase == all letters uppercase or not)?"
                    cmd.SetToggleString(1, CType(794, ENUM_FIELD_TYPES), 0)      'set toggle to reclen  'to log or not to log ?"
                    cmd.ReDraw()
                    ' The corner point gets its own comment line and quality criterion, as the two
                    ' planes did.
                    SchreibeKommentareZeile(Cornerpunkt, myAUDIPlanProperties.ZweiarmProgrammJaNein)
                    SchreibeZugehörendesQualitätskriterium(Cornerpunkt, myAUDIPlanProperties.ZweiarmProgrammJaNein, False)
                End If
            Catch ex As Exception
                ' Errors are reported with the method name. Commands added before the failure stay
                ' in the program.
                GenericExeptionMessage(ex, "SchreibenDerFünfCornerpunktElemente")
            End Try
        End Sub

#End Region 'Methods

    End Class
End Namespace
