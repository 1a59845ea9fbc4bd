' Wraps one runout point from an INS file as a bindable view model. The constructor copies the
' point's name and coordinates into properties that raise change notices, and wraps its surface,
' edge and plane vectors in VectorView objects. When a PCDLRN command is supplied, it keeps that
' command and a ClsUID made from it. Four relay commands, each built on first use, use the UID to
' find that command again in its parent collection, set the insertion point after it and write a
' point there. The problem flags are read from and written to the wrapped runout point. A list
' check decides whether a matching point already exists, judged by distance and edge-vector angle.
Imports System.ComponentModel
Imports System.Windows
Imports Common.CADAccessLibrary.Enumerations

Namespace ViewModel
''' <summary>
''' Raises PropertyChanged from the setters of CADPointView, FeatureID, Name, X, Y, Z,
''' DistanceToPlane and the two flag properties. The setters of cmdESF, UID, RunoutPoint and the
''' three vector views raise none.
''' </summary>
Public Class RunoutPointView
    Implements INotifyPropertyChanged

    Private Const PIERCE_DIST As Double = 5

    ''' <summary>
    ''' Holds the command the point belongs to. It is Nothing when the constructor got no command,
    ''' and each write command replaces it with the command found again through UID.
    ''' </summary>
    Private _cmdESF As PCDLRN.Command
    ''' <summary>
    ''' Holds the Hi and Lo parts that FindByUniqueID uses to look cmdESF up again in its parent
    ''' collection before every write.
    ''' </summary>
    Private _UID As Common.PCDWrapper.ClsUID


#Region "bound properties"

    ''' <summary>
    ''' The flag properties read and write through this object. The constructor copies its
    ''' coordinates only once, so later changes to its Point do not show in X, Y or Z.
    ''' </summary>
    Private _RunoutPoint As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint

    Protected _CADPointView As CADPointView
    Protected _FeatureID As String
    Protected _Name As String
    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    ''' <summary>
    ''' Starts as NaN, so an unset distance differs from every real distance, zero included.
    ''' </summary>
    Protected _DistanceToPlane As Double = Double.NaN

    ''' <summary>
    ''' Each write command is created on the first read of its property and then reused, so every
    ''' binding shares one instance.
    ''' </summary>
    Private _Command_WritePointWithSurfaceVector As Common.BasisKlassen.RelayCommand.RelayCommand
    Private _Command_WritePointWithEdgeVector As Common.BasisKlassen.RelayCommand.RelayCommand
    Private _Command_WritePointWithPlaneVector As Common.BasisKlassen.RelayCommand.RelayCommand
    Private _Command_WriteEdgePoint As Common.BasisKlassen.RelayCommand.RelayCommand

    ' Declare the event
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    ''' <summary>
    ''' Leaves every field at its default, so RunoutPoint is Nothing. The flag properties and
    ''' ProblemStatusWithRunoutPoint need RunoutPoint to be assigned before they are read.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Erzeugt eine RunoutPointView aus einem RunoutPoint
    ''' </summary>
    ''' <param name="_RunoutPoint"></param>
    ''' <param name="_cmdESF"></param>
    ''' <param name="_RunoutCADPointView"></param>
    Sub New(ByVal _RunoutPoint As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint,
            ByVal _cmdESF As PCDLRN.Command, Optional _RunoutCADPointView As CADPointView = Nothing)

        ' Any exception in this block is shown in a warning box and not passed on, so the caller
        ' gets a partly filled object instead of an error.
        Try

            'Runoutpoint ist='s Element, auf das die VIew sich bezieht
            Me.RunoutPoint = _RunoutPoint
            ' Writes to the backing fields directly, so no PropertyChanged is raised for Name, X,
            ' Y or Z during construction.
            Me._Name = _RunoutPoint.Name
            Me._X = _RunoutPoint.Point.X
            Me._Y = _RunoutPoint.Point.Y
            Me._Z = _RunoutPoint.Point.Z
            ' Each vector gets its own VectorView. UpdatePoint, the write commands and
            ' IsPointAlreadyPresentInList read these later.
            Me.SurfaceVectorView = New VectorView(_RunoutPoint.SurfaceVector)
            Me.EdgeVectorView = New VectorView(_RunoutPoint.EdgeVector)
            Me.PlaneVectorView = New VectorView(_RunoutPoint.PlaneVector)
            ' Without a command, cmdESF, UID and FeatureID stay Nothing. All four write commands
            ' then return at their first check without writing anything, and RunoutView builds its
            ' delta points this way.
            If Not _cmdESF Is Nothing Then
                Me.cmdESF = _cmdESF
                ' The write commands need both cmdESF and this UID, because they look the command
                ' up again by Hi and Lo instead of using the stored reference directly.
                Me.UID = New Common.PCDWrapper.ClsUID(Me.cmdESF)
                Me.FeatureID = _cmdESF.ID
            End If

            ' Goes through the setter, so PropertyChanged for CADPointView is raised. Nothing is
            ' accepted here, since the parameter is optional.
            Me.CADPointView = _RunoutCADPointView

        Catch ex As Exception
            MessageBox.Show(ex.Message, "RunoutPointView - Sub New(1)", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    Public Property cmdESF() As PCDLRN.Command
        Get
            Return _cmdESF
        End Get
        Set(ByVal value As PCDLRN.Command)
            _cmdESF = value
        End Set
    End Property

    Public Property UID() As Common.PCDWrapper.ClsUID
        Get
            Return _UID
        End Get
        Set(ByVal value As Common.PCDWrapper.ClsUID)
            _UID = value
        End Set
    End Property

    ''' <summary>
    ''' Verwaltet allen Mist, der sich im Automaten ergeben kann.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property RunoutPoint() As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint
        Get
            Return _RunoutPoint
        End Get
        Set(ByVal Value As Common.ProcessINSFile.ProcessINSFile.oRunoutPoint)
            Me._RunoutPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' The zero-read flag wins over the incorrect flag: with both set, the result is the name
    ''' RUNOUTPOINT_FROM_AUTOMATION_IS_ZERO, and with neither it is an empty string. The value is
    ''' worked out on every read from the two flags of RunoutPoint.
    ''' </summary>
    ReadOnly Property ProblemStatusWithRunoutPoint() As String
        Get
            Dim pStr As String
            If Me.IsReadFromAutomationReturnsZero Then
                pStr = ENUM_PROBLEM_STATUS_RUNOUTPOINT.RUNOUTPOINT_FROM_AUTOMATION_IS_ZERO.ToString

            ElseIf Me.IsRunoutpointFromAutomationIncorrect Then
                pStr = ENUM_PROBLEM_STATUS_RUNOUTPOINT.RUNOUTPOINT_IS_INCORRECT.ToString

            Else
                pStr = String.Empty
            End If

            Return pStr
        End Get
    End Property

    ''' <summary>
    ''' Optional link to a CAD point view, passed to the constructor. It may be Nothing.
    ''' </summary>
    Property CADPointView() As CADPointView
        Get
            Return _CADPointView
        End Get
        Set(ByVal Value As CADPointView)
            _CADPointView = Value
            Me.OnPropertyChanged("CADPointView")
        End Set
    End Property

    Property FeatureID() As String
        Get
            Return _FeatureID
        End Get
        Set(ByVal Value As String)
            _FeatureID = Value
            Me.OnPropertyChanged("FeatureID")
        End Set
    End Property

    Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
            Me.OnPropertyChanged("Name")
        End Set
    End Property

    ''' <summary>
    ''' X coordinate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal Value As Double)
            _X = Value
            Me.OnPropertyChanged("X")
        End Set
    End Property

    ''' <summary>
    ''' Y coordinate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal Value As Double)
            _Y = Value
            Me.OnPropertyChanged("Y")
        End Set
    End Property

    ''' <summary>
    ''' Z coordinate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal Value As Double)
            _Z = Value
            Me.OnPropertyChanged("Z")
        End Set
    End Property

    ''' <summary>
    ''' No code in this class assigns it after construction, so it reads NaN until a caller sets it.
    ''' </summary>
    Property DistanceToPlane() As Double
        Get
            Return _DistanceToPlane
        End Get
        Set(ByVal Value As Double)
            _DistanceToPlane = Value
            Me.OnPropertyChanged("DistanceToPlane")
        End Set
    End Property

    ''' <summary>
    ''' Builds a new point from X, Y and Z on every read, so it follows later edits to those
    ''' properties rather than RunoutPoint.Point.
    ''' </summary>
    ReadOnly Property Point() As Common.Math.WAI.Point
        Get
            Return New Common.Math.WAI.Point(Me.X, Me.Y, Me.Z)

        End Get
    End Property

    ''' <summary>
    ''' Steps back from Point along the edge vector by TresholdCADUpdate times 10. With the default
    ''' 0.1 the factor is 1, so Point (10, 5, 0) with edge vector (1, 0, 0) gives (9, 5, 0).
    ''' RunoutView copies this into its CAD coordinates.
    ''' </summary>
    ReadOnly Property UpdatePoint() As Common.Math.WAI.Point
        Get
            Return Me.Point - SharedSettingsView.TresholdCADUpdate * 10 * Me.EdgeVectorView.Vector
        End Get
    End Property

    ''' <summary>
    ''' These are auto-properties filled in the constructor. Replacing one raises no
    ''' PropertyChanged.
    ''' </summary>
    Property SurfaceVectorView() As VectorView

    Property EdgeVectorView() As VectorView

    Property PlaneVectorView() As VectorView

    ''' <summary>
    ''' Reads and writes the flag on the wrapped RunoutPoint object itself, not on a copy held by
    ''' this view, so RunoutPoint must be set.
    ''' </summary>
    Property IsReadFromAutomationReturnsZero() As Boolean
        Get
            Return Me.RunoutPoint.IsReadFromAutomationReturnsZero
        End Get
        Set(ByVal Value As Boolean)
            Me.RunoutPoint.IsReadFromAutomationReturnsZero = Value
            Me.OnPropertyChanged("IsReadFromAutomationReturnsZero")
        End Set
    End Property

    ''' <summary>
    ''' Works like the zero-read flag and also feeds ProblemStatusWithRunoutPoint, where it counts
    ''' only when the zero-read flag is False.
    ''' </summary>
    Property IsRunoutpointFromAutomationIncorrect() As Boolean
        Get
            Return Me.RunoutPoint.IsRunoutpointFromAutomationIncorrect
        End Get
        Set(ByVal Value As Boolean)
            Me.RunoutPoint.IsRunoutpointFromAutomationIncorrect = Value
            Me.OnPropertyChanged("IsRunoutpointFromAutomationIncorrect")
        End Set
    End Property

    ''' <summary>
    '''Der Punkt wird der Featureliste hinzugefügt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_WritePointWithSurfaceVector() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            ' Created only once, so the lambda captures Me, and every run uses the current cmdESF,
            ' UID, Name, Point and vector values.
            If Me._Command_WritePointWithSurfaceVector Is Nothing Then
                ' Looks the command up again by UID in the parent collection of the stored
                ' command, places the insertion point right after it, then writes a vector point
                ' named "SURFA_" plus Name at Point with the surface vector's I, J, K. For Name
                ' "P1" the point is "SURFA_P1". The second argument returns True in every case.
                Me._Command_WritePointWithSurfaceVector = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj)
                                                                                                           Try


                                                                                                               ' Returns without a message unless the constructor
                                                                                                               ' got a command, because both cmdESF and UID come
                                                                                                               ' only from that argument.
                                                                                                               If Me.cmdESF Is Nothing OrElse Me.UID Is Nothing Then
                                                                                                                   Exit Sub
                                                                                                               End If

                                                                                                               '1. Das Root der Command Collection

                                                                                                               Dim myCommands As PCDLRN.Commands = Me._cmdESF.Parent

                                                                                                               '2. Im Root nach dem Element suchen
                                                                                                               Me.cmdESF = myCommands.FindByUniqueID(Me.UID.Hi, Me.UID.Lo)

                                                                                                               '3. Den Schreibmarker positionieren
                                                                                                               myCommands.InsertionPointAfter(Me.cmdESF)

                                                                                                               '4. Punkt schreiben
                                                                                                               Write.AddAVectorPointtoThePP("SURFA_" & Me.Name, Me.Point.X, Me.Point.Y, Me.Point.Z, Me.SurfaceVectorView.I, Me.SurfaceVectorView.J, Me.SurfaceVectorView.K, Me.cmdESF)
                                                                                                           Catch ex As Exception
                                                                                                               ' Errors from the lookup, the insertion or the write
                                                                                                               ' are shown as a warning and are not passed on to
                                                                                                               ' the caller.
                                                                                                               MessageBox.Show(ex.Message, "RunoutPointView - Command_WritePointWithSurfaceVector()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                           End Try
                                                                                                       End Sub, Function() True)

            End If

            Return Me._Command_WritePointWithSurfaceVector
        End Get

    End Property

    ''' <summary>
    '''Der Punkt wird der Featureliste hinzugefügt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_WritePointWithEdgeVector() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_WritePointWithEdgeVector Is Nothing Then
                ' Same steps and checks as the surface command, but the point is named "EDGE_"
                ' plus Name and written with the edge vector's I, J, K.
                Me._Command_WritePointWithEdgeVector = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj)
                                                                                                         Try


                                                                                                             If Me.cmdESF Is Nothing OrElse Me.UID Is Nothing Then
                                                                                                                 Exit Sub
                                                                                                             End If


                                                                                                             '1. Das Root der Command Collection

                                                                                                             Dim myCommands As PCDLRN.Commands = Me._cmdESF.Parent

                                                                                                             '2. Im Root nach dem Element suchen
                                                                                                             Me.cmdESF = myCommands.FindByUniqueID(Me.UID.Hi, Me.UID.Lo)

                                                                                                             '3. Den Schreibmarker positionieren
                                                                                                             myCommands.InsertionPointAfter(Me.cmdESF)

                                                                                                             '4. Punkt schreiben

                                                                                                             Write.AddAVectorPointtoThePP("EDGE_" & Me.Name, Me.Point.X, Me.Point.Y, Me.Point.Z, Me.EdgeVectorView.I, Me.EdgeVectorView.J, Me.EdgeVectorView.K, Me.cmdESF)
                                                                                                         Catch ex As Exception
                                                                                                             MessageBox.Show(ex.Message, "RunoutPointView - Command_WritePointWithEdgeVector()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                         End Try
                                                                                                     End Sub, Function() True)

            End If

            Return Me._Command_WritePointWithEdgeVector
        End Get

    End Property

    ''' <summary>
    '''Der Punkt wird der Featureliste hinzugefügt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_WritePointWithPlaneVector() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_WritePointWithPlaneVector Is Nothing Then
                ' Same steps and checks as the surface command, but the point is named "PLANE_"
                ' plus Name and written with the plane vector's I, J, K.
                Me._Command_WritePointWithPlaneVector = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj)
                                                                                                          Try


                                                                                                              If Me.cmdESF Is Nothing OrElse Me.UID Is Nothing Then
                                                                                                                  Exit Sub
                                                                                                              End If


                                                                                                              '1. Das Root der Command Collection

                                                                                                              Dim myCommands As PCDLRN.Commands = Me._cmdESF.Parent

                                                                                                              '2. Im Root nach dem Element suchen
                                                                                                              Me.cmdESF = myCommands.FindByUniqueID(Me.UID.Hi, Me.UID.Lo)

                                                                                                              '3. Den Schreibmarker positionieren
                                                                                                              myCommands.InsertionPointAfter(Me.cmdESF)

                                                                                                              '4. Punkt schreiben
                                                                                                              Write.AddAVectorPointtoThePP("PLANE_" & Me.Name, Me.Point.X, Me.Point.Y, Me.Point.Z, Me.PlaneVectorView.I, Me.PlaneVectorView.J, Me.PlaneVectorView.K, Me.cmdESF)
                                                                                                          Catch ex As Exception
                                                                                                              MessageBox.Show(ex.Message, "RunoutPointView - Command_WritePointWithPlaneVector()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                          End Try
                                                                                                      End Sub, Function() True)

            End If

            Return Me._Command_WritePointWithPlaneVector
        End Get

    End Property

    ''' <summary>
    '''Der Punkt wird der Featureliste hinzugefügt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Command_WriteEdgePoint() As Common.BasisKlassen.RelayCommand.RelayCommand
        Get
            If Me._Command_WriteEdgePoint Is Nothing Then
                ' Uses the same lookup and insertion steps, but hands the whole RunoutPoint model
                ' to Write.AddAEdgePointtoThePP instead of a name, point and vector. Edits made to
                ' X, Y or Z on this view are not part of what this call receives.
                Me._Command_WriteEdgePoint = New Common.BasisKlassen.RelayCommand.RelayCommand(Sub(obj)
                                                                                              Try


                                                                                                  If Me.cmdESF Is Nothing OrElse Me.UID Is Nothing Then
                                                                                                      Exit Sub
                                                                                                  End If


                                                                                                  '1. Das Root der Command Collection

                                                                                                  Dim myCommands As PCDLRN.Commands = Me._cmdESF.Parent

                                                                                                  '2. Im Root nach dem Element suchen
                                                                                                  Me.cmdESF = myCommands.FindByUniqueID(Me.UID.Hi, Me.UID.Lo)

                                                                                                  '3. Den Schreibmarker positionieren
                                                                                                  myCommands.InsertionPointAfter(Me.cmdESF)

                                                                                                  '4. Punkt schreiben
                                                                                                  Write.AddAEdgePointtoThePP(Me.RunoutPoint, Me.cmdESF)
                                                                                              Catch ex As Exception
                                                                                                  MessageBox.Show(ex.Message, "RunoutPointView - Command_WriteEdgePoint()", MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                              End Try
                                                                                          End Sub, Function() True)

            End If

            Return Me._Command_WriteEdgePoint
        End Get

    End Property

    ''' <summary>
    ''' Captions a string containing the
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' Uses the current culture's default number format. For example, X 1.5, Y 2 and Z 0 give
        ' "XYZ = [1.5, 2, 0]".
        Return String.Format("XYZ = [{0}, {1}, {2}]", Me.X, Me.Y, Me.Z)
    End Function

    ''' <summary>
    ''' Vergleicht die Runoutpoints eines Features
    ''' </summary>
    ''' <param name="ListToSearchForTheRunoutPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsPointAlreadyPresentInList(ByVal ListToSearchForTheRunoutPoint As List(Of RunoutPointView)) As Boolean

        ' Starts as False, so an empty list returns False. It also returns False after an error,
        ' because the Catch block leaves it unchanged.
        Dim _myReturn As Boolean
        Try


            _myReturn = False

            ' Stops at the first item that passes both tests. The list may contain this view
            ' itself, and then it matches itself at distance 0 and angle 0.
            For Each item As RunoutPointView In ListToSearchForTheRunoutPoint

                ' Straight-line distance between the two points, compared below with
                ' TresholdDistance (default 0.001).
                Dim myDistance As Double = (Me.Point - item.Point).Lenght
                ' CInt rounds halves to the nearest even number, so results from -0.5 to 0.5
                ' become 0. A result of 0.3 passes the test below, while 0.6 becomes 1 and fails.
                Dim myWinkel As Integer = CInt(Common.Math.WAI.Structures.Vektor3.WinkelZwischen(Me.EdgeVectorView.Vector, item.EdgeVectorView.Vector))

                ' Both tests must pass, and the distance test is strict. A point 0.0005 away with
                ' a matching edge direction counts as present, while one in the same place with a
                ' clearly different edge direction does not.
                If myDistance < SharedSettingsView.TresholdDistance AndAlso myWinkel = 0 Then
                    _myReturn = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' A Nothing list throws at For Each and lands here, so the method shows a warning and
            ' returns False.
            MessageBox.Show(ex.Message, "CADPointView - IsPointAlreadyPresentInList()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return _myReturn

    End Function

    ' Protect the virtual method by changing its visibility to protected.

    Protected Overridable Overloads Sub OnPropertyChanged(ByVal propertyName As String)
        ' Raise the event.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace
