Option Strict On
Option Explicit On

Namespace WriteToPCD.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Public Class ResourceWriteToPCD

        Private Shared resourceMan As Global.System.Resources.ResourceManager
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Common.WriteToPCD.WriteToPCD.Resources.ResourceWriteToPCD", GetType(ResourceWriteToPCD).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        Public Shared ReadOnly Property Displayname_Description_KantenPunktVektorIsEdgeVector_Option2() As String
            Get
                Return ResourceManager.GetString("Displayname_Description_KantenPunktVektorIsEdgeVector_Option2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_MerkmalID_Option1() As String
            Get
                Return ResourceManager.GetString("Displayname_MerkmalID_Option1", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Displayname_MerkmalID_Option2() As String
            Get
                Return ResourceManager.GetString("Displayname_MerkmalID_Option2", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property PCDComment_PleaseMoveTheProbeToTheCenterOf() As String
            Get
                Return ResourceManager.GetString("PCDComment_PleaseMoveTheProbeToTheCenterOf", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgErrorInAlignmentVerification_ERRORNotEnoughLevelRotateOriginFeatures() As String
            Get
                Return ResourceManager.GetString("msgErrorInAlignmentVerification_ERRORNotEnoughLevelRotateOriginFeatures", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgModEinlesenVon() As String
            Get
                Return ResourceManager.GetString("msgModEinlesenVon", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgModFeatureSchreiben() As String
            Get
                Return ResourceManager.GetString("msgModFeatureSchreiben", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgNotEnoughHauptaufnahmepunkte() As String
            Get
                Return ResourceManager.GetString("msgNotEnoughHauptaufnahmepunkte", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property msgNotEnoughLevelFeatures() As String
            Get
                Return ResourceManager.GetString("msgNotEnoughLevelFeatures", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
