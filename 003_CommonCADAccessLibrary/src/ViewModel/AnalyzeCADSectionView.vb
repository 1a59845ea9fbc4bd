Imports Common.Math.WAI
Imports Point = Common.Math.WAI.Point
Imports PCDLRN
Imports Common.PCDWrapper
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows


Imports Common.Math.WAI.Tools
Imports Common.CADAccessLibrary.Enumerations
Imports Common.Math.WAI.Structures
Imports System.Windows.Data
Imports Common.BasisKlassen.RelayCommand
Imports Common.Localization.CSVKonverter.Resources

Namespace ViewModel
''' <summary>
''' View model for one section through the CAD model. It holds the intersected surface points and
''' the highest point, and it writes these points into the part program and deletes them again.
''' </summary>
Public Class AnalyzeCADSectionView
    Implements INotifyPropertyChanged
#Region "Private"
    Private _WrittenCommandsObservableCollection As ObservableCollection(Of ClsUID)
    Private _WrittenCommandsList As List(Of ClsUID)

    Protected _SearchDist As Double
    Protected _Point As Point
    Protected _SurfaceVector As Vektor3
    Protected _PlaneVector As Vektor3
    Protected _DirectionVector As Vektor3
    Protected _SearchVector As Vektor3
    Protected _HighestPointOnCAD As CADPointView

    Protected _Name As String
    Protected _Hits As Integer
    Protected _StepWidth As Double

    Protected _CadPointsViewList As List(Of CADPointView)
    Protected _CadPointsObservableCollection As ObservableCollection(Of CADPointView)
    Protected _CadPointsListCollectionView As ListCollectionView

    Protected _WrittenCommandsListCollectionView As ListCollectionView

    Private _Command_WriteCadPoints As RelayCommand
    Private _Command_DeleteCommands As RelayCommand
#End Region 'Private

#Region "Constructors"
    Sub New()
    End Sub

    ''' <summary>
    ''' Builds the section by intersecting the CAD model in the plus and minus directions from
    ''' Point. Any error is shown in a message box, and the object is then left partly set up.
    ''' </summary>
    Public Sub New(
                   ID As String,
                   _SearchDist As Double,
                   _NumberOfHits As Integer,
                   _Point As Point,
                   _SurfaceVector As Vektor3,
                   _PlaneVector As Vektor3,
                   _DirectionVector As Vektor3,
                   _SearchVector As Vektor3,
                   ByRef _cmd As Command
                   )
        Try
            Name = ID
            SearchDist = _SearchDist
            ' This is Double division. Zero hits gives Infinity or NaN rather than an exception.
            ' For example, 10 / 20 = 0.5.
            StepWidth = _SearchDist / _NumberOfHits
            Hits = _NumberOfHits

            Point = _Point
            SurfaceVector = _SurfaceVector
            PlaneVector = _PlaneVector
            DirectionVector = _DirectionVector
            SearchVector = _SearchVector

            ' Cmd and CAD have to be set before the intersections below, because CAD is passed in
            ' and Cmd is stored on every point.
            UID = New ClsUID(_cmd)
            Cmd = _cmd
            CAD = _cmd.Application.ActivePartProgram.CadModel

            'Planpunkte der CAD ermitteln
            _CadPointsViewList = New List(Of CADPointView)

            ' Each pass asks for half the hits. CInt rounds halves to even: 5 hits give 2.5 -> 2
            ' per pass, 7 hits give 3.5 -> 4. Each pass probes NumberOfHits + 1 lines.
            CadPointsViewList = IntersectPointsOnCad(
                                              Name & "_P",
                                            CInt(_NumberOfHits / 2),
                                            _SearchDist,
                                            ENUM_DIRECTION.PLUS,
                                            CAD
                                           )

            ' The same list already holds the plus points and is passed in again. GetPointByVector
            ' then runs over both passes together and marks one point in that list.
            CadPointsViewList = IntersectPointsOnCad(
                                              Name & "_M",
                                            CInt(_NumberOfHits / 2),
                                            _SearchDist,
                                            ENUM_DIRECTION.MINUS,
                                            CAD
                                           )
            'höchsten Punkt auf CAD ermittlen
            HighestPointOnCAD = GetPointByVector(CadPointsViewList, SearchVector)

            'ObservalbeCollection erzeugen
            Dim oC As New ObservableCollection(Of CADPointView)(CadPointsViewList)
            ' For a list source, GetDefaultView returns a ListCollectionView. TryCast gives
            ' Nothing for any other view type.
            CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(oC), ListCollectionView)

            WrittenCommandsList = New List(Of ClsUID)
            WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
            WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Sub New(2)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Wraps points that already exist. Hits is taken from the list size, not computed.
    ''' </summary>
    Public Sub New(
                   _sID As String,
                   _CADPointViewList As List(Of CADPointView),
                   ByRef _cmd As Command,
                   _StepWidth As Double, 'SteppWidth --> mann gibt Schrittweite an um eine Rechteck-Fläche darzustellen
                   _SearchDist As Double
                   )
        Try
            Name = _sID
            UID = New ClsUID(_cmd)
            Cmd = _cmd
            Hits = _CADPointViewList.Count
            SearchDist = _SearchDist
            StepWidth = _StepWidth

            'Schnittpunkte aufzeichnen
            CadPointsViewList = _CADPointViewList


            'ObservalbeCollection erzeugen
            CadPointsObservableCollection = New ObservableCollection(Of CADPointView)(_CADPointViewList)
            CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointsObservableCollection), ListCollectionView)

            WrittenCommandsList = New List(Of ClsUID)
            WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
            WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Sub New(3)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Converts runout points into CAD points and otherwise sets up the same state as the
    ''' constructor above.
    ''' </summary>
    Public Sub New(
                   _sID As String,
                   _RunoutPointViewList As List(Of RunoutPointView),
                   ByRef _cmd As Command,
                   _StepWidth As Double, 'SteppWidth --> mann gibt Schrittweite an um eine Rechteck-Fläche darzustellen
                   _SearchDist As Double
                   )
        Try
            Name = _sID
            UID = New ClsUID(_cmd)
            Cmd = _cmd
            Hits = _RunoutPointViewList.Count
            SearchDist = _SearchDist
            StepWidth = _StepWidth

            CadPointsViewList = New List(Of CADPointView)
            For Each Pnt As RunoutPointView In _RunoutPointViewList
                ' The converted point keeps the runout point's cmdESF as its command.
                Dim myPoint As CADPointView = New CADPointView(Pnt.Name, Pnt.RunoutPoint.Point, Pnt.RunoutPoint.SurfaceVector, Pnt.cmdESF)
                CadPointsViewList.Add(myPoint)
            Next
            'ObservalbeCollection erzeugen
            CadPointsObservableCollection = New ObservableCollection(Of CADPointView)(CadPointsViewList)
            CadPointsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(CadPointsObservableCollection), ListCollectionView)

            WrittenCommandsList = New List(Of ClsUID)
            WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
            WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Sub New(3)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' Zugriff auf das Command dass die Anaylse durchfüngt
    ''' </summary>
    ''' <value>Das Command</value>
    ''' <returns>das Command</returns>
    ''' <remarks></remarks>
    Public Property Cmd As Command

    ''' <summary>
    ''' Aktuell aufgerufenes CAD
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CAD As CadModel

    ''' <summary>
    ''' Dient das Command via Hi und Lo ID zu idetizieren
    ''' </summary>
    ''' <value>Command</value>
    ''' <returns>Command - UID, zur Identifizierung</returns>
    ''' <remarks></remarks>
    Public Property UID As ClsUID

    ''' <summary>
    ''' Observable Collection zur Liste an UID 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WrittenCommandsObservableCollection() As ObservableCollection(Of ClsUID)
        Get
            Return _WrittenCommandsObservableCollection
        End Get
        Set(ByVal value As ObservableCollection(Of ClsUID))
            _WrittenCommandsObservableCollection = value
        End Set
    End Property
    Public Property WrittenCommandsList() As List(Of ClsUID)
        Get
            Return _WrittenCommandsList
        End Get
        Set(ByVal value As List(Of ClsUID))
            _WrittenCommandsList = value
        End Set
    End Property

    ''' <summary>
    '''Tooltiptext SearchDistance
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tooltip_SearchDistance As String
        Get
            Return ResourceCSVConverter.ESFMatchCAD_SearchDistance_ToolTip
        End Get
    End Property

    ''' <summary>
    '''Tooltiptext NumberOfHits
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tooltip_NumberOfHits As String
        Get
            Return ResourceCSVConverter.ESFMatchCAD_NumberOfHits_ToolTip
        End Get
    End Property

    ''' <summary>
    '''Tooltiptext StepWidth
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tooltip_StepWidth As String
        Get
            Return ResourceCSVConverter.ESFMatchCAD_StepWidth_ToolTip
        End Get
    End Property

    Public Property SearchDist As Double
        Set(value As Double)
            _SearchDist = value
            Me.OnPropertyChanged("SearchDist")
        End Set
        Get
            Return _SearchDist
        End Get
    End Property

    Public Property Point As Point
        Set(value As Point)
            _Point = value
            OnPropertyChanged("Point")
        End Set
        Get
            Return _Point
        End Get
    End Property

    Public Property SurfaceVector As Vektor3
        Set(value As Vektor3)
            _SurfaceVector = value
            OnPropertyChanged("SurfaceVector")
        End Set
        Get
            Return _SurfaceVector
        End Get
    End Property

    Public Property PlaneVector As Vektor3
        Set(value As Vektor3)
            _PlaneVector = value
            OnPropertyChanged("PlaneVector")
        End Set
        Get
            Return _PlaneVector
        End Get
    End Property

    Public Property DirectionVector As Vektor3
        Set(value As Vektor3)
            _DirectionVector = value
            OnPropertyChanged("DirectionVector")
        End Set
        Get
            Return _DirectionVector
        End Get
    End Property

    Public Property SearchVector As Vektor3
        Set(value As Vektor3)
            _SearchVector = value
            OnPropertyChanged("SearchVector")
        End Set
        Get
            Return _SearchVector
        End Get
    End Property

    Public Property HighestPointOnCAD As CADPointView
        Set(value As CADPointView)
            _HighestPointOnCAD = value
            OnPropertyChanged("HighestPointOnCAD")
        End Set
        Get
            Return _HighestPointOnCAD
        End Get
    End Property

    Public Property Name As String
        Set(value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
        Get
            Return _Name
        End Get
    End Property

    Public Property Hits As Integer
        Set(value As Integer)
            _Hits = value
            OnPropertyChanged("Hits")
        End Set
        Get
            Return _Hits
        End Get
    End Property

    Public Property StepWidth As Double
        Set(value As Double)
            _StepWidth = value
            OnPropertyChanged("StepWidth")
        End Set
        Get
            Return _StepWidth
        End Get
    End Property

    Public Property CadPointsViewList As List(Of CADPointView)
        Set(value As List(Of CADPointView))
            _CadPointsViewList = value
            OnPropertyChanged("CadPointsViewList")
        End Set
        Get
            Return _CadPointsViewList
        End Get
    End Property

    Public Property CadPointsObservableCollection As ObservableCollection(Of CADPointView)
        Get
            Return _CadPointsObservableCollection
        End Get
        Set(ByVal value As ObservableCollection(Of CADPointView))
            _CadPointsObservableCollection = value
            OnPropertyChanged("CadPointsObservableCollection")
        End Set
    End Property

    Public Property CadPointsListCollectionView As ListCollectionView
        Get
            Return _CadPointsListCollectionView
        End Get
        Set(ByVal value As ListCollectionView)
            _CadPointsListCollectionView = value
            OnPropertyChanged("CadPointsListCollectionView")
        End Set
    End Property

    Public Property WrittenCommandsListCollectionView As ListCollectionView
        Get
            Return _WrittenCommandsListCollectionView
        End Get
        Set(ByVal value As ListCollectionView)
            _WrittenCommandsListCollectionView = value
            OnPropertyChanged("WrittenCommandsListCollectionView")
        End Set
    End Property

    ''' <summary>
    ''' Check alle CADPointViewList und schreibt diese ins Programm
    ''' </summary>
    ''' <value>Auslösen des Kommandos</value>
    ''' <returns>Command: WriteCadPoints</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_WriteCadPoints() As RelayCommand
        Get
            If _Command_WriteCadPoints Is Nothing Then
                ' CanExecute is always True. The Executed method checks for itself whether there
                ' is anything to do.
                _Command_WriteCadPoints = New RelayCommand(New Action(Of Object)(AddressOf Command_WriteCADPoints_Executed), New Predicate(Of Object)(Function() True))
            End If
            Return _Command_WriteCadPoints
        End Get
    End Property

    ''' <summary>
    ''' Check alle CADPointView und löscht diese
    ''' </summary>
    ''' <value>Auslösen des Kommandos</value>
    ''' <returns>Command: DeleteCommands</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_DeleteCommands() As RelayCommand
        Get
            If _Command_DeleteCommands Is Nothing Then
                _Command_DeleteCommands = New RelayCommand(New Action(Of Object)(AddressOf Command_DeleteCommands_Executed), New Predicate(Of Object)(Function() True))
            End If
            Return _Command_DeleteCommands
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Ermittelt den Suchabstand für die nächsten Punkte unter Einbeziehung des HighestPointOnCAD als Start
    ''' Fall 1: HighestPointOnCAD Echter Hübbel -> Suchabstand 10% ober
    ''' Fall 2: HighestPointOnCAD ist letzter oder erster Punkt -> Suchabstand 5% ober und 5% unter
    ''' </summary>
    ''' <param name="DirectionVector">Richtung der Suche, Orthogonal zur Suchrichtung der CAD-Punkte</param>
    ''' <param name="HighestPointOnCAD">maximalen Punkt des "Hügels" um dessen Umgebung gesucht wird</param>
    ''' <returns>Abstand der projizierten Nachbarpunkte, 0 wenn kein Nachbarpunkt vorhanden ist</returns>
    ''' <remarks></remarks>
    Function GetSearchDistance(DirectionVector As Vektor3, HighestPointOnCAD As CADPointView) As Double
        Dim DistFuture As Double = 0.0
        Try
            Dim i As Integer = CadPointsViewList.IndexOf(HighestPointOnCAD)
            Dim PointFuture As CADPointView = Nothing
            Dim PointPast As CADPointView = Nothing
            Dim VectorFuture As Point
            Dim VectorPast As Point

            'am Anfang oder Ende gibt es keinen Nachbarpunkt
            If i < 1 OrElse i >= CadPointsViewList.Count - 1 Then
                DistFuture = 0.0
                Exit Try
            End If

            PointFuture = CadPointsViewList(i + 1) 'in Richtung i+1
            PointPast = CadPointsViewList(i - 1) 'am Anfang oder Ende 

            If PointFuture Is Nothing OrElse PointPast Is Nothing Then
                DistFuture = 0.0
                Exit Try
            End If

            VectorFuture = (PointFuture.Point - HighestPointOnCAD.Point)
            VectorPast = (PointPast.Point - HighestPointOnCAD.Point)

            Dim ProjektVectorFuture As Vektor3 = Vektor3.GetOrthoganalProjectedVector(VectorFuture.ToVector, DirectionVector)
            Dim ProjektVectorPast As Vektor3 = Vektor3.GetOrthoganalProjectedVector(VectorPast.ToVector, DirectionVector)
            ' This is the span between the previous and the next neighbour after both offsets from
            ' the highest point are projected with DirectionVector. It is 0 on the early exits
            ' above.
            DistFuture = (ProjektVectorFuture - ProjektVectorPast).Lenght


        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - GetSearchDistance()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return DistFuture

    End Function

    ''' <summary>
    ''' Schneidet die Schnittpunkte des eines Einzelsensor Profils mit einem CAD als Punktewolke in regelmäßigen Abständen
    ''' </summary>
    ''' <param name="sId">Namenskonvention in der gerade vorgegangenen Reihnfolge</param>
    ''' <param name="NumberOfHits">Die Anzahl wieviele Schnittpunkte gewollt sind</param>
    ''' <param name="SearchDist">Die Entfernung innerhalb der gesucht wird</param>
    ''' <param name="_DirectionType">Gibt an in welcher Richtung innerhalb der Suchvektorebene gesucht wird</param>
    ''' <param name="CAD">CAD Datei</param>
    ''' <remarks></remarks>
    Function IntersectPointsOnCad(sId As String, NumberOfHits As Integer, SearchDist As Double, _DirectionType As ENUM_DIRECTION, CAD As CadModel) As List(Of CADPointView)

        Dim tmpCadPointViewList As New List(Of CADPointView)

        Try
            Dim StartPoint As New Point(Point)
            Dim tmpSurfaceVector As New Vektor3(SurfaceVector)

            ' This step is relative to the hits of this pass. For example, SearchDist 10 with 5
            ' hits gives a step of 2.
            Dim searchStep As Double = SearchDist / NumberOfHits
            ' Projecting the surface vector into the plane with normal PlaneVector gives the probe
            ' direction inside the section.
            Dim SearchVectorOnXAxis As Vektor3 = Vektor3.GetOrthoganalProjectedVectorToPlane(tmpSurfaceVector, PlaneVector)

            Dim SearchStartPoint As New Point
            Dim SearchPoint As New Point(StartPoint)
            ' The first probe starts SearchDist away along that direction and is shot back along
            ' the negative direction toward the surface.
            SearchPoint = StartPoint + SearchVectorOnXAxis * SearchDist

            Dim handle As CadHandle = CAD.GetEmptyCadHandle
            For i As Integer = 1 To NumberOfHits + 1
                ' After CAD_FOUND, StartPoint and tmpSurfaceVector are read as the hit point and
                ' its surface vector. They act as output arguments here, so their input values are
                ' overwritten on every call.
                Dim result As ENUM_CAD_RESULT = CAD.CADIntersectLine(
                        SearchPoint.X, SearchPoint.Y, SearchPoint.Z,   ' start point on the line to be checked for contact
                        -SearchVectorOnXAxis.I, -SearchVectorOnXAxis.J, -SearchVectorOnXAxis.K,   ' direction vector of the line to be checked for contact in (+X, +Y, +Z)
                        ENUM_CAD_GEOMETRY_FILTER_FLAGS.CAD_FILTER_PATCH, ' list of surface geometries to check for contact       
                        ENUM_CAD_VECTOR_OPTION.SPECIFY_SURFACE_VECTOR,              ' use specified vector for intersect points found     
                        ENUM_CAD_SURFACE_BOUNDARY_OPTION.INCLUDE_BOUNDARIES_OFF, ' boundary option for patch geometries
                        ENUM_CAD_LINE_INTERSECT_FLAGS.FIND_ANY_POINT_UNIDIRECTIONALLY, ' how to find the intersection point (Å®)          
                        StartPoint.X, StartPoint.Y, StartPoint.Z,    ' intersect point found (Å®)                              
                        tmpSurfaceVector.I, tmpSurfaceVector.J, tmpSurfaceVector.K,    ' surface vector at the intersect point (Å®)	     
                        handle) ' the handle of the cad geometry that contains the intersect point (Å®)

                ' The cross product is zero when the in-plane search direction is parallel to
                ' PlaneVector. In that case no sideways step exists, so the hit is not stored and
                ' the walk goes on as if it were a miss.
                If result = ENUM_CAD_RESULT.CAD_FOUND And Vektor3.Cross(PlaneVector, SearchVectorOnXAxis).Lenght > 0 Then
                    Dim cpview As New CADPointView(sId & tmpCadPointViewList.Count + 1, _
                                      StartPoint.X, StartPoint.Y, StartPoint.Z, tmpSurfaceVector.I, tmpSurfaceVector.J, tmpSurfaceVector.K, Cmd)
                    tmpCadPointViewList.Add(cpview)
                    ' Each hit is also appended to CadPointsViewList, so successive calls add to
                    ' the same shared list. At the end the shared list is what gets returned, not
                    ' only this pass's points.
                    CadPointsViewList.Add(cpview)

                    'momentaner letzter Punkt ist nun der Startpunkt
                Else
                    ' On a miss, the next probe is built from this probe's start point, so the
                    ' walk keeps going without a surface hit.
                    StartPoint = SearchPoint
                End If

                'neuen Suchvektor beginnend mit dem letzten StartPoint bestimmen
                SearchVectorOnXAxis = Vektor3.GetOrthoganalProjectedVectorToPlane(tmpSurfaceVector, PlaneVector)
                Dim SearchVectorOnYAxis As Vektor3
                SearchVectorOnYAxis = Vektor3.Cross(PlaneVector, SearchVectorOnXAxis)

                If _DirectionType = ENUM_DIRECTION.MINUS Then
                    ' MINUS walks to the other side of the start point.
                    SearchVectorOnYAxis = SearchVectorOnYAxis * -1.0
                End If

                ' The next start is one step sideways plus SearchDist out along the current probe
                ' direction.
                SearchPoint = (StartPoint + searchStep * SearchVectorOnYAxis + SearchVectorOnXAxis * SearchDist)

            Next

            If _DirectionType = ENUM_DIRECTION.MINUS Then
                ' The MINUS pass reverses only its own points and puts them in front of the points
                ' added by earlier passes.
                CadPointsViewList.RemoveRange(CadPointsViewList.Count - tmpCadPointViewList.Count, tmpCadPointViewList.Count)
                CadPointsViewList.InsertRange(0, RevertCadPointList(tmpCadPointViewList))
            End If

            tmpCadPointViewList = CadPointsViewList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - IntersectPointsOnCad()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return tmpCadPointViewList

    End Function

    ''' <summary>
    ''' Sucht den Punkt der in Richtung des Suchvektors der größte ist
    ''' </summary>
    ''' <param name="IntersectPointsOnCad"></param>
    ''' <param name="SearchDirection"></param>
    ''' <returns>Den gefunden Punkt, wenn nicht gefunden wird Nothing zurückgeliefert</returns>
    ''' <remarks>Alle CadPoints nach HöhenWerten auswerten, über die höhe des Höchsten Punktes hinaus, wird eine Punkt bestimmt
    ''' um vom höchsten Punkt den Suchvektor aufzuspannen</remarks>
    Function GetPointByVector(IntersectPointsOnCad As List(Of CADPointView), SearchDirection As Vektor3) As CADPointView

        Dim HighestPoint As CADPointView = Nothing

        Try
            ' A point is only taken if its distance is greater than -999. If every distance is at
            ' or below that, the result is Nothing.
            Dim tempDistance As Double = -999
            Dim pl As New Plane
            ' The reference plane passes through the feature point with SearchDirection as its
            ' normal, so "highest" means farthest along that vector from the feature point.
            pl.Point = New Point(Point)
            pl.Vector = SearchDirection

            For Each CadView As CADPointView In IntersectPointsOnCad

                Dim Distance As Double = Point3.DistancePointPlane(CadView.Point, pl)

                ' The strict comparison keeps the first point when distances tie.
                If Distance > tempDistance Then
                    tempDistance = Distance
                    HighestPoint = CadView
                    ' Every interim candidate gets its distance written too, so points that were
                    ' replaced later still carry a value.
                    HighestPoint.DistanceToFeatureAlongVector = Distance
                End If
            Next

            If Not HighestPoint Is Nothing Then
                HighestPoint.Status = ENUM_POINTSTATUS.HIGHEST_POINT

                With HighestPoint
                    ' This changes the name on the shared point object. Calling again on the same
                    ' list appends the suffix a second time.
                    .Name &= " (Highest)"
                End With
            End If


            Return HighestPoint

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CADPointView - GetPointByVector()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return HighestPoint


    End Function

    ''' <summary>
    ''' Die Reihenfolge der CAD-Points wird umgekehrt, damit die Namenskonvention in beide Richtungen gleich bleibt
    ''' </summary>
    ''' <param name="CadPointViewList">die zu ändernde Kopirichtung</param>
    ''' <returns>umgedrehte Liste</returns>
    ''' <remarks></remarks>
    Private Function RevertCadPointList(CadPointViewList As List(Of CADPointView)) As List(Of CADPointView)
        Dim tmpCadPointList As New List(Of CADPointView)

        Try
            'Namensliste umdrehen
            For j As Integer = CadPointViewList.Count - 1 To 0 Step -1
                tmpCadPointList.Add(CadPointViewList.Item(j))
            Next

            Return tmpCadPointList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - RevertCadPointList()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return tmpCadPointList
    End Function
#End Region 'Methods

#Region "Relaycommands"

#Region "Write PCD.CADPoints to PP"
    ''' <summary>
    ''' Die gefunden, bzw. konfigurierten CAD-Punkte des Surface Sensors werden ins PP geschrieben
    ''' </summary>
    ''' <remarks>aktuell kommt immer ein Win32 Kommando, daher wird ein SL-Command ergänzt</remarks>
    Private Sub Command_WriteCADPoints_Executed()
        'Kommentare sind eingebaut um EIN neues SL Command zu kreieren welches im Anschluss die gesammten Punkte speichert
        'So werden später auch die Punkte einzeln im PP namentlich angezeigt, und man erhält einen einzelnen Überblick, über die Punktabfolge im PP
        Try
            'Abbruch --> Wenn keine Punkte vorhanden
            If CadPointsListCollectionView Is Nothing OrElse CadPointsListCollectionView.Count = 0 Then Exit Sub
            'Abbruch --> Wenn Cmd und UID nicht vorhanden
            If Cmd Is Nothing OrElse UID Is Nothing Then Exit Sub

            'ein neues SenseLine Kommado wird mit einem CAD-SLICE einsatz vorbereitet
            Dim cmdSL As Command
            Dim pp As Commands = Cmd.Parent
            ' The insertion point is placed after the command this analysis belongs to, located
            ' again through its UID.
            cmdSL = pp.FindByUniqueID(UID.Hi, UID.Lo)
            pp.InsertionPointAfter(cmdSL) 'Insertionpoint nach dem letzten cmdSL setzen
            'der erste Befehl an CAD ist nur ein CAD-Slice kleinster Größe (kleiner als ein einzelner CAD-Punkt)
            cmdSL = pp.Add(CType(752, OBTYPE), True)
            ' Every inserted command is recorded by UID so that Command_DeleteCommands can find
            ' and remove it later. The list grows with each execution.
            WrittenCommandsList.Add(New ClsUID(cmdSL))
            cmdSL = pp.Add(CType(753, OBTYPE), True)
            WrittenCommandsList.Add(New ClsUID(cmdSL))
            cmdSL.Prev()
            cmdSL.ID = "CAD_SLICE_POINTS"  'CAD-SLICE mit einem erkennbaren Namen versehen

            ' The point commands go after the last command inserted above.
            pp.InsertionPointAfter(cmdSL)
            For Each item As Object In CadPointsListCollectionView
                Dim CADPoint As CADPointView = TryCast(item, CADPointView)
                If CADPoint IsNot Nothing Then
                    ' The returned command becomes the anchor for the next point, so the point
                    ' commands appear in the program in the same order as the view.
                    cmdSL = Write.AddAVectorPointtoThePP(CADPoint.Name, CStr(CADPoint.X), CStr(CADPoint.Y), CStr(CADPoint.Z), CStr(CADPoint.I), CStr(CADPoint.J), CStr(CADPoint.K), cmdSL)
                    WrittenCommandsList.Add(New ClsUID(cmdSL))
                End If
            Next

            'Observableliste aktualisieren
            WrittenCommandsObservableCollection = New ObservableCollection(Of ClsUID)(WrittenCommandsList)
            WrittenCommandsListCollectionView = TryCast(CollectionViewSource.GetDefaultView(WrittenCommandsObservableCollection), ListCollectionView)


        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Command_WriteCadPoints()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region 'Write PointView to PP

    ''' <summary>
    ''' Aktuell in der ListeCollectionView enthaltenen Commands werden gelöscht
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Command_DeleteCommands_Executed()
        Try
            'Abbruch --> Wenn keine Punkte vorhanden
            If WrittenCommandsListCollectionView Is Nothing OrElse WrittenCommandsListCollectionView.Count = 0 Then Exit Sub
            'Abbruch --> Wenn Cmd und UID nicht vorhanden
            If Cmd Is Nothing OrElse UID Is Nothing Then Exit Sub

            Dim pp As Commands = Cmd.Parent
            Dim startCMD As Command = pp.FindByUniqueID(UID.Hi, UID.Lo)
            ' The insertion point is reset after the analysis command so that later inserts start
            ' from there.
            pp.InsertionPointAfter(startCMD)

            Dim seleCMD As Command = Nothing

            For Each itemClsUID As ClsUID In WrittenCommandsObservableCollection
                If TypeOf itemClsUID Is ClsUID Then
                    ' UIDs whose command is no longer in the program give Nothing and are skipped.
                    ' A command the user has already deleted does not stop the loop.
                    seleCMD = pp.FindByUniqueID(itemClsUID.Hi, itemClsUID.Lo)
                    If Not seleCMD Is Nothing Then
                        seleCMD.Remove()
                    End If
                End If
            Next

            ' The observable collection and WrittenCommandsList are both cleared, and the write
            ' command builds the collection from that list again.
            WrittenCommandsObservableCollection.Clear()
            WrittenCommandsList.Clear()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AnalyzeCADSectionView - Command_DeleteCommands()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region 'Relaycommands


#Region "PropertyChanged"
    ''' <summary>
    ''' Notify-Funktion 
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region 'PropertyChanged

End Class
End Namespace
