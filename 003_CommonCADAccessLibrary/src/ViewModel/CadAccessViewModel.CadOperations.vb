' Command handlers that query the CAD model of the current part program: they intersect a line or
' a plane through the selected feature with the CAD, or slice the CAD by a plane, either over all
' CAD or by collection type. Each handler follows the same path. A missing PCDFeatureView raises
' an error that is shown in a message box, a missing PP ends the handler silently, and Me.Cad is
' reloaded from PP before any CAD call. Inputs come from PCDFeatureView and from CurrentView cast
' to the matching operation view. Results land in ProjectedPointView, CadHandleView or the
' polyline collection views for binding. Long CAD calls run under a wait cursor that is reset to
' the arrow on success and in the catch block.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports Common.PCDWrapper
Imports Common.CADAccessLibrary.Old_Cad_Access
Imports Common.CADAccessLibrary.View
Imports Common.CADAccessLibrary.View.Old_Cad_Access
Imports Common.PCDConnect.ViewModel
Imports Common.WpfCustomControlLib
Imports Common.Math.WAI
Imports PCDLRN
Imports CommunityToolkit.Diagnostics

Namespace ViewModel
    Partial Public Class CadAccessViewModel
        Implements INotifyPropertyChanged

        ' Command_CADIntersectLine
        Private Sub Command_CADIntersectLine_Execute()
            Try
                ' A missing feature is an error and is reported by the catch block below, while a
                ' missing part program only ends the command without any message.
                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception($"Me.PCDFeatureView Is Nothing")
                End If

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                ' Me.Cad is refreshed on every run, so the handler always works on the model that
                ' PP returns now and not on one kept from an earlier command.
                Me.Cad = Me.PP.CadModel()
                ' An empty handle is created, passed as the last argument of CADIntersectLine, and
                ' wrapped in CadHandleView both before and after the call.
                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                Me.CadHandleView = New CadHandleView(ICadHandle)
                ' A fresh ProjectedPointView is created each run so values from the previous
                ' intersection are not shown; its X to K properties are passed in the result
                ' positions of the CAD call.
                Me.ProjectedPointView = New PCDFeatureView()

                ' Shows the inputs only when IsShowMessage is set. Positions use 3 decimals and
                ' vector components use 6, each padded to 12 characters, so X = 12.5 shows as "
                ' 12.500". Only OK is offered, so the user cannot cancel here.
                If Me.IsShowMessage Then
                    MessageBox.Show("X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                                    vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                                    vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                                    vbNewLine & vbNewLine & "I = " & String.Format("{0:F6}", Me.PCDFeatureView.I).PadLeft(12) &
                                    vbNewLine & "J = " & String.Format("{0:F6}", Me.PCDFeatureView.J).PadLeft(12) &
                                    vbNewLine & "K = " & String.Format("{0:F6}", Me.PCDFeatureView.K).PadLeft(12) &
                                    vbNewLine & vbNewLine & Me.SelectedGeometryFilter.ToString &
                                    vbNewLine & Me.SelectedCadVectorOption.ToString &
                                    vbNewLine & Me.SelectedCadSurfaceBoundaryOption.ToString &
                                    vbNewLine & Me.SelectedCadLineIntersectFlag.ToString,
                                    "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If

                ' Argument order is the feature's point and vector, then the geometry filter,
                ' vector option, surface boundary option and line intersect flag, then
                ' ProjectedPointView's six coordinates and the handle last.
                Dim ENUM_CAD_RESULT As ENUM_CAD_RESULT = Me.Cad.CADIntersectLine(Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z, Me.PCDFeatureView.I, Me.PCDFeatureView.J, Me.PCDFeatureView.K, Me.SelectedGeometryFilter, Me.SelectedCadVectorOption, Me.SelectedCadSurfaceBoundaryOption, Me.SelectedCadLineIntersectFlag, Me.ProjectedPointView.X, Me.ProjectedPointView.Y, Me.ProjectedPointView.Z, Me.ProjectedPointView.I, Me.ProjectedPointView.J, Me.ProjectedPointView.K, ICadHandle)
                ' The result is kept as the enum value for code that tests it and as text for
                ' display.
                Me.ProjectedPointView.CADResult = ENUM_CAD_RESULT
                Me.ProjectedPointView.Result = ENUM_CAD_RESULT.ToString
                ' The name is derived from the feature, so a feature named PNT1 yields
                ' INTERSECT_POINT_PNT1.
                Me.ProjectedPointView.Name = "INTERSECT_POINT_" & Me.PCDFeatureView.Name
                ' CadHandleView is rebuilt after the call so the view wraps the handle as it
                ' stands once CADIntersectLine has run.
                Me.CadHandleView = New CadHandleView(ICadHandle)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADIntersectLine()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ' Command_CADIntersectPlane
        Private Sub Command_CADIntersectPlane_Execute()
            Try
                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception($"Me.PCDFeatureView Is Nothing")
                End If

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                Me.Cad = Me.PP.CadModel()
                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                Me.CadHandleView = New CadHandleView(ICadHandle)
                Me.ProjectedPointView = New PCDFeatureView()

                ' Unlike the line handler, this confirmation offers Cancel. It lists only the
                ' position and three options, because CADIntersectPlane takes no line intersect
                ' flag.
                If Me.IsShowMessage Then
                    If MessageBox.Show("X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                                    vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                                    vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                                    vbNewLine & vbNewLine & Me.SelectedGeometryFilter.ToString &
                                    vbNewLine & Me.SelectedCadVectorOption.ToString &
                                    vbNewLine & Me.SelectedCadSurfaceBoundaryOption.ToString &
                                    vbNewLine,
                                    "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then
                        ' A cancel leaves ProjectedPointView and CadHandleView already reset to
                        ' empty objects from the lines above.
                        Exit Sub
                    End If
                End If

                ' The arguments match the line intersection except that the intersect flag is
                ' absent; the feature's I, J and K are still passed after X, Y and Z.
                Dim ENUM_CAD_RESULT As ENUM_CAD_RESULT = Me.Cad.CADIntersectPlane(Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z, Me.PCDFeatureView.I, Me.PCDFeatureView.J, Me.PCDFeatureView.K, Me.SelectedGeometryFilter, Me.SelectedCadVectorOption, Me.SelectedCadSurfaceBoundaryOption, Me.ProjectedPointView.X, Me.ProjectedPointView.Y, Me.ProjectedPointView.Z, Me.ProjectedPointView.I, Me.ProjectedPointView.J, Me.ProjectedPointView.K, ICadHandle)
                Me.ProjectedPointView.CADResult = ENUM_CAD_RESULT
                Me.ProjectedPointView.Result = ENUM_CAD_RESULT.ToString
                ' For a feature named PNT1 this gives INTERSECT_PLANE_PNT1.
                Me.ProjectedPointView.Name = "INTERSECT_PLANE_" & Me.PCDFeatureView.Name
                Me.CadHandleView = New CadHandleView(ICadHandle)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADIntersectPlane()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ' Command_CADSlice
        Private Sub Command_CADSlice_Execute()
            Try
                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception($"Me.PCDFeatureView Is Nothing")
                End If

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                Me.Cad = Me.PP.CadModel()
                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                ' Slicing returns polylines rather than a single entity, so CadHandleView is
                ' cleared.
                Me.CadHandleView = Nothing

                ' The slice direction comes from GetSectionCutVector and not from the feature's I,
                ' J and K, which is why the message shows Direction's components.
                Dim Direction As Vektor3 = Me.PCDFeatureView.GetSectionCutVector
                ' The tolerance is read from CurrentView cast to the slice operation view, so the
                ' command relies on that view being the one currently shown.
                Dim OperationCADSliceView As OperationCADSliceView = TryCast(Me.CurrentView, OperationCADSliceView)

                ' This confirmation is shown regardless of IsShowMessage and has only OK, so the
                ' slice always follows.
                MessageBox.Show("X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                vbNewLine & vbNewLine & "I = " & String.Format("{0:F6}", Direction.I).PadLeft(12) &
                vbNewLine & "J = " & String.Format("{0:F6}", Direction.J).PadLeft(12) &
                vbNewLine & "K = " & String.Format("{0:F6}", Direction.K).PadLeft(12) &
                vbNewLine & vbNewLine & "Tolerance = " & String.Format("{0:F3}", OperationCADSliceView.Tolerance) &
                vbNewLine,
                "Current Parameter", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                ' The wait cursor covers the CAD slice and the wrapping below; if either throws,
                ' the catch block restores the arrow.
                SwitchCursor(Cursors.Wait)

                Dim CadPolyLinesOnSurface_ As PCDLRN.CadPolyLinesOnSurface = Me.Cad.CADSlice(Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z,
                                                                                             Direction.I, Direction.J, Direction.K, OperationCADSliceView.Tolerance)

                ' The wrapper receives the raw polylines and Nothing as its second argument.
                ' Because the ObservableCollection constructor enumerates it, the wrapper must
                ' yield ClsWrapperCADPolyLineOnSurface items.
                Dim MyClsWrapperCADPolyLinesOnSurface As New ClsWrapperCADPolyLinesOnSurface(CadPolyLinesOnSurface_, Nothing)

                Dim MyObservableCollection As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(MyClsWrapperCADPolyLinesOnSurface)
                ' For an ObservableCollection, WPF's default view is a ListCollectionView, and
                ' that view is what the list binds to.
                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(MyObservableCollection), ListCollectionView)

                SwitchCursor(Cursors.Arrow)

                ' The detail view is built from the raw polylines, the CAD settings and the
                ' feature's command after the cursor is back to the arrow.
                Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(CadPolyLinesOnSurface_, Me.CADSettingsView, Me.PCDFeatureView.Cmd)
            Catch ex As Exception
                SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, "CADAccessViewModel - Command_CADSlice()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ' Command_CADCollectionSlice
        Private Sub Command_CADCollectionSlice_Execute()
            ' This caption, formed from the class constant and the command name, becomes the title
            ' of the error message in the catch block.
            Dim MyPleaseWaitMessage As String = $"{ConstClassName} - {NameOf(Command_CADCollectionSlice)}"

            Try
                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception($"Me.PCDFeatureView Is Nothing")
                End If

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                Me.Cad = Me.PP.CadModel()
                ' ClearAllLists runs right after the model refresh and before the confirmation, so
                ' it has already run even if the user then cancels.
                ClearAllLists()

                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                Me.CadHandleView = Nothing

                Dim Direction As Vektor3 = Me.PCDFeatureView.GetSectionCutVector
                Dim OperationCADCollectionSliceView As OperationCADCollectionSliceView = TryCast(Me.CurrentView, OperationCADCollectionSliceView)
                Dim MyCADTypeString As String = OperationCADCollectionSliceView.SelectedCADType.ToString
                ' The format "{0}{1}{1}" writes the type followed by two line breaks, leaving a
                ' blank line between the type and the coordinates.
                If MessageBox.Show("CadType   = " & String.Format("{0}{1}{1}", MyCADTypeString, vbNewLine) &
                    "X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                    vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                    vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                    vbNewLine & vbNewLine & "I = " & String.Format("{0:F6}", Direction.I).PadLeft(12) &
                    vbNewLine & "J = " & String.Format("{0:F6}", Direction.J).PadLeft(12) &
                    vbNewLine & "K = " & String.Format("{0:F6}", Direction.K).PadLeft(12) &
                    vbNewLine & vbNewLine & "Tolerance = " & String.Format("{0:F3}", OperationCADCollectionSliceView.Tolerance) &
                    vbNewLine,
                    "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then
                    Exit Sub
                End If

                SwitchCursor(Cursors.Wait)

                ' The slice is limited to the collection type chosen in the operation view and
                ' uses that view's tolerance.
                Dim MyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface = Me.Cad.CadCollectionSlice(OperationCADCollectionSliceView.SelectedCADType, Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z,
                                                                                                         Direction.I, Direction.J, Direction.K, OperationCADCollectionSliceView.Tolerance)

                ' A Nothing result is raised as an exception so the catch block reports it, and
                ' the list view keeps whatever it held before.
                If MyCadPolyLinesOnSurface Is Nothing Then
                    Throw New ArgumentNullException("MyCadPolyLinesOnSurface Is Nothing")
                End If

                Dim MyClsWrapperCADPolyLinesOnSurface As New Common.PCDWrapper.ClsWrapperCADPolyLinesOnSurface(MyCadPolyLinesOnSurface, Nothing)
                Dim MyObservableCollection As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(MyClsWrapperCADPolyLinesOnSurface)
                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(MyObservableCollection), ListCollectionView)

                SwitchCursor(Cursors.Arrow)

            Catch ex As Exception
                SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, MyPleaseWaitMessage, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ' Command_CADCollectionSliceEx
        Private Sub Command_CADCollectionSliceEx_Execute()
            Dim MyPleaseWaitMessage As String = $"{ConstClassName} - {NameOf(Command_CADCollectionSliceEx)}"

            Try
                ' Guard.IsNotNull throws when the feature is missing; the catch block shows that
                ' exception like the explicit checks in the other handlers.
                Guard.IsNotNull(Me.PCDFeatureView, NameOf(Me.PCDFeatureView))

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                Me.Cad = Me.PP.CadModel()

                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                Me.CadHandleView = Nothing

                Dim Direction As Vektor3 = Me.PCDFeatureView.GetSectionCutVector
                ' The detail view is cleared because this handler fills only the polyline list
                ' views.
                Me.CadPolyLinesOnSurfaceView = Nothing

                Dim OperationCADCollectionSliceExView As OperationCADCollectionSliceExView = TryCast(Me.CurrentView, OperationCADCollectionSliceExView)
                ' The chosen collection type is read once and used for the confirmation text and
                ' the first slice.
                Dim MyCADCollectionType As PCDLRN.ENUM_CAD_COLLECTIONS = OperationCADCollectionSliceExView.SelectedCADType
                Dim MyCADTypeString As String = MyCADCollectionType.ToString
                ' Besides position, direction and tolerance, the confirmation lists the extended
                ' slice options: the two flags as True or False, the cutoff distance with 2
                ' decimals and the tessellation factor with 3.
                If MessageBox.Show("CadType   = " & String.Format("{0}{1}{1}", MyCADTypeString, vbNewLine) &
                                   "X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                                   vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                                   vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                                   vbNewLine & vbNewLine & "I = " & String.Format("{0:F6}", Direction.I).PadLeft(12) &
                                   vbNewLine & "J = " & String.Format("{0:F6}", Direction.J).PadLeft(12) &
                                   vbNewLine & "K = " & String.Format("{0:F6}", Direction.K).PadLeft(12) &
                                   vbNewLine & vbNewLine & "Tolerance = " & String.Format("{0:F3}", OperationCADCollectionSliceExView.CadSliceExTolerance) &
                                   vbNewLine & "ProjectPoints = " & OperationCADCollectionSliceExView.ProjectPoints.ToString &
                                   vbNewLine & "SortPolylines = " & OperationCADCollectionSliceExView.SortPolylines.ToString &
                                   vbNewLine & "CutoffDistance = " & String.Format("{0:F2}", OperationCADCollectionSliceExView.CutoffDistance) &
                                   vbNewLine & "TessellationFactor = " & String.Format("{0:F3}", OperationCADCollectionSliceExView.TessellationFactor),
                                   "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then
                    Exit Sub
                End If

                SwitchCursor(Cursors.Wait)

                ' This dictionary collects, per collection type, each slice result that is not
                ' Nothing.
                Dim MyCadPolyLinresOnSurfaceSim As New Dictionary(Of PCDLRN.ENUM_CAD_COLLECTIONS, PCDLRN.CadPolyLinesOnSurface)
                ' The first call, with the selected type, acts as a probe: its result only decides
                ' whether the user is asked before the full search below.
                Dim MyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface = Me.Cad.CadCollectionSliceEx(OperationCADCollectionSliceExView.SelectedCADType,
                                                                                                           Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z,
                                                                                                           Direction.I, Direction.J, Direction.K,
                                                                                                           OperationCADCollectionSliceExView.CadSliceExTolerance,
                                                                                                           OperationCADCollectionSliceExView.ProjectPoints,
                                                                                                           OperationCADCollectionSliceExView.SortPolylines,
                                                                                                           OperationCADCollectionSliceExView.CutoffDistance,
                                                                                                           OperationCADCollectionSliceExView.TessellationFactor)

                ' When the selected type yields nothing, the user chooses whether to search the
                ' other types. No ends the command and the Finally block restores the cursor; Yes
                ' brings back the wait cursor.
                If MyCadPolyLinesOnSurface Is Nothing Then
                    SwitchCursor(Cursors.Arrow)
                    If MessageBox.Show($"No CadPolyLinesOnSurface were found for {Environment.NewLine & Environment.NewLine}" &
                                       "CadType   = " & String.Format("{0}{1}{1}", MyCADTypeString, Environment.NewLine) &
                                       "Do you want to continue the search on other CadTypes",
                                       "No CadPolyLinesOnSurface found", MessageBoxButton.YesNo, MessageBoxImage.Error) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                    SwitchCursor(Cursors.Wait)
                End If

                ' The loop repeats the slice with identical parameters for every value of
                ' ENUM_CAD_COLLECTIONS, including the one already probed, so the result of the
                ' first call is replaced.
                For Each MyPCDCollec As String In System.Enum.GetValues(GetType(PCDLRN.ENUM_CAD_COLLECTIONS))
                    MyCadPolyLinesOnSurface = Me.Cad.CadCollectionSliceEx(CType(MyPCDCollec, PCDLRN.ENUM_CAD_COLLECTIONS),
                                                                          Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z,
                                                                          Direction.I, Direction.J, Direction.K,
                                                                          OperationCADCollectionSliceExView.CadSliceExTolerance,
                                                                          OperationCADCollectionSliceExView.ProjectPoints,
                                                                          OperationCADCollectionSliceExView.SortPolylines,
                                                                          OperationCADCollectionSliceExView.CutoffDistance,
                                                                          OperationCADCollectionSliceExView.TessellationFactor)

                    ' Only types that return polylines are stored; types without a result get no
                    ' entry, so the dictionary can end up empty.
                    If MyCadPolyLinesOnSurface IsNot Nothing Then
                        Dim MyCount As Integer = MyCadPolyLinesOnSurface.Count
                        MyCadPolyLinresOnSurfaceSim.Add(CType(MyPCDCollec, PCDLRN.ENUM_CAD_COLLECTIONS), MyCadPolyLinesOnSurface)
                    End If
                Next

                ' The list is rebuilt on every run and receives one ListCollectionView per stored
                ' type, in the order the dictionary enumerates its entries.
                Me.ListOfCadPolyLinesOnSurfaceListCollectionView = New List(Of ListCollectionView)
                If MyCadPolyLinresOnSurfaceSim.Count > 0 Then
                    For Each Entry As KeyValuePair(Of PCDLRN.ENUM_CAD_COLLECTIONS, PCDLRN.CadPolyLinesOnSurface) In MyCadPolyLinresOnSurfaceSim
                        Dim MyValue As PCDLRN.CadPolyLinesOnSurface = Entry.Value
                        Dim MyClsWrapperCADPolyLinesOnSurface As New Common.PCDWrapper.ClsWrapperCADPolyLinesOnSurface(Entry.Value, Nothing)
                        ' The key of the first entry added is remembered, so FirstCADCollection
                        ' names the type of the view at index 0.
                        If Me.ListOfCadPolyLinesOnSurfaceListCollectionView.Count = 0 Then
                            Me.FirstCADCollection = Entry.Key
                        End If
                        ' Each wrapper is tagged with its collection type so its items can be told
                        ' apart from those of other types.
                        MyClsWrapperCADPolyLinesOnSurface.EnumCadCollections = Entry.Key
                        Dim MyObservableCollection As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(MyClsWrapperCADPolyLinesOnSurface)
                        Dim MyListCollectionView As ListCollectionView = TryCast(CollectionViewSource.GetDefaultView(MyObservableCollection), ListCollectionView)
                        Me.ListOfCadPolyLinesOnSurfaceListCollectionView.Add(MyListCollectionView)
                    Next
                End If

                ' The first type's view is shown. FirstOrDefault yields Nothing when no type
                ' produced polylines, which clears the displayed list.
                Me.CadPolyLinesOnSurfaceListCollectionView = Me.ListOfCadPolyLinesOnSurfaceListCollectionView.FirstOrDefault

                SwitchCursor(Cursors.Arrow)

            Catch ex As Exception
                SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, MyPleaseWaitMessage, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Finally
                ' Finally also runs on the early exits inside Try, so the cursor returns to the
                ' arrow on every path through this handler.
                SwitchCursor(Cursors.Arrow)
            End Try

        End Sub

        ' Command_CADModelFilename
        Private Sub Command_CADModelFilename_Execute()
            ' This caption titles the error message in the catch block.
            Dim MyPleaseWaitMessage As String = $"{ConstClassName} - {NameOf(Command_CADModelFilename)}"

            Try
                If Me.PCDFeatureView Is Nothing Then
                    Throw New Exception($"Me.PCDFeatureView Is Nothing")
                End If

                If Me.PP Is Nothing Then
                    Exit Sub
                End If

                ' The model is refreshed from PP before the handle is created and before
                ' CADModelFilename is called.
                Me.Cad = Me.PP.CadModel()

                Dim ICadHandle As PCDLRN.CadHandle = Me.Cad.GetEmptyCadHandle()
                Me.CadHandleView = Nothing

                Dim Direction As Vektor3 = Me.PCDFeatureView.GetSectionCutVector
                Me.CadPolyLinesOnSurfaceView = Nothing

                ' This handler reuses the extended collection slice view and its options, so that
                ' view must be the current one.
                Dim OperationCADCollectionSliceExView As OperationCADCollectionSliceExView = TryCast(Me.CurrentView, OperationCADCollectionSliceExView)
                Dim MyCadTtype As String = OperationCADCollectionSliceExView.SelectedCADType.ToString
                If MessageBox.Show("CadType   = " & String.Format("{0}{1}{1}", MyCadTtype, vbNewLine) &
                                   "X = " & String.Format("{0:F3}", Me.PCDFeatureView.X).PadLeft(12) &
                                   vbNewLine & "Y = " & String.Format("{0:F3}", Me.PCDFeatureView.Y).PadLeft(12) &
                                   vbNewLine & "Z = " & String.Format("{0:F3}", Me.PCDFeatureView.Z).PadLeft(12) &
                                   vbNewLine & vbNewLine & "I = " & String.Format("{0:F6}", Direction.I).PadLeft(12) &
                                   vbNewLine & "J = " & String.Format("{0:F6}", Direction.J).PadLeft(12) &
                                   vbNewLine & "K = " & String.Format("{0:F6}", Direction.K).PadLeft(12) &
                                   vbNewLine & vbNewLine & "Tolerance = " & String.Format("{0:F3}", OperationCADCollectionSliceExView.CadSliceExTolerance) &
                                   vbNewLine & "ProjectPoints = " & OperationCADCollectionSliceExView.ProjectPoints.ToString &
                                   vbNewLine & "SortPolylines = " & OperationCADCollectionSliceExView.SortPolylines.ToString &
                                   vbNewLine & "CutoffDistance = " & String.Format("{0:F2}", OperationCADCollectionSliceExView.CutoffDistance) &
                                   vbNewLine & "TessellationFactor = " & String.Format("{0:F3}", OperationCADCollectionSliceExView.TessellationFactor),
                                   "Current Parameter", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then
                    Exit Sub
                End If

                SwitchCursor(Cursors.Wait)

                ' CADModelFilename is called after the confirmation and before the slice, and its
                ' return value is not used.
                Me.Cad.CADModelFilename()

                ' Only the selected collection type is sliced here; the loop over other types used
                ' by the extended slice command is not run.
                Dim MyCadPolyLinesOnSurface As PCDLRN.CadPolyLinesOnSurface = Me.Cad.CadCollectionSliceEx(OperationCADCollectionSliceExView.SelectedCADType,
                                                                                                           Me.PCDFeatureView.X, Me.PCDFeatureView.Y, Me.PCDFeatureView.Z,
                                                                                                           Direction.I, Direction.J, Direction.K,
                                                                                                           OperationCADCollectionSliceExView.CadSliceExTolerance,
                                                                                                           OperationCADCollectionSliceExView.ProjectPoints,
                                                                                                           OperationCADCollectionSliceExView.SortPolylines,
                                                                                                           OperationCADCollectionSliceExView.CutoffDistance,
                                                                                                           OperationCADCollectionSliceExView.TessellationFactor)

                ' An empty result is raised as an exception for the catch block, so no views are
                ' built and the detail view stays cleared.
                If MyCadPolyLinesOnSurface Is Nothing Then
                    Throw New ArgumentNullException("MyCadPolyLinesOnSurface")
                End If

                Dim MyClsWrapperCADPolyLinesOnSurface As New Common.PCDWrapper.ClsWrapperCADPolyLinesOnSurface(MyCadPolyLinesOnSurface, Nothing)
                Dim MyObservableCollection As ObservableCollection(Of ClsWrapperCADPolyLineOnSurface) = New ObservableCollection(Of ClsWrapperCADPolyLineOnSurface)(MyClsWrapperCADPolyLinesOnSurface)
                ' The bound list shows the wrapped polylines of the single selected type.
                Me.CadPolyLinesOnSurfaceListCollectionView = TryCast(CollectionViewSource.GetDefaultView(MyObservableCollection), ListCollectionView)

                SwitchCursor(Cursors.Arrow)

                ' As in the plain slice command, the detail view is created from the raw polylines
                ' once the cursor is back to the arrow.
                Me.CadPolyLinesOnSurfaceView = New CadPolyLinesOnSurfaceView(MyCadPolyLinesOnSurface, Me.CADSettingsView, Me.PCDFeatureView.Cmd)
            Catch ex As Exception
                SwitchCursor(Cursors.Arrow)
                MessageBox.Show(ex.Message, MyPleaseWaitMessage, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

    End Class

End Namespace
