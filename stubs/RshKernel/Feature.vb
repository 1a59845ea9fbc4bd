' STAND-IN for the outside RshKernel SDK (features and the BFC file). Written from the project's
' calls: each feature holds what is set on it and hands it back. Saving and loading a BFC file need
' an active licence, which the stand-in never has (see MLicense), so both are refused.
Imports RshKernel.Feature.VWMM
Imports RshKernel.Math

Namespace ValradexKernel.Feature

    ''' <summary>
    ''' The same SDK interface under its other name; RshKernel.Feature.IMMFeature inherits it.
    ''' </summary>
    Public Interface IMMFeature
        Function GetName() As String
    End Interface

End Namespace

Namespace RshKernel.Feature

    Public Interface IMMFeature
        Inherits ValradexKernel.Feature.IMMFeature
    End Interface

    ''' <summary>
    ''' A measurement feature: name, type, numbered settings (text, number, vector or tolerance),
    ''' comments and named strategy values. Reading a setting that was never added throws.
    ''' </summary>
    Public Class MMFeature
        Implements IMMFeature

        Private m_Name As String
        Private m_ProcessingName As MProcessingName
        Private ReadOnly m_Settings As New Dictionary(Of Integer, Object)
        Private ReadOnly m_Comments As New List(Of String)
        Private ReadOnly m_Strategies As New Dictionary(Of String, String)

        Private Class MTolerance
            Public Name As String
            Public Type As Integer
            Public Lower, Upper As Double
            Public OutputFlag As Boolean
        End Class

        Public Sub SetName(name As String)
            m_Name = name
        End Sub

        Public Function GetName() As String Implements IMMFeature.GetName
            Return m_Name
        End Function

        Public Sub SetFeatureType(method As MComputationMethod, processing As MProcessingName)
            m_ProcessingName = processing
        End Sub

        Public Function GetFeatureType() As MProcessingName
            Return m_ProcessingName
        End Function

        Public Sub AddSetting(key As Integer, value As String)
            m_Settings(key) = value
        End Sub

        Public Sub AddSetting(key As Integer, value As Double)
            m_Settings(key) = value
        End Sub

        Public Sub AddSetting(key As Integer, value As MGVectorT(Of Double))
            m_Settings(key) = value
        End Sub

        Public Sub AddSetting(key As Integer, name As String, tolType As Integer, lower As Double, upper As Double, outputFlag As Boolean)
            m_Settings(key) = New MTolerance With {.Name = name, .Type = tolType, .Lower = lower, .Upper = upper, .OutputFlag = outputFlag}
        End Sub

        Public Function GetStringSetting(key As Integer) As String
            Return CStr(m_Settings(key))
        End Function

        Public Function GetDoubleSetting(key As Integer) As Double
            Return CDbl(m_Settings(key))
        End Function

        Public Function GetVectorSetting(key As Integer) As MGVectorT(Of Double)
            Return DirectCast(m_Settings(key), MGVectorT(Of Double))
        End Function

        Public Sub GetToleranceSetting(key As Integer, ByRef name As String, ByRef tolType As Integer, ByRef lower As Double, ByRef upper As Double, ByRef outputFlag As Boolean)
            Dim tol = DirectCast(m_Settings(key), MTolerance)
            name = tol.Name : tolType = tol.Type : lower = tol.Lower : upper = tol.Upper : outputFlag = tol.OutputFlag
        End Sub

        Public Function GetNumberOfSettings() As Integer
            Return m_Settings.Count
        End Function

        Public Sub AddComments(comment As String)
            m_Comments.Add(comment)
        End Sub

        Public Function GetNumberOfComments() As UInteger
            Return CUInt(m_Comments.Count)
        End Function

        Public Function GetComments(index As UInteger) As String
            Return m_Comments(CInt(index))
        End Function

        Public Sub AddStrategy(name As String, value As String)
            m_Strategies(name) = value
        End Sub

        Public Function GetNumberOfStrategies() As Integer
            Return m_Strategies.Count
        End Function

        Public Function IsStrategyExist(name As String) As Boolean
            Return m_Strategies.ContainsKey(name)
        End Function

        Public Function GetStringStrategy(name As String) As String
            Return m_Strategies(name)
        End Function
    End Class

    ''' <summary>
    ''' A feature with a nominal geometry of type TNominal.
    ''' </summary>
    Public Class MMFeatureWithNominal(Of TNominal As MFNominal)
        Inherits MMFeature
        Private m_Nominal As TNominal

        Public Sub SetNominal(nominal As TNominal)
            m_Nominal = nominal
        End Sub

        Public Function GetNominal() As TNominal
            Return m_Nominal
        End Function
    End Class

    Public Class MMF_SurfacePoint
        Inherits MMFeatureWithNominal(Of MFSurfacePoint)
    End Class

    Public Class MMF_Circle
        Inherits MMFeatureWithNominal(Of MFCircle)
    End Class

    Public Class MMF_RoundSlot
        Inherits MMFeatureWithNominal(Of MFRoundSlot)
    End Class

    Public Class MMF_SquareSlot
        Inherits MMFeatureWithNominal(Of MFSquareSlot)
    End Class

    Public Class MMF_Sphere
        Inherits MMFeatureWithNominal(Of MFSphere)
    End Class

    Public Class MMF_Cone
        Inherits MMFeatureWithNominal(Of MFCone)
    End Class

    Public Class MMF_Cylinder
        Inherits MMFeatureWithNominal(Of MFCylinder)
    End Class

    Public Class MMF_RegularPolygon
        Inherits MMFeatureWithNominal(Of MFRegularPolygon)
    End Class

    ''' <summary>
    ''' A contour point built from surface points held in numbered input slots. An empty slot gives
    ''' Nothing.
    ''' </summary>
    Public Class MMF_ExtendedSurfacePoint
        Inherits MMFeature
        Private ReadOnly m_InputData As New Dictionary(Of MSurfacePointTypeId, MMF_SurfacePoint)

        Public Sub SetInputData(slot As MSurfacePointTypeId, point As MMF_SurfacePoint)
            m_InputData(slot) = point
        End Sub

        Public Function GetInputData(slot As MSurfacePointTypeId) As MMF_SurfacePoint
            Dim point As MMF_SurfacePoint = Nothing
            m_InputData.TryGetValue(slot, point)
            Return point
        End Function
    End Class

    ''' <summary>
    ''' Reads and writes BFC files, the SDK's own file of features. Both need an active licence.
    ''' </summary>
    Public Class MMFeatureStatic

        Public Sub SaveBFC(fileName As String, features As List(Of IMMFeature), options As Object)
            Security.MLicense.Demand("SaveBFC")
        End Sub

        Public Sub LoadBFC(fileName As String, features As List(Of IMMFeature), options As Object)
            Security.MLicense.Demand("LoadBFC")
        End Sub

    End Class

End Namespace
