' Describes one measurement feature as plain values: an ID, a type name, a theoretical point
' X/Y/Z, a main vector I/J/K, an edge vector I1/J1/K1, a surface vector I2/J2/K2, and the values D
' and L. It is filled either from a point and a vector or from a command wrapper, whose
' constructor picks the fields to read by object type. Each coordinate setter raises the class's
' own PropertyChanged event. The EdgeVektor and SurfaceVektor setters pass their components
' through those setters. Coordinates start as NaN, so unfilled values stay recognisable.
Imports System.ComponentModel
Imports System.Windows
Imports Common.Math
Imports Common.PCDWrapper
Imports PCDLRN

<Serializable()>
Public Class ClsPCDFeature

#Region ".. Constructor .."
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets only ID, point and main vector; FeatureType keeps its empty default and the edge and
    ''' surface components stay NaN.
    ''' </summary>
    Public Sub New(_ID As String, _Point As WAI.Point, _Vector As WAI.Vektor3)
        Me.ID = _ID
        Me.X = _Point.X
        Me.Y = _Point.Y
        Me.Z = _Point.Z
        Me.I = _Vector.I
        Me.J = _Vector.J
        Me.K = _Vector.K

    End Sub

    ''' <summary>
    ''' Reads the feature in two passes over the command type: first the main vector, then
    ''' type-specific extras. Any exception is shown in a message box and swallowed, so the object
    ''' keeps whatever was assigned before the failure. For example, an unsupported generic subtype
    ''' still leaves ID, point and main vector set.
    ''' </summary>
    Public Sub New(ByVal _WCmd As ClsCommandWrapper)
        Dim _Caption = $"{ConstClassName} - Sub New(2)"
        Try
            Dim _WFeature = _WCmd.WFeature
            ' One buffer is reused by every GetData call below; each successful call overwrites it
            ' before its values are read.
            Dim _PointData = New ClsPCDPointDataWrapper()
            Me.FeatureType = _WCmd.Type.ToString()
            Me.ID = _WCmd.ID
            Me.X = _WCmd.WFeature.TheoCenter.X
            Me.Y = _WCmd.WFeature.TheoCenter.Y
            Me.Z = _WCmd.WFeature.TheoCenter.Z

            ' Der Vektor muss je nach Objekttyp anders bestimmt werden.
            Select Case _WCmd.Type
                ' For these two types the main, edge and surface vectors are read field by field
                ' from the command instead of from the feature's theoretical vector.
                Case OBTYPE.BOLT_HOLE_PATTERN, OBTYPE.BCIRC
                    Me.I = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_VECTOR_I, 0), Double)
                    Me.J = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_VECTOR_J, 0), Double)
                    Me.K = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_VECTOR_K, 0), Double)
                    Me.EdgeVektor = New WAI.Vektor3() With {.I = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_I, 0), Double), .J = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_J, 0), Double), .K = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_K, 0), Double)}
                    Me.SurfaceVektor = New WAI.Vektor3() With {.I = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_SURFACE_I, 0), Double), .J = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_SURFACE_J, 0), Double), .K = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.THEO_SURFACE_K, 0), Double)}

                Case Else
                    ' The result of SetIJK is ignored here, because SetIJK itself already shows
                    ' any failure to the user.
                    Me.SetIJK(_WFeature.TheoVector)
            End Select

            Select Case _WCmd.Type
                Case OBTYPE.CIRCLE
                    Me.D = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.DIAMETER, 0), Double)

                Case OBTYPE.GENERIC_CONSTRUCTION
                    ' The generic construction subtype decides which extra data is read; its value
                    ' is kept as text via ToString.
                    Dim _ToggleNrInt = _WCmd.GetToggleValue(ENUM_FIELD_TYPES.GENERIC_FEATURE_TYPE)
                    Me.GenericFeatureType = _ToggleNrInt.ToString
                    Select Case _ToggleNrInt
                        Case ClsEnum.ENUM_GENERIC_FEATURE_TYPES.LINE
                            '--Vektor
                            If _WFeature.GetData(_PointData, FDATA_TYPES.THEO_POINT, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE, , ENUM_PLANE_TYPE.IPT_PLANE_ALL) Then
                                ' The line's direction goes into the edge vector, whose setter
                                ' also fills I1, J1 and K1.
                                Me.EdgeVektor = New WAI.Vektor3(_PointData.ToVector)
                            End If
                            '--Länge
                            If _WFeature.GetData(_PointData, FDATA_TYPES.DIMENSION, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE, , ENUM_PLANE_TYPE.IPT_PLANE_ALL) Then
                                ' Only the X component of the returned data is taken as the
                                ' length; the diameter below is taken the same way.
                                Me.L = _PointData.X
                            End If

                            If _WFeature.GetData(_PointData, FDATA_TYPES.THEO_DIAMETER, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE, , ENUM_PLANE_TYPE.IPT_PLANE_ALL) Then
                                Me.D = _PointData.X
                            End If

                        Case ClsEnum.ENUM_GENERIC_FEATURE_TYPES.SPHERE
                            If _WFeature.GetData(_PointData, FDATA_TYPES.THEO_POINT, FDATA_DATASET.CommandValues, FDATA_COORDSYS.MACHINE, , ENUM_PLANE_TYPE.IPT_PLANE_ALL) Then
                                Me.EdgeVektor = New WAI.Vektor3(_PointData.ToVector)
                            End If
                        Case Else
                            ' Throwing here jumps to the catch below, so this text appears in the
                            ' message box and the remaining fields keep their defaults.
                            Throw New Exception(String.Format("Not yet supported OBTYPE.GENERIC_CONSTRUCTION - {0}", _ToggleNrInt))
                    End Select
                Case OBTYPE.BCIRC
                    Me.D = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.DIAMETER, 0), Double)

                ' Cylinder slice features keep the main vector taken from TheoVector and add only
                ' the edge vector read from the command fields.
                Case OBTYPE.BOLT_HOLE_PATTERN, OBTYPE.CYLINDER_SLICE_FEATURE
                    Me.EdgeVektor = New WAI.Vektor3() With {.I = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_I, 0), Double), .J = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_J, 0), Double), .K = CType(_WCmd.GetFieldValue(ENUM_FIELD_TYPES.EDGE_VECTOR_K, 0), Double)}

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

#Region ".. Properties .."
    ''' <summary>
    ''' Holds the command type's name as text; it stays empty when the object is built without a
    ''' command wrapper.
    ''' </summary>
    Public Property FeatureType As String = String.Empty

    ''' <summary>
    ''' für ENUM_GENERIC_FEATURE_TYPES wird OBTYPES.GENERIC_CONSTRUCTION als FeatureType verwendet.
    ''' GenericFeatureType (ENUM_GENERIC_FEATURE_TYPES.PLANE = 8) definiert dann den GenericType
    ''' </summary>
    ''' <returns></returns>
    Public Property GenericFeatureType As String

    Public Property ID As String = String.Empty
    Public Property X As Double
        Set(value As Double)
            _X = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.X))
        End Set
        Get
            Return _X
        End Get
    End Property
    Public Property Y As Double
        Set(value As Double)
            _Y = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.Y))
        End Set
        Get
            Return _Y
        End Get
    End Property
    Public Property Z As Double
        Set(value As Double)
            _Z = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.Z))
        End Set
        Get
            Return _Z
        End Get
    End Property

    ''' Vectors sind doppelt belegt. I, J, K wird als Vektor für Vektor3 verwendet.
    ''' IJK erhalten den Vektor eines Kreises bzw. eine Ebene.
    ''' I1, J1, K1 werden für die Kante verwendet.
    ''' I2, J2, K2 werden für die Fläche verwendet.
    Public Property I As Double
        Set(value As Double)
            _I = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.I))
        End Set
        Get
            Return _I
        End Get
    End Property
    Public Property J As Double
        Set(value As Double)
            _J = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.J))
        End Set
        Get
            Return _J
        End Get
    End Property
    Public Property K As Double
        Set(value As Double)
            _K = value
            RaisePropertyChanged(NameOf(K))
        End Set
        Get
            Return _K
        End Get
    End Property

    ''' <summary>
    ''' Setting this copies the components into I1, J1 and K1, which raises their change events.
    ''' Setting I1, J1 or K1 directly does not update the stored vector, so the two can differ.
    ''' </summary>
    Public Property EdgeVektor As WAI.Vektor3
        Get
            Return _EdgeVektor
        End Get
        Set(value As WAI.Vektor3)
            _EdgeVektor = value
            Me.I1 = value.I
            Me.J1 = value.J
            Me.K1 = value.K
        End Set
    End Property
    Private _EdgeVektor As WAI.Vektor3
    ''' <summary>
    ''' Uses the same one-way copy as EdgeVektor, here into I2, J2 and K2.
    ''' </summary>
    Public Property SurfaceVektor As WAI.Vektor3
        Get
            Return _SurfaceVektor
        End Get
        Set(value As WAI.Vektor3)
            _SurfaceVektor = value
            Me.I2 = value.I
            Me.J2 = value.J
            Me.K2 = value.K
        End Set
    End Property
    Private _SurfaceVektor As WAI.Vektor3
    Public Property I1 As Double
        Set(value As Double)
            _I1 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.I1))
        End Set
        Get
            Return _I1
        End Get
    End Property
    Public Property J1 As Double
        Set(value As Double)
            _J1 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.J1))
        End Set
        Get
            Return _J1
        End Get
    End Property
    Public Property K1 As Double
        Set(value As Double)
            _K1 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.K1))
        End Set
        Get
            Return _K1
        End Get
    End Property
    Public Property I2 As Double
        Set(value As Double)
            _I2 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.I2))
        End Set
        Get
            Return _I2
        End Get
    End Property
    Public Property J2 As Double
        Set(value As Double)
            _J2 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.J2))
        End Set
        Get
            Return _J2
        End Get
    End Property
    Public Property K2 As Double
        Set(value As Double)
            _K2 = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.K2))
        End Set
        Get
            Return _K2
        End Get
    End Property

    ''' <summary>
    ''' z. B. Bohrdurchmesser
    ''' </summary>
    Public Property D As Double
        Set(value As Double)
            _D = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.D))
        End Set
        Get
            Return _D
        End Get
    End Property

    ''' <summary>
    ''' z. B. Kreissektor-Länge
    ''' </summary>
    Public Property L As Double
        Set(value As Double)
            _L = value
            RaisePropertyChanged(NameOf(ClsPCDFeature.L))
        End Set
        Get
            Return _L
        End Get
    End Property

#End Region

#Region ".. public functions .."

    ''' <summary>
    ''' Returns this same instance, not a copy, so changes made through the result affect this
    ''' object.
    ''' </summary>
    Public Function GetPCDFeature() As ClsPCDFeature

        Return Me
    End Function
#End Region

#Region ".. private functions .."

    ''' <summary>
    ''' Setzen von I, j, K der Klasse mit Vektor3-Werten
    ''' </summary>
    ''' <param name="_V">Vektor3</param>
    ''' <returns>bool</returns>
    Private Function SetIJK(ByVal _V As WAI.Vektor3) As Boolean
        Dim _Caption = $"{ConstClassName} - {NameOf(SetIJK)}"
        Dim _Result As Boolean = False
        Try
            Me.I = _V.I
            Me.J = _V.J
            Me.K = _V.K
            _Result = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return _Result
    End Function

#End Region

#Region ".. event .."
    ''' <summary>
    ''' A class-specific event, not the framework's property-change interface, so listeners must
    ''' subscribe to this event directly.
    ''' </summary>
    Public Event PropertyChanged As EventHandler(Of PropertyChangedEventArgs)

    ''' <summary>
    ''' Every property setter here passes through this method, so a derived class that overrides it
    ''' sees each change by name.
    ''' </summary>
    Protected Overridable Sub RaisePropertyChanged(ByVal changedProperty As String)
        Dim args As New PropertyChangedEventArgs(changedProperty)
        RaiseEvent PropertyChanged(Me, args)
    End Sub

    ''' <summary>
    ''' Inside this class this name refers to the nested type, not the one from
    ''' System.ComponentModel; code outside names it as ClsPCDFeature.PropertyChangedEventArgs.
    ''' </summary>
    Public Class PropertyChangedEventArgs
        Inherits EventArgs

        Public Property ChangedProperty() As String
            Get
                Return m_ChangedProperty
            End Get
            Set(value As String)
                m_ChangedProperty = value
            End Set
        End Property
        Private m_ChangedProperty As String

        Public Sub New(changedPropertyName As String)
            Me.ChangedProperty = changedPropertyName
        End Sub
    End Class
#End Region

#Region ".. private variables .."
    ''' <summary>
    ''' Used in message box captions; the derived set class declares its own constant with the same
    ''' name, which its own constructor uses.
    ''' </summary>
    Private Const ConstClassName As String = "ClsPCDFeature"
    Private _D As Double = 0
    Private _L As Double = 0
    ''' <summary>
    ''' NaN marks a coordinate that was never set, while D and L start at 0.
    ''' </summary>
    Private _X As Double = Double.NaN
    Private _Y As Double = Double.NaN
    Private _Z As Double = Double.NaN
    'Je nach Objektyp bedeuten die Werte etwas anderes!
    Private _I As Double = Double.NaN
    Private _J As Double = Double.NaN
    Private _K As Double = Double.NaN
    Private _I1 As Double = Double.NaN
    Private _J1 As Double = Double.NaN
    Private _K1 As Double = Double.NaN
    Private _I2 As Double = Double.NaN
    Private _J2 As Double = Double.NaN
    Private _K2 As Double = Double.NaN

#End Region

End Class
