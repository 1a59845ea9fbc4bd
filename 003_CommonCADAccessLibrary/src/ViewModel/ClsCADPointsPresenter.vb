' Holds the surface points of a wrapped polyline set as an observable collection and works out,
' for a section cut plane, which of them lie along an auto move line and where final up and down
' moves can be placed. The constructor copies the points from the wrapper. The Compute methods
' then project each point onto the auto move line, store signed distances D1 to D4 and flags on
' the point itself, and rebuild filtered views of the flagged points. ComputeAutoMoveDistances has
' to run before ExamineLineForFinalMoves, because it sets the CAD field and the points-of-interest
' view that the latter reads. The selection and group-writing commands work on the wrapper's
' shared view of all points, and the methods with a Try block show caught exceptions in a message
' box rather than rethrowing them.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.CADAccessLibrary.DataClasses
Imports RelayCommand = Common.BasisKlassen.RelayCommand.RelayCommand
Imports Common.Math.WAI
Imports Common.Math.WAI.Structures
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports MessageBox = System.Windows.MessageBox
Imports MessageBoxButton = System.Windows.MessageBoxButton
Imports MessageBoxImage = System.Windows.MessageBoxImage

Namespace ViewModel
    ''' <summary>
    ''' Because the class inherits ObservableCollection, the presenter itself is the list of points.
    ''' The views built in the Compute methods filter Me, while the commands and classification
    ''' loops walk the wrapper's LCV_AllCADPoints, so both must hold the same point objects; the
    ''' constructor arranges this by copying them once.
    ''' </summary>
    Public Class ClsCADPointsPresenter
        Inherits ObservableCollection(Of ClsWrapperCadPointOnSurface)

        ''' <summary>
        ''' Prefix for the method names used as message box captions and in trace text.
        ''' </summary>
        Private Const ConstClassName As String = "ClsCADPointsPresenter"
        ''' <summary>
        ''' Source of the points and of the shared view and circle dictionary exposed below; it must
        ''' be set before any member that reads LCV_AllCADPoints is used.
        ''' </summary>
        Property WCadPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface
        ''' <summary>
        ''' CAD model captured by the Compute methods. ExamineLineForFinalMoves and
        ''' FindFinalMoveOnAutoMoveLine read this field, so they fail into their message box if no
        ''' Compute method ran first.
        ''' </summary>
        Private CAD As CadModel

        ''' <summary>
        ''' Results of the last up and down searches in ExamineLineForFinalMoves; each is Nothing
        ''' when its search found no final move.
        ''' </summary>
        Property WFinalMovePointUp As ClsWrapperCadPointOnSurface
        Property WFinalMovePointDown As ClsWrapperCadPointOnSurface
        ''' <summary>
        ''' Plane stored by ComputeAutoMoveDistances; it supplies the up vector, the auto move line,
        ''' the retract/prehit line and the Prehit distance.
        ''' </summary>
        Property SectionCutPlane As ClsSectionCutPlane

        ''' <summary>
        ''' Rebuilt on each Compute run from the flags on the points. Each view wraps an array taken
        ''' at that moment, so it does not pick up later changes to the flags.
        ''' </summary>
        Property LCVCADPointsOfInterest As ListCollectionView
        Property LCVCADPointsOnLine As ListCollectionView

        ''' <summary>
        ''' Leaves WCadPolyLinesOnSurface as Nothing, so LCV_AllCADPoints, the commands that walk it
        ''' and the Compute methods throw until the property is assigned.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Copies the wrapper's AllCADPoints into this collection once, in their order; points
        ''' added to the wrapper afterwards are not added here.
        ''' </summary>
        Sub New(_WCadPolyLinesOnSurface As ClsWrapperCADPolyLinesOnSurface)
            Dim strMethodeName As String = $"{ConstClassName} - Sub New()"
            Try
                Me.WCadPolyLinesOnSurface = _WCadPolyLinesOnSurface
                ' The filtered views below are built from the items of this collection.
                For Each wCadPoint In _WCadPolyLinesOnSurface.AllCADPoints : Me.Add(wCadPoint) : Next
            Catch ex As Exception
                ' A failure, such as a Nothing argument, is only shown to the user, and the
                ' instance keeps whatever points were copied before the error.
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Passes the wrapper's view through, so sorting it here, as ExamineLineForFinalMoves does,
        ''' changes the order for anything else bound to that view.
        ''' </summary>
        ReadOnly Property LCV_AllCADPoints As ListCollectionView
            Get
                Return WCadPolyLinesOnSurface.LCV_AllCADPoints
            End Get
        End Property

        ''' <summary>
        ''' Pass-through to the wrapper's circle dictionary; it throws while no wrapper is set.
        ''' </summary>
        ReadOnly Property CADCirclesDictionary As ObservableDictionary(Of String, ClsCADCircle)
            Get
                Return WCadPolyLinesOnSurface.CADCirclesDictionary
            End Get
        End Property

        Private _HasAnyCADHandles As Boolean

        ' Represents the same property for «CADPaths»
        ' is true if the Selected «CADPath» has any «CADCircle» with «CADHandle» values
        Property HasAnyCADHandles As Boolean
            Get
                Return _HasAnyCADHandles
            End Get
            Set(value As Boolean)
                _HasAnyCADHandles = value
                ' Raises the change notification on every assignment, even when the value does not
                ' change.
                OnPropertyChanged(New PropertyChangedEventArgs("HasAnyCADHandles"))
            End Set
        End Property

        Private _HasAnyD4Values As Boolean

        ' Represents the same property for «CADPaths»
        ' is true if the Selected «CADPath» has any «CADCircle» with «D4» values
        Property HasAnyD4Values As Boolean
            Get
                Return _HasAnyD4Values
            End Get
            Set(value As Boolean)
                _HasAnyD4Values = value
                OnPropertyChanged(New PropertyChangedEventArgs("HasAnyD4Values"))
            End Set
        End Property

        ''' <summary>The points marked IsSelected (by the select commands or the grid), in list order.</summary>
        ReadOnly Property SelectedCADPoints As ObservableCollection(Of ClsWrapperCadPointOnSurface)
            Get
                ' Builds a new collection on every read, so callers get a snapshot: adding to or
                ' removing from it does not change which points are selected, and toggling
                ' IsSelected raises no notification for this property.
                Return New ObservableCollection(Of ClsWrapperCadPointOnSurface)(Me.Where(Function(p) p.IsSelected))
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedItem As ClsWrapperCadPointOnSurface

        Property SelectedItem As ClsWrapperCadPointOnSurface
            Get
                Return _SelectedItem
            End Get
            Set(value As ClsWrapperCadPointOnSurface)
                _SelectedItem = value
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedItem"))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _SelectedCollectionViewGroup As CollectionViewGroup

        Property SelectedCollectionViewGroup As CollectionViewGroup
            Get
                Return _SelectedCollectionViewGroup
            End Get
            Set(value As CollectionViewGroup)
                _SelectedCollectionViewGroup = value
                ' Command_SelectGroup and Command_WriteGroup act on this group, so it has to be
                ' set, normally through the right-click command, before they run.
                OnPropertyChanged(New PropertyChangedEventArgs("SelectedCollectionViewGroup"))
            End Set
        End Property

        ''' <summary>
        ''' Created on the first read and cached, so every binding shares one command instance; the
        ''' other commands follow the same pattern.
        ''' </summary>
        Protected _Command_PreviewMouseRightButtonDown As RelayCommand

        Public ReadOnly Property Command_PreviewMouseRightButtonDown As RelayCommand
            Get
                If _Command_PreviewMouseRightButtonDown Is Nothing Then
                    _Command_PreviewMouseRightButtonDown = New RelayCommand(
                        Sub(obj)
                            Dim strMethodeName As String = $"{ConstClassName} - Command_PreviewMouseRightButtonDown"
                            Try
                                ' The command parameter is expected to be the group under the
                                ' mouse. Any other parameter, including Nothing, leaves the
                                ' current group unchanged.
                                Dim clsCollectionViewGroup As CollectionViewGroup = TryCast(obj, CollectionViewGroup)
                                If clsCollectionViewGroup Is Nothing Then Exit Sub
                                SelectedCollectionViewGroup = clsCollectionViewGroup
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function
                    )
                End If
                Return _Command_PreviewMouseRightButtonDown
            End Get
        End Property

        Private _Command_SelectAll As RelayCommand

        Public ReadOnly Property Command_SelectAll As RelayCommand
            Get
                If _Command_SelectAll Is Nothing Then
                    _Command_SelectAll = New RelayCommand(
                        Sub(a)
                            Dim strMethodeName As String = $"{ConstClassName} - Command_SelectAll"
                            Try
                                ' Enumerating the view yields only items that pass any filter set
                                ' on it, so points the view hides keep their current IsSelected
                                ' value.
                                For Each cadPoint As ClsWrapperCadPointOnSurface In Me.LCV_AllCADPoints
                                    cadPoint.IsSelected = True
                                Next
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function
                    )
                End If
                Return _Command_SelectAll
            End Get
        End Property

        Private _Command_UnSelectAll As RelayCommand

        Public ReadOnly Property Command_UnSelectAll As RelayCommand
            Get
                If _Command_UnSelectAll Is Nothing Then
                    _Command_UnSelectAll = New RelayCommand(
                        Sub(a)
                            Dim strMethodeName As String = $"{ConstClassName} - Command_UnSelectAll"
                            Try
                                ' Mirrors Command_SelectAll, so points hidden by the view's filter
                                ' keep their selection.
                                For Each cadPoint As ClsWrapperCadPointOnSurface In Me.LCV_AllCADPoints
                                    cadPoint.IsSelected = False
                                Next
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function
                    )
                End If
                Return _Command_UnSelectAll
            End Get
        End Property

        Private _Command_SelectGroup As RelayCommand

        Public ReadOnly Property Command_SelectGroup As RelayCommand
            Get
                If _Command_SelectGroup Is Nothing Then
                    _Command_SelectGroup = New RelayCommand(
                        Sub()
                            Dim strMethodeName As String = $"{ConstClassName} - Command_SelectGroup"
                            Try
                                ' With no group chosen the command does nothing. It only adds to
                                ' the selection and never clears points outside the group.
                                Dim clsCollectionViewGroup As CollectionViewGroup = SelectedCollectionViewGroup
                                If clsCollectionViewGroup IsNot Nothing Then
                                    For Each cadPoint As ClsWrapperCadPointOnSurface In clsCollectionViewGroup.Items
                                        cadPoint.IsSelected = True
                                    Next
                                End If
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            ' Groups is Nothing while the shared view has no grouping, so the
                            ' command stays disabled until grouping is applied.
                            If Me.LCV_AllCADPoints.Groups Is Nothing Then
                                Return False
                            End If
                            Return True
                        End Function
                    )
                End If
                Return _Command_SelectGroup
            End Get
        End Property

        Private _Command_WriteGroup As RelayCommand

        Public ReadOnly Property Command_WriteGroup As RelayCommand
            Get
                If _Command_WriteGroup Is Nothing Then
                    _Command_WriteGroup = New RelayCommand(
                        Sub()
                            Dim strMethodeName As String = $"{ConstClassName} - Command_WriteGroup"
                            Try
                                ' The target command is looked up once, from the first point of
                                ' the group, and reused for the rest.
                                Dim cmd As Command = Nothing
                                Dim clsCollectionViewGroup As CollectionViewGroup = SelectedCollectionViewGroup
                                If clsCollectionViewGroup IsNot Nothing Then
                                    For Each cadPoint As ClsWrapperCadPointOnSurface In clsCollectionViewGroup.Items
                                        If cmd Is Nothing Then
                                            ' Walks five Parent levels up from the first point to
                                            ' reach an object whose Commands collection gives the
                                            ' current command. Only the first point's chain is
                                            ' used, so all points of the group are written against
                                            ' that same command.
                                            cmd = cadPoint.Parent.Parent.Parent.Parent.Parent.Commands.CurrentCommand
                                        End If
                                        ' Each point's vector point is written under the group
                                        ' name, an underscore and the point ID; for a group named
                                        ' A and a point with ID 7 the name is A_7.
                                        cadPoint.VP.SchreibeVektorpunkt(cmd, $"{clsCollectionViewGroup.Name}_{cadPoint.ID}")
                                    Next
                                End If
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            If Me.LCV_AllCADPoints.Groups Is Nothing Then
                                Return False
                            End If
                            Return True
                        End Function
                    )
                End If
                Return _Command_WriteGroup
            End Get
        End Property

        Protected _Command_Sorting As RelayCommand

        Public ReadOnly Property Command_Sorting As RelayCommand
            Get
                If _Command_Sorting Is Nothing Then
                    _Command_Sorting = New RelayCommand(
                        Sub(obj)
                            Dim strMethodeName As String = $"{ConstClassName} - Command_Sorting"
                            Try
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function()
                            Return True
                        End Function
                    )
                End If
                Return _Command_Sorting
            End Get
        End Property

        ''' <summary>
        ''' Classifies every point in the shared view against the given auto move line and
        ''' retract/prehit line, stores D1, D2 and D3 on the points, and rebuilds the on-line and
        ''' points-of-interest views sorted by D1. Unlike ExamineCADPointDepper, it also rejects
        ''' points whose own vector runs against the up vector, and it does not search for final
        ''' moves. Returns True only when the whole pass finished without an exception.
        ''' </summary>
        Function ComputeAutoMoveDistancesToStartPoint(_AutoMoveLine As Line, _PFRetractCFPrehitLine As Line, _MoveLineUpVektor As Vektor3, _CAD As CadModel) As Boolean
            ComputeAutoMoveDistancesToStartPoint = False
            Dim strMethodeName As String = $"{ConstClassName} - ComputeAutoMoveDistancesToStartPoint"
            Dim StandardText As String
            Try
                Trace.WriteLine($"{strMethodeName} : {Common.BasisKlassen.DateHelper.GetFormattedTime()}")
                Trace.WriteLine(strMethodeName)
                ' The current status bar text is saved so it can be put back once the pass
                ' completes.
                StandardText = _CAD.Parent.Application.StatusBar
                _CAD.Parent.Application.StatusBar = $"{AbgleichESFMitCADModule.Localize.Message.Activity_AutoInsertMovesFromCSVConverter} ComputeAutoMoveDistancesToStartPoint"

                ' Stored for later calls such as ExamineLineForFinalMoves, which read the field
                ' instead of taking a parameter.
                CAD = _CAD

                ' we need a new List<ClsWrapperCadPointOnSurface> where all Points of Interest are collected
                Dim PointOnLineOfInterestList As New List(Of ClsWrapperCadPointOnSurface)

                For Each cadPoint As ClsWrapperCadPointOnSurface In LCV_AllCADPoints

                    ' Both flags are cleared first so that a point which qualified in an earlier
                    ' run, but does not now, loses its flag.
                    cadPoint.IsPointOnLine = False
                    cadPoint.IsPointOnLineOfInterest = False

                    ' OnAutoLine becomes the point's foot on the auto move line, with the up
                    ' vector as its direction and an ID made from the point's ID plus _AL.
                    cadPoint.OnAutoLine.ID = $"{cadPoint.ID}_AL"
                    cadPoint.OnAutoLine.Vector = _MoveLineUpVektor
                    cadPoint.OnAutoLine.Point = cadPoint.Point.ProjectToLine(_AutoMoveLine)

                    ' D1 is the signed distance of the foot from the line's start, negative when
                    ' the foot lies behind the start. For a line from (0,0,0) along (1,0,0) with
                    ' length 10, a point at (4,2,3) has its foot at (4,0,0) and gets D1 = 4; a
                    ' point at (-2,1,0) gets D1 = -2 and is not on the line.
                    Dim D1Vector As Point = cadPoint.OnAutoLine.Point - _AutoMoveLine.Point
                    cadPoint.D1 = D1Vector.Lenght()
                    If D1Vector.ToVector().IstGegenläufig(_AutoMoveLine.Vector) Then cadPoint.D1 *= -1

                    ' D1 has an Range from 0 to _AutoMoveLine.length
                    ' so we can restrict the CadPoints to Hit or not
                    ' with the following code we can proof IsPointOnLine
                    If cadPoint.D1 >= 0 AndAlso
                       cadPoint.D1 <= _AutoMoveLine.Length Then
                        ' if wider needanalyzing we can use a 'tolerance'
                        cadPoint.IsPointOnLine = True
                    End If

                    If cadPoint.IsPointOnLine Then

                        ' The segment from the CAD point to its foot is kept on the point;
                        ' FindFinalMoveOnAutoMoveLine later intersects move lines with it.
                        Dim LineCADPointToPointOnAutoLine As New Line(cadPoint.Point, cadPoint.OnAutoLine.Point)
                        cadPoint.LineCADPointToPointOnAutoLine = LineCADPointToPointOnAutoLine
                        cadPoint.OnRetractPrehitLine.ID = $"{cadPoint.ID}_PRL"
                        cadPoint.OnRetractPrehitLine.Vector = _MoveLineUpVektor
                        ' The crossing of that segment's line with the retract/prehit line, found
                        ' by Point3.IntersectLineLine.
                        cadPoint.OnRetractPrehitLine.Point = Point3.IntersectLineLine(LineCADPointToPointOnAutoLine, _PFRetractCFPrehitLine)
                        ' D2 is the distance from the foot on the auto move line to that crossing.
                        ' It stays positive when the foot-minus-crossing direction, projected onto
                        ' the up vector, is reported by IstGegenläufig as running against the
                        ' negated up vector; otherwise it is negated below.
                        Dim D2Vector As Point = cadPoint.OnAutoLine.Point - cadPoint.OnRetractPrehitLine.Point
                        cadPoint.D2 = D2Vector.Lenght()
                        If D2Vector.ToNormalizedVector.ProjectedToVector(_MoveLineUpVektor).IstGegenläufig(-_MoveLineUpVektor) Then
                            ' The point qualifies only if it lies no farther from its foot than
                            ' the crossing does. For example, a point 3 from its foot with D2 = 5
                            ' passes, and with D2 = 2 it does not.
                            If LineCADPointToPointOnAutoLine.Length <= cadPoint.D2 Then
                                ' The point's own vector, projected onto the up vector, must also
                                ' not run against the up vector.
                                If Not cadPoint.Vector.ProjectedToVector(_MoveLineUpVektor).IstGegenläufig(_MoveLineUpVektor) Then
                                    cadPoint.IsPointOnLineOfInterest = True
                                    PointOnLineOfInterestList.Add(cadPoint)
                                End If
                            End If
                        Else
                            ' A negative D2 marks a crossing on the other side by the same
                            ' direction test; such points never become points of interest.
                            cadPoint.D2 *= -1
                        End If

                        ' D3 equals the length of the CAD-point-to-foot segment. D2 and D3 are set
                        ' only for points on the line, so points off the line keep the values from
                        ' any earlier run.
                        cadPoint.D3 = (cadPoint.Point - cadPoint.OnAutoLine.Point).Lenght()

                    End If

                Next

                ' Both views are filtered from this collection, not from the shared view, and
                ' sorted by D1 ascending. Because they wrap arrays, a later run has to rebuild
                ' them to reflect new flags.
                LCVCADPointsOnLine = New ListCollectionView(Me.Where(Function(x) x.IsPointOnLine).ToArray)
                LCVCADPointsOnLine.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))
                LCVCADPointsOfInterest = New ListCollectionView(Me.Where(Function(x) x.IsPointOnLineOfInterest).ToArray)
                LCVCADPointsOfInterest.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

                ComputeAutoMoveDistancesToStartPoint = True
                _CAD.Parent.Application.StatusBar = StandardText
                Trace.WriteLine($"{ConstClassName} - Sub New() Done at : {Common.BasisKlassen.DateHelper.GetFormattedTime()}")
            Catch ex As Exception
                Trace.WriteLine($"{strMethodeName} Exception => {ex.Message}")
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Main entry for a section cut plane. It classifies every point through
        ''' ExamineCADPointDepper against a copy of the retract/prehit line moved against the up
        ''' vector by twice Prehit, builds the points-of-interest view from the qualifying points,
        ''' then runs ExamineLineForFinalMoves. Returns that method's result, or False if an
        ''' exception was caught here.
        ''' </summary>
        Function ComputeAutoMoveDistances(_SectionCutPlane As ClsSectionCutPlane, _CAD As CadModel) As Boolean
            ComputeAutoMoveDistances = False
            Dim strMethodeName As String = $"{ConstClassName} - ComputeAutoMoveDistances"
            Dim StandardText As String
            Try
                Trace.WriteLine($"{strMethodeName} : {Common.BasisKlassen.DateHelper.GetFormattedTime()}")
                Trace.WriteLine(strMethodeName)
                StandardText = _CAD.Parent.Application.StatusBar
                _CAD.Parent.Application.StatusBar = $"{AbgleichESFMitCADModule.Localize.Message.Activity_AutoInsertMovesFromCSVConverter} ComputeAutoMoveDistances"


                ' set the local instances for convenience
                SectionCutPlane = _SectionCutPlane
                Dim MoveLineUpVektor As Vektor3 = SectionCutPlane.MoveLineUpVector
                Dim AutoMoveLine As Line = SectionCutPlane.AutoMoveLine
                Dim Point As Point = AutoMoveLine.Point
                Dim Vector As Vektor3 = AutoMoveLine.Vector
                Dim PFRetractCFPrehitLine As Line = SectionCutPlane.PFRetractCFPrehitLine
                Dim Prehit As Double = SectionCutPlane.Prehit
                ' The CAD field has to be set before ExamineLineForFinalMoves runs, because that
                ' method reads it.
                CAD = _CAD

                Trace.WriteLine($"MoveLineUpVektor = {MoveLineUpVektor}")
                Trace.WriteLine($"AutoMoveLine = {AutoMoveLine}")
                Trace.WriteLine($"PFRetractCFPrehitLine = {PFRetractCFPrehitLine}")

                ' we need a new List<ClsWrapperCadPointOnSurface> where all Points of Interest are collected
                Dim PointOnLineOfInterestList As New List(Of ClsWrapperCadPointOnSurface)

                ' The retract/prehit line is moved against the up vector by twice Prehit, keeping
                ' its direction and length. With a line point of (0,0,10), an up vector of (0,0,1)
                ' and Prehit 2, the new line starts at (0,0,6). The plane's own line is not
                ' changed.
                Dim RetractPointAtAutoMove As Point = SectionCutPlane.PFRetractCFPrehitLine.Point - 2 * Prehit * SectionCutPlane.MoveLineUpVector
                Dim PFRetractCFPrehitLineAtAutoMove As New Line(RetractPointAtAutoMove, SectionCutPlane.PFRetractCFPrehitLine.Vector, SectionCutPlane.PFRetractCFPrehitLine.Length, "")

                For Each cadPoint As ClsWrapperCadPointOnSurface In LCV_AllCADPoints
                    ' Each call clears and recomputes the point's flags and distances and appends
                    ' it to the list when it qualifies, so the list follows the shared view's
                    ' current order.
                    ExamineCADPointDepper(cadPoint,
                                          MoveLineUpVektor, AutoMoveLine,
                                          PFRetractCFPrehitLineAtAutoMove,
                                          PointOnLineOfInterestList)
                Next

                ' Built without a sort; ExamineLineForFinalMoves adds the D1 sort it relies on.
                LCVCADPointsOfInterest = New ListCollectionView(PointOnLineOfInterestList)

                ' The final move search runs only after every point has been classified, because
                ' it reads the flags and the D1 values set in the loop above.
                ComputeAutoMoveDistances = ExamineLineForFinalMoves(SectionCutPlane)
                _CAD.Parent.Application.StatusBar = StandardText
                Trace.WriteLine($"{ConstClassName} - Sub New() Done at : {Common.BasisKlassen.DateHelper.GetFormattedTime()}")
            Catch ex As Exception
                Trace.WriteLine($"{strMethodeName} Exception => {ex.Message}")
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Computes D4 along the points of interest, marks the highest point, and runs the up and
        ''' down final move searches, storing their results in WFinalMovePointUp and
        ''' WFinalMovePointDown. It needs CAD and LCVCADPointsOfInterest from an earlier Compute
        ''' call. Returns True only when every step ran without an exception, and it leaves
        ''' LCVCADPointsOfInterest sorted by D1 descending.
        ''' </summary>
        Function ExamineLineForFinalMoves(_SectionCutPlane As ClsSectionCutPlane) As Boolean
            ExamineLineForFinalMoves = False
            Dim strMethodeName As String = $"{ConstClassName} - ExamineLineForFinalMoves"
            Dim StandardText As String
            Try
                ' Reads the CAD field, so on an instance where no Compute method ran this line
                ' throws into the message box.
                StandardText = CAD.Parent.Application.StatusBar
                CAD.Parent.Application.StatusBar = $"{AbgleichESFMitCADModule.Localize.Message.Activity_AutoInsertMovesFromCSVConverter} ExamineLineForFinalMoves"


                With _SectionCutPlane

                    Dim MoveLineUpVektor As Vektor3 = .MoveLineUpVector
                    Dim AutoMoveLine As Line = .AutoMoveLine
                    Dim Point As Point = AutoMoveLine.Point
                    Dim Vector As Vektor3 = AutoMoveLine.Vector
                    Dim PFRetractCFPrehitLine As Line = .PFRetractCFPrehitLine

                    ' Analyze the points on the Line for the final moves
                    ' First Sort the CadPoints ascending by D1 - value
                    ' select all points they have a greater D1 unit then the highest D1 unit
                    ' whose D1 unit is less than Prehit.

                    ' Now we use LCV_CADPoints for a correct assignment of the IsHighestPoint and IsFinalMove values
                    LCV_AllCADPoints.SortDescriptions.Clear()
                    ' Sorting the shared view by D1 also reorders it for any UI bound to that
                    ' view.
                    LCV_AllCADPoints.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))
                    ' A view from ComputeAutoMoveDistances has no sort yet, so this makes D1
                    ' ascending its order for the D4 pass and for the up search.
                    LCVCADPointsOfInterest.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

                    Dim IndexOfCADPoint As Integer = 0
                    ' Compute D4 The Distance from the previous point of interest
                    ' D4 is the Distance to the Prehit Hit Point
                    '   Point ( i ) vs lcvCADPointsOfInterest ( i - 1 )
                    For Each cadPoint As ClsWrapperCadPointOnSurface In LCVCADPointsOfInterest
                        ' D4 is the gap between consecutive feet on the auto move line in D1
                        ' order, and for the first point the gap from the line's start. Feet at D1
                        ' = 3, 7 and 12 give D4 = 3, 4 and 5.
                        If IndexOfCADPoint = 0 Then
                            cadPoint.D4 = (cadPoint.OnAutoLine.Point - Point).Lenght
                        Else
                            ' GetItemAt uses the same sorted order that the For Each walks, so
                            ' index i - 1 is the preceding point of interest.
                            Dim clsWrapperCadPointOnSurfacePrevious As ClsWrapperCadPointOnSurface = LCVCADPointsOfInterest.GetItemAt(IndexOfCADPoint - 1)
                            cadPoint.D4 = (cadPoint.OnAutoLine.Point - clsWrapperCadPointOnSurfacePrevious.OnAutoLine.Point).Lenght
                        End If
                        IndexOfCADPoint += 1
                    Next

                    ' Prehit is the minimum clearance used in both final move searches.
                    Dim DropThresholdDistance As Double = _SectionCutPlane.Prehit

                    ' A separate view sorted by D1 ascending, used only to find the highest point,
                    ' so the later re-sort of LCVCADPointsOfInterest does not affect it.
                    Dim SortedLCVWithPointsOfInterest As ListCollectionView = New ListCollectionView(Me.Where(Function(x) x.IsPointOnLineOfInterest).ToArray)
                    SortedLCVWithPointsOfInterest.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Ascending))

                    ' The wrapper's source collection is walked so that points hidden by the
                    ' view's filter are reset too.
                    For Each cadPoint As ClsWrapperCadPointOnSurface In LCV_AllCADPoints.SourceCollection
                        cadPoint.IsHighestPoint = False
                        cadPoint.IsFinalMoveUpPossible = False
                        cadPoint.IsFinalMoveDownPossible = False
                    Next

                    Dim HighestCADPoint As ClsWrapperCadPointOnSurface = FindHighestCADPoint(SortedLCVWithPointsOfInterest, MoveLineUpVektor)
                    ' IsHighestPoint is only ever set here and is cleared on every point just
                    ' above, so a flag from an earlier run does not stay on its point.
                    If HighestCADPoint IsNot Nothing Then
                        HighestCADPoint.IsHighestPoint = True
                    End If

                    ' The up search walks the points of interest by rising D1 and builds each move
                    ' line from the plane's PFRetractPoint.
                    WFinalMovePointUp = FindFinalMoveOnAutoMoveLine(LCVCADPointsOfInterest, .PFRetractPoint, DropThresholdDistance, True)

                    LCVCADPointsOfInterest.SortDescriptions.Clear()
                    ' Re-sorted by descending D1 so the down search starts from the far end of the
                    ' line; the view keeps this order after the method returns.
                    LCVCADPointsOfInterest.SortDescriptions.Add(New SortDescription("D1", ListSortDirection.Descending))

                    ' The down search builds its move lines from CFPrehitPoint. Both searches can
                    ' flag points, because the resets above ran once before either of them.
                    WFinalMovePointDown = FindFinalMoveOnAutoMoveLine(LCVCADPointsOfInterest, .CFPrehitPoint, DropThresholdDistance, False)

                    ExamineLineForFinalMoves = True
                    CAD.Parent.Application.StatusBar = StandardText
                    Trace.WriteLine($"{ConstClassName} - Sub New() Done at : {Common.BasisKlassen.DateHelper.GetFormattedTime()}")
                End With
            Catch ex As Exception
                Trace.WriteLine($"{strMethodeName} Exception => {ex.Message}")
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Walks the view in its current sort order, so the caller chooses the search direction by
        ''' sorting first. For each point it builds the move line from _PrehitOrRetractPoint to that
        ''' point's foot on the auto move line and stores it in the up or down slot. Returns Nothing
        ''' when the view is Nothing or empty, when no hit is found, or at the early stops below.
        ''' </summary>
        Function FindFinalMoveOnAutoMoveLine(_SortedLCVWithPointsOfInterest As ListCollectionView, _PrehitOrRetractPoint As Point, _dPrehit As Double, _IsSearchMoveUp As Boolean) As ClsWrapperCadPointOnSurface
            Dim ResultPoint As ClsWrapperCadPointOnSurface = Nothing
            Dim strMethodeName As String = $"{ConstClassName} - FindFinalMoveOnAutoMoveLine"
            Try
                If _SortedLCVWithPointsOfInterest Is Nothing Then Exit Function

                Dim SortedLCVWithPointsOfInterest As ListCollectionView = _SortedLCVWithPointsOfInterest

                For Each cadPoint As ClsWrapperCadPointOnSurface In SortedLCVWithPointsOfInterest
                    ' Compute LineMovePFPrehitToOnAutoLine
                    Dim LineMovePFPrehitToOnAutoLine As Line = New Line(_PrehitOrRetractPoint, cadPoint.OnAutoLine.Point)
                    ' Each direction stores the move line in its own slot, so the up and down
                    ' searches do not overwrite each other's lines.
                    If _IsSearchMoveUp Then
                        cadPoint.LineMovePFPrehitToOnAutoLine = LineMovePFPrehitToOnAutoLine
                    Else
                        cadPoint.LineMoveCFRetractToOnAutoLine = LineMovePFPrehitToOnAutoLine
                    End If

                    ' The point's position in the view's current order; it drives both the
                    ' neighbour check and the bound of the inner loop.
                    Dim Index As Integer = _SortedLCVWithPointsOfInterest.IndexOf(cadPoint)
                    ' Looks at the point after the current one in view order. If that point lies
                    ' closer than _dPrehit to the current move line, the whole search ends with
                    ' Nothing and no later point is tried. With _dPrehit = 2, a neighbour 1.5 from
                    ' the line stops the search, while one 2.5 away lets it continue.
                    If Index + 1 < _SortedLCVWithPointsOfInterest.Count Then
                        ' if a CADPoint on AutoMoveLine is near CADPoint
                        ' we don't need to insert a new move ( _IsSearchMoveUp )
                        Dim clsPreviousCadPointOnSurface As ClsWrapperCadPointOnSurface = SortedLCVWithPointsOfInterest.GetItemAt(Index + 1)
                        Dim ProjectedPoint As Point = clsPreviousCadPointOnSurface.Point.ProjectToLine(LineMovePFPrehitToOnAutoLine)
                        If (clsPreviousCadPointOnSurface.Point - ProjectedPoint).Lenght < _dPrehit Then
                            ' we can't insert a move
                            Return Nothing
                        End If
                    End If

                    ' check if movement with linie would hit a point
                    For nPointCounter As Integer = 0 To Index
                        ' For every point up to and including the current one, the move line is
                        ' intersected with that point's CAD-point-to-foot segment, which the
                        ' classification set for every point of interest.
                        Dim LineMovePFPrehitToAutoline_Down_i As Line = TryCast(SortedLCVWithPointsOfInterest.GetItemAt(nPointCounter), ClsWrapperCadPointOnSurface).LineCADPointToPointOnAutoLine
                        ' Compute new movepoint on LineMovePFPrehitToOnAutoLine and LineMovePFPrehitToAutoline_Down_i
                        Dim MovePatch As Point = Point3.IntersectLineLine(LineMovePFPrehitToOnAutoLine, LineMovePFPrehitToAutoline_Down_i)
                        ' Entsprechenden Fall P_Prehit_Punkt-Koordinaten vs MovePatch
                        ' 1. Kollisionsfreiheit prüfen
                        ' 2. Abstand zum Punkt prüfen
                        ' Punkt soll nicht näher an P_Prehit_Punkt liegen als Prehit
                        ' TRUE => Finden Sie den P_Prehit_Punkt = Point ohne Kollision
                        ' 3. Zur letzten erfüllten LineMovePFPrehitToOnAutoLine springen.
                        ' FALSE => Kollision vorhanden
                        ' TRUE => Finden Sie den P_Prehit_Punkt = Point ohne Kollision
                        Dim PointItem As New VectorPoint
                        ' The intersection is projected onto the CAD model with a line segment
                        ' filter, the move-looking-up vector option and all surface boundaries,
                        ' and the projected coordinates are returned through the PointItem
                        ' arguments.
                        Dim GeometryFilterFlags As ENUM_CAD_GEOMETRY_FILTER_FLAGS = ENUM_CAD_GEOMETRY_FILTER_FLAGS.GEOMETRY_FILTER_LINE_SEGMENTS
                        Dim VectorOption As ENUM_CAD_VECTOR_OPTION = ENUM_CAD_VECTOR_OPTION.VECTOR_OPTION_MOVE_LOOKING_UP
                        Dim SurfaceBoundaryOption As ENUM_CAD_SURFACE_BOUNDARY_OPTION = ENUM_CAD_SURFACE_BOUNDARY_OPTION.SURFACE_BOUNDARY_OPTIONS_ALL
                        ' An empty handle is passed for the call's handle argument.
                        Dim CadHandle As CadHandle = CAD.GetEmptyCadHandle

                        Dim result = CAD.CADProjectPoint(MovePatch.X, MovePatch.Y, MovePatch.Z, GeometryFilterFlags, VectorOption, SurfaceBoundaryOption, PointItem.Point.X, PointItem.Point.Y, PointItem.Point.Z, PointItem.Vector.I, PointItem.Vector.J, PointItem.Vector.K, CadHandle)
                        If result = ENUM_CAD_RESULT.CAD_RESULT_OK Then
                            ' A projected model point closer than _dPrehit to the intersection
                            ' counts as a hit, and the search stops at the first hit.
                            If (PointItem.Point - MovePatch).Lenght < _dPrehit Then
                                ' In the next step we will analyze the next point on the auto move line
                                ' there we must also check if the movement along the auto move line is possible
                                ' if SortedLCVWithPointsOfInterest.GetItemAt(Index - 1) is 'FinalMove' then
                                ' a) last 'FinalMove' will be renamed to 'Move'
                                ' b) now we rename the start point of the current LineMovePFPrehitToOnAutoLine to 'FinalMove' 
                                ' return this point if found and exit function
                                ' A hit on the first point leaves no point before it: no final move.
                                If Index = 0 Then Return Nothing
                                ' The result is the point before the hit point in view order: the
                                ' previous point by rising D1 in the up search, and by falling D1
                                ' in the down search. It is flagged for the matching direction and
                                ' returned.
                                ResultPoint = SortedLCVWithPointsOfInterest.GetItemAt(Index - 1)
                                If _IsSearchMoveUp Then
                                    ResultPoint.IsFinalMoveUpPossible = True
                                Else
                                    ResultPoint.IsFinalMoveDownPossible = True
                                End If
                                Return ResultPoint
                            End If
                        End If
                    Next ' for all points on auto move line but ealier as index of cadPoint

                Next ' for all points on sorted auto move line
            Catch ex As Exception
                ' After the message, the function returns Nothing.
                CustomMessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Returns the item of _LCV with the largest signed projected value along _Direction, or
        ''' Nothing for an empty view or after an exception. The comparison is a strict
        ''' greater-than, so among equal values the first item in view order wins.
        ''' </summary>
        Function FindHighestCADPoint(_LCV As ListCollectionView, _Direction As Vektor3) As ClsWrapperCadPointOnSurface
            Dim HighestPoint As ClsWrapperCadPointOnSurface = Nothing
            Dim strMethodeName As String = $"{ConstClassName} - FindHighestCADPoint"
            Try
                ' define False value if _LCV is empty
                If _LCV.Count = 0 Then
                    HighestPoint = Nothing
                    Exit Function
                End If

                ' define a line with the _Direction vector in the _LCV -i0 base point
                Dim LineDirection As Line = New Line(CType(_LCV.GetItemAt(0), ClsWrapperCadPointOnSurface).Point, _Direction)

                ' start with Double.MinValue,
                ' thus, the projected length can be as long as desired (plus or minus).
                Dim DirectedProjectedLengthD1max_Point_i0 As Double = Double.MinValue
                Dim DirectedProjectedLengthCurrent As Double = Double.MinValue
                For Each item As ClsWrapperCadPointOnSurface In _LCV
                    ' Each point is projected onto a line through the first item's point along
                    ' _Direction. The projected point's length is measured from the coordinate
                    ' origin and signed by its direction against _Direction. With the first point
                    ' at (0,0,2), _Direction (0,0,1) and points at heights 2, 5 and -3, the signed
                    ' values are 2, 5 and -3, so the point at height 5 is returned.
                    Dim ProjectedPoint3 As Point = Point3.ProjectPointToLine(item.Point, LineDirection)
                    Dim ProjectedUnitVektor3 As Vektor3 = ProjectedPoint3.ToVector().Normalize
                    DirectedProjectedLengthCurrent = ProjectedPoint3.Lenght
                    ' Check if pointProjectedOnLine has the same direction as the parameter Direction
                    ' if not adjust the sign of length
                    If ProjectedUnitVektor3.IstGegenläufig(_Direction) Then
                        DirectedProjectedLengthCurrent *= -1
                    End If
                    If DirectedProjectedLengthCurrent > DirectedProjectedLengthD1max_Point_i0 Then
                        ' Bei Gleichheit wird der betreffende Punkt verworfen
                        ' da der entsprechende Datensatz den Prehit überschreiten würde.
                        HighestPoint = item
                        DirectedProjectedLengthD1max_Point_i0 = DirectedProjectedLengthCurrent
                    End If
                Next
                Trace.WriteLine($"{strMethodeName} HighestPoint => {HighestPoint}")
            Catch ex As Exception
                Trace.WriteLine($"{strMethodeName} Exception => {ex.Message}")
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return HighestPoint
        End Function

        ''' <summary>
        ''' Applies the same classification as the loop in ComputeAutoMoveDistancesToStartPoint to a
        ''' single point, but without the check on the point's own vector, and appends the point to
        ''' _PointOnLineOfInterestList when it qualifies. Returns True on success and False after a
        ''' caught exception. The list is passed ByRef but is only added to, never replaced.
        ''' </summary>
        Function ExamineCADPointDepper(_wCadPointItem As ClsWrapperCadPointOnSurface,
                                       _MoveLineUpVektor As Vektor3,
                                       _AutoMoveLine As Line,
                                       _PFRetractCFPrehitLine As Line,
                                       ByRef _PointOnLineOfInterestList As List(Of ClsWrapperCadPointOnSurface)) As Boolean

            Dim strMethodeName As String = $"{ConstClassName} - ExamineCADPointDepper"

            Try
#Region "ExamineCADPointDepper - variables"
                Dim cadPoint As ClsWrapperCadPointOnSurface = _wCadPointItem
                Dim MoveLineUpVektor As Vektor3 = _MoveLineUpVektor
                Dim AutoMoveLine As Line = _AutoMoveLine
                Dim PFRetractCFPrehitLine As Line = _PFRetractCFPrehitLine
                ' The local refers to the caller's list object, so the caller sees every addition.
                Dim PointOnLineOfInterestList As List(Of ClsWrapperCadPointOnSurface) = _PointOnLineOfInterestList

                Dim Point As Point = AutoMoveLine.Point
                Dim Vector As Vektor3 = AutoMoveLine.Vector
#End Region
                With cadPoint
                    ' The flags are cleared before the tests so a result from an earlier run
                    ' cannot carry over.
                    .IsPointOnLine = False
                    .IsPointOnLineOfInterest = False

                    .OnAutoLine.ID = $"{cadPoint.ID}_AL"
                    .OnAutoLine.Vector = MoveLineUpVektor
                    .OnAutoLine.Point = cadPoint.Point.ProjectToLine(AutoMoveLine)

                    ' Signed distance of the foot from the auto move line's start, negative when
                    ' the foot lies before the start along the line's vector.
                    Dim D1Vector As Point = cadPoint.OnAutoLine.Point - Point
                    .D1 = D1Vector.Lenght()
                    If D1Vector.ToVector().IstGegenläufig(Vector) Then .D1 *= -1

                    ' D1 has an Range from 0 to AutoMoveLine.length
                    ' so we can restrict the CadPoints to Hit or not
                    ' with the following code we can proof IsPointOnLine
                    If .D1 >= 0 AndAlso
                       .D1 <= AutoMoveLine.Length Then
                        ' if wider needanalyzing we can use a 'tolerance'
                        .IsPointOnLine = True
                    End If

                    If .IsPointOnLine Then

                        Dim LineCADPointToPointOnAutoLine As New Line(.Point, .OnAutoLine.Point)
                        .LineCADPointToPointOnAutoLine = LineCADPointToPointOnAutoLine
                        .OnRetractPrehitLine.ID = $"{cadPoint.ID}_PRL"
                        .OnRetractPrehitLine.Vector = MoveLineUpVektor
                        ' The crossing is taken against the line the caller passes, which
                        ' ComputeAutoMoveDistances has moved against the up vector by twice
                        ' Prehit.
                        .OnRetractPrehitLine.Point = Point3.IntersectLineLine(LineCADPointToPointOnAutoLine, PFRetractCFPrehitLine)
                        Dim D2Vector As Point = .OnAutoLine.Point - .OnRetractPrehitLine.Point
                        .D2 = D2Vector.Lenght()
                        ' D2 keeps its sign when the foot-minus-crossing direction, projected on
                        ' the up vector, is reported by IstGegenläufig as running against the
                        ' negated up vector. Otherwise it is negated and the point cannot qualify.
                        If D2Vector.ToNormalizedVector.ProjectedToVector(MoveLineUpVektor).IstGegenläufig(-MoveLineUpVektor) Then
                            ' The point qualifies when it lies no farther from its foot than the
                            ' crossing does. For example, a point 4 from its foot with D2 = 3 does
                            ' not qualify.
                            If LineCADPointToPointOnAutoLine.Length <= .D2 Then
                                ' Drop
                                .IsPointOnLineOfInterest = True
                                ' Note : at here we must not examine the Vector of the CAD point
                                ' but the Vector of its Neighbour
                                PointOnLineOfInterestList.Add(cadPoint)
                            End If
                        Else
                            .D2 *= -1
                        End If

                        ' Set only for points on the line; other points keep the D2 and D3 values
                        ' from any earlier run.
                        .D3 = (.Point - .OnAutoLine.Point).Lenght()

                    End If
                End With


                Return True
            Catch ex As Exception
                Trace.WriteLine($"{strMethodeName} Exception => {ex.Message}")
                MessageBox.Show(ex.Message, strMethodeName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Function


    End Class


End Namespace
