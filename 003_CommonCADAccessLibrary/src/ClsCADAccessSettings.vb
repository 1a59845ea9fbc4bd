' Holds the user's CAD access options and persists them as an XML file in the roaming application
' data folder. The options cover point grouping, point filter, CAD operation, slice tolerances,
' cutoff, tessellation, a feature position with direction and ID, and the chosen projection
' feature or feature set. GetFilename builds the file path and creates the folder if needed.
' XmlDeserialize reads that file or falls back to defaults, and XMLSerialize writes the current
' instance back. Both feature setters write LastSelectedFeatureType, so whichever feature property
' was assigned last marks the one to use.
Imports System.Windows
Imports Common.PCDWrapper

Public Class ClsCADAccessSettings

#Region ".. Constructor .."
    ''' <summary>
    ''' PCDFeature is assigned through its setter, so a new instance already reports
    ''' LastSelectedFeatureType as "ClsPCDFeature", while PCDFeatureSet stays Nothing until set. The
    ''' XML serializer also runs this constructor, so these defaults remain for any element missing
    ''' from the file.
    ''' </summary>
    Sub New()
        PCDFeature = New ClsPCDFeature()
        FilterByDistanceD1 = New ClsFilterByDistance()
        FilterByDistanceD2 = New ClsFilterByDistance()
    End Sub

#End Region

#Region ".. public Shared Functions .."
    Public Shared Function GetFilename() As String

        ' Stays Nothing only if building or creating the folder throws, so callers must handle a
        ' Nothing result.
        Dim _Filename As String = Nothing
        Dim _Caption = $"{NameOf(ClsCADAccessSettings)} - {NameOf(GetFilename)}"

        Try
            ' The folder is created on first use so that a later write of the settings file does
            ' not fail on a missing directory.
            Dim _Path = New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Contoso Instruments\CADAccessLibrary\")
            If Not _Path.Exists Then
                _Path.Create()
            End If
            Dim _Name = _Path.FullName + "CADAccessSettings.xml"
            Dim _XFile = New IO.FileInfo(_Name)
            ' Both branches return the same full path; the file need not exist, since
            ' XmlDeserialize treats a missing file as defaults.
            If _XFile.Exists Then
                _Filename = _XFile.FullName
            Else
                _Filename = _Name
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

        Return _Filename
    End Function

#End Region

#Region ".. Properties .."

    Public Property SelectedCADPointsGroup As Enumerations.ENUM_GROUP_CADPOINTS = Enumerations.ENUM_GROUP_CADPOINTS.OFF

    Public Property SelectedCADPointsFilter As Enumerations.ENUM_CADPOINTS_FILTER = Enumerations.ENUM_CADPOINTS_FILTER.ALL

    Public Property SelectedCADOperation As Enumerations.ENUM_CAD_OPERATION = Enumerations.ENUM_CAD_OPERATION.CADProjectPoint

    ''' <summary>
    ''' ClsPCDFeature kann auch als Projektionsobjekt auf der Messtrategieseite ausgewählt werden.
    ''' Die Property wird als Projektionsobjekt verwendet.
    ''' </summary>
    Public Property PCDFeature As ClsPCDFeature
        Get
            Return _PCDFeature
        End Get
        Set(value As ClsPCDFeature)
            ' Recording the type inside the setter keeps the marker in step with the assignment
            ' itself.
            Me.LastSelectedFeatureType = "ClsPCDFeature"
            _PCDFeature = value
        End Set
    End Property
    Private _PCDFeature As ClsPCDFeature

    Public Property FilterByDistanceD1 As ClsFilterByDistance
    Public Property FilterByDistanceD2 As ClsFilterByDistance

    Public Property PCDFeatureSet As ClsPCDFeatureSet
        Get
            Return _PCDFeatureSet
        End Get
        Set(value As ClsPCDFeatureSet)
            ' Example: setting PCDFeature and then PCDFeatureSet leaves "ClsPCDFeatureSet";
            ' assigning PCDFeature again switches the marker back.
            Me.LastSelectedFeatureType = "ClsPCDFeatureSet"
            _PCDFeatureSet = value
        End Set
    End Property
    Private _PCDFeatureSet As ClsPCDFeatureSet

    ''' <summary>
    ''' Zuordnung, welcher Feature-Typ zuletzt als Geoemtrieparameter ausgewählt wurde
    ''' wichtig beim Posten. Es kann nur ein Feature-Typ verwendet werden.
    ''' </summary>
    Public Property LastSelectedFeatureType As String
#End Region

#Region ".. Variables .."
    ''' <summary>
    ''' These initial values are the defaults used when no settings file exists or a value is absent
    ''' from it.
    ''' </summary>
    Protected _CADSliceTolerance As Double = 0.1
    Protected _CADSliceExTolerance As Double = 0.1
    Protected _CadCollectionSliceCadType As PCDLRN.ENUM_CAD_COLLECTIONS = CType(-1, PCDLRN.ENUM_CAD_COLLECTIONS)
    Protected _CutoffDistance As Double = 0
    Protected _ProjectPoints As Boolean = True
    Protected _SortPolylines As Boolean = True
    Protected _TessellationFactor As Double = 0.1
    Protected _FeatureX As Double = 0
    Protected _FeatureY As Double = 0
    Protected _FeatureZ As Double = 0
    Protected _FeatureI As Double = 0
    Protected _FeatureJ As Double = 0
    Protected _FeatureK As Double = 0
    Protected _FeatureID As String = String.Empty
#End Region
#Region ".. Properties .."
    ''' CadSlice Properties
    Public Property CADSliceTolerance As Double
        Get
            Return _CADSliceTolerance
        End Get
        Set(value As Double)
            ' Debug.Assert checks only in debug builds; in release builds the value is stored
            ' whatever it is.
            Debug.Assert(value > 0, $"Value must be greater than 0")
            _CADSliceTolerance = value
        End Set
    End Property

    ''' CadSlice Properties
    Public Property CADSliceExTolerance As Double
        Get
            Return _CADSliceExTolerance
        End Get
        Set(value As Double)
            Debug.Assert(value > 0, $"Value must be greater than 0")
            _CADSliceExTolerance = value
        End Set
    End Property

    ''' CadSliceEx Properties
    Public Property CadCollectionSliceCadType As PCDLRN.ENUM_CAD_COLLECTIONS
        Get
            Return _CadCollectionSliceCadType
        End Get
        Set(value As PCDLRN.ENUM_CAD_COLLECTIONS)
            _CadCollectionSliceCadType = value
        End Set
    End Property

    Public Property CutoffDistance As Double
        Get
            Return _CutoffDistance
        End Get
        Set(value As Double)
            ' Zero is allowed here, unlike the two slice tolerances, which must be above zero.
            Debug.Assert(value >= 0, $"Value must be greater than/equal 0")
            _CutoffDistance = value
        End Set
    End Property
    Public Property ProjectPoints As Boolean
        Get
            Return _ProjectPoints
        End Get
        Set(value As Boolean)
            _ProjectPoints = value
        End Set
    End Property

    Public Property SortPolylines As Boolean
        Get
            Return _SortPolylines
        End Get
        Set(value As Boolean)
            _SortPolylines = value
        End Set
    End Property
    Public Property TessellationFactor As Double
        Get
            Return _TessellationFactor
        End Get
        Set(value As Double)
            _TessellationFactor = value
        End Set
    End Property

    Public Property FeatureX As Double
        Get
            Return _FeatureX
        End Get
        Set(value As Double)
            _FeatureX = value
        End Set
    End Property
    Public Property FeatureY As Double
        Get
            Return _FeatureY
        End Get
        Set(value As Double)
            _FeatureY = value
        End Set
    End Property
    Public Property FeatureZ As Double
        Get
            Return _FeatureZ
        End Get
        Set(value As Double)
            _FeatureZ = value
        End Set
    End Property
    Public Property FeatureI As Double
        Get
            Return _FeatureI
        End Get
        Set(value As Double)
            _FeatureI = value
        End Set
    End Property
    Public Property FeatureJ As Double
        Get
            Return _FeatureJ
        End Get
        Set(value As Double)
            _FeatureJ = value
        End Set
    End Property
    Public Property FeatureK As Double
        Get
            Return _FeatureK
        End Get
        Set(value As Double)
            _FeatureK = value
        End Set
    End Property

    ''' <summary>
    ''' Feature-ID
    ''' </summary>
    ''' <returns></returns>
    Public Property FeatureID As String
        Get
            Return _FeatureID
        End Get
        Set(value As String)
            _FeatureID = value
        End Set
    End Property

#End Region


    Public Sub XMLSerialize(ByVal Dateiname As String)
        ' The serializer writes every public read/write property, including
        ' LastSelectedFeatureType and the nested feature objects; an existing file at that path is
        ' overwritten.
        Dim wxs = New System.Xml.Serialization.XmlSerializer(GetType(ClsCADAccessSettings))
        Dim wsw As New IO.StreamWriter(Dateiname)
        wxs.Serialize(wsw, Me)
        wsw.Flush()
        wsw.Close()
    End Sub

    Public Shared Function XmlDeserialize(ByVal Dateiname As String) As ClsCADAccessSettings

        Dim _Caption = $"{NameOf(ClsCADAccessSettings)} - {NameOf(XmlDeserialize)}"
        Dim _FileInfo As IO.FileInfo = Nothing
        ' Starts as a fresh default instance, so an empty file name, a missing file or a failed
        ' read all still return usable settings.
        Dim _Return As New ClsCADAccessSettings()
        Dim _XmlSerializer As System.Xml.Serialization.XmlSerializer = Nothing
        Dim _StreamReader As IO.StreamReader = Nothing
        Try
            ' check preconditions
            If String.IsNullOrEmpty(Dateiname) Then Return _Return

            Dim _Type As Type = GetType(ClsCADAccessSettings)
            Dim _Name As String = _Type.FullName
            _XmlSerializer = New System.Xml.Serialization.XmlSerializer(_Type)
            _FileInfo = New IO.FileInfo(Dateiname)
            ' A missing file is not created here; the defaults are returned and nothing is
            ' written.
            If _FileInfo.Exists Then
                _StreamReader = New IO.StreamReader(Dateiname)
                _Return = TryCast(_XmlSerializer.Deserialize(_StreamReader), ClsCADAccessSettings)
            End If

        Catch ex As Exception
            Try
                ' The reader still holds the file open and must be closed before the file can be
                ' deleted.
                If _StreamReader IsNot Nothing Then
                    _StreamReader.Close()
                End If
                ' A file that cannot be read, such as malformed XML, is replaced: it is deleted
                ' and the defaults in _Return are written to the same path. _Return still holds
                ' the defaults because the failed Deserialize never assigned it.
                If _FileInfo IsNot Nothing AndAlso _FileInfo.Exists Then
                    _FileInfo.Delete()
                End If
                _Return.XMLSerialize(Dateiname)

            Catch exa As Exception
                ' Only a failure of this recovery is shown to the user; the original read error is
                ' not reported.
                MessageBox.Show(exa.Message + vbCrLf + vbCrLf + Dateiname, _Caption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Finally
            _XmlSerializer = Nothing
            ' On success the reader is closed only here; on the error path it was already closed,
            ' and closing it again is allowed.
            If _StreamReader IsNot Nothing Then
                _StreamReader.Close()
            End If
        End Try

        Return _Return
    End Function

End Class
