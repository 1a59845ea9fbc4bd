' Pairs the runout point taken from a feature with the one taken from CAD, and keeps a third
' RunoutPointView holding their difference. Setting the CAD side also copies its command, UID,
' update point and plane vector into the inherited CAD fields. The delta is rebuilt whenever the
' CAD side is set, or the feature side is set while a CAD side exists.
Imports System.Windows
Imports Common.CADAccessLibrary.Enumerations

Namespace ViewModel
Public Class RunoutView
    Inherits VectorPointView

    ''' <summary>
    ''' Starts as UNKNOWN, and no code in this class changes it.
    ''' </summary>
    Protected _RunoutPointStatus As ENUM_STATUS_RUNOUTPOINT = ENUM_STATUS_RUNOUTPOINT.UNKNOWN
    Protected _RunoutPointFromFeatureView As RunoutPointView
    Protected _RunoutPointFromCADView As RunoutPointView

    Protected _RunoutPointDeltaView As RunoutPointView

    Sub New()
    End Sub

    Property RunoutPointStatus() As ENUM_STATUS_RUNOUTPOINT
        Get
            Return _RunoutPointStatus
        End Get
        Set(ByVal Value As ENUM_STATUS_RUNOUTPOINT)
            _RunoutPointStatus = Value
            Me.OnPropertyChanged("RunoutPointStatus")
        End Set
    End Property

    Property RunoutPointFromFeatureView() As RunoutPointView
        Get
            Return _RunoutPointFromFeatureView
        End Get
        Set(ByVal Value As RunoutPointView)
            _RunoutPointFromFeatureView = Value
            If _RunoutPointFromCADView IsNot Nothing Then UpdateDeltaView()
            Me.OnPropertyChanged("RunoutPointFromFeatureView")
        End Set
    End Property

    Property RunoutPointFromCADView() As RunoutPointView
        Get
            Return _RunoutPointFromCADView
        End Get
        Set(ByVal Value As RunoutPointView)
            ' Value must not be Nothing, because its members are read without a check. If the
            ' feature side is still unset, UpdateDeltaView fails inside and shows a warning, after
            ' the CAD fields have already been copied.
            _RunoutPointFromCADView = Value
            ' The slice point and plane vector from CAD, as the feature update writes them
            ' (SliceCAD_Coord, SliceCAD_Vector), for the XYZ file, vector point and update commands,
            ' which write to the ESF command of the CAD view.
            Cmd = Value.cmdESF
            UID = Value.UID
            XFromCAD = Value.UpdatePoint.X
            YFromCAD = Value.UpdatePoint.Y
            ZFromCAD = Value.UpdatePoint.Z
            IFromCAD = Value.PlaneVectorView.I
            JFromCAD = Value.PlaneVectorView.J
            KFromCAD = Value.PlaneVectorView.K
            ' The delta is recomputed when the CAD side is set, and when the feature side is set
            ' after the CAD side.
            UpdateDeltaView()
            Me.OnPropertyChanged("RunoutPointFromCADView")
        End Set
    End Property

    Property RunoutPointDeltaView() As RunoutPointView
        Get
            Return _RunoutPointDeltaView
        End Get
        Set(ByVal Value As RunoutPointView)
            _RunoutPointDeltaView = Value
            Me.OnPropertyChanged("RunoutPointDeltaView")
        End Set
    End Property

    ''' <summary>
    ''' Subtracts CAD from feature for the point and for each of the three vectors, component by
    ''' component. For example, feature (10, 5, 0) minus CAD (9.5, 5, 0) gives the delta point (0.5,
    ''' 0, 0). On any error it shows a warning, returns False and keeps the old delta.
    ''' </summary>
    Function UpdateDeltaView() As Boolean


        Dim myReturn As Boolean = False
        Try

            '2. Runoutpoint
            Dim _myRunoutPoint As New ProcessINSFile.ProcessINSFile.oRunoutPoint
            _myRunoutPoint.Point = Me.RunoutPointFromFeatureView.Point - Me.RunoutPointFromCADView.Point
            _myRunoutPoint.PlaneVector = Me.RunoutPointFromFeatureView.PlaneVectorView.Vector - Me.RunoutPointFromCADView.PlaneVectorView.Vector
            _myRunoutPoint.SurfaceVector = Me.RunoutPointFromFeatureView.SurfaceVectorView.Vector - Me.RunoutPointFromCADView.SurfaceVectorView.Vector
            _myRunoutPoint.EdgeVector = Me.RunoutPointFromFeatureView.EdgeVectorView.Vector - Me.RunoutPointFromCADView.EdgeVectorView.Vector

            ' Built without a command, so the write commands of the delta view do nothing.
            Me.RunoutPointDeltaView = New RunoutPointView(_RunoutPoint:=_myRunoutPoint, _cmdESF:=Nothing)


            myReturn = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CadSliceView - UpdateDeltaView ()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try


        Return myReturn
    End Function

End Class
End Namespace
