'------------------------------------------------------------------------------
' Strongly typed access to ResourceCSVConverter.resx, in the form the resource designer writes.
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Resources

Namespace CSVKonverter.Resources

    Public Class ResourceCSVConverter

        Private Shared resourceMan As ResourceManager
        Private Shared resourceCulture As CultureInfo

        Friend Sub New()
        End Sub

        Public Shared ReadOnly Property ResourceManager() As ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New ResourceManager("Common.Localization.CSVKonverter.Resources.ResourceCSVConverter", GetType(ResourceCSVConverter).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' Overrides the current thread's UI culture for every lookup through this class.
        ''' </summary>
        Public Shared Property Culture() As CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Public Shared ReadOnly Property Activity_Of() As String
            Get
                Return ResourceManager.GetString("Activity_Of", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ESFMatchCAD_NumberOfHits_ToolTip() As String
            Get
                Return ResourceManager.GetString("ESFMatchCAD_NumberOfHits_ToolTip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ESFMatchCAD_SearchDistance_ToolTip() As String
            Get
                Return ResourceManager.GetString("ESFMatchCAD_SearchDistance_ToolTip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property ESFMatchCAD_StepWidth_ToolTip() As String
            Get
                Return ResourceManager.GetString("ESFMatchCAD_StepWidth_ToolTip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property TheAssignedNormteilTypIsNotSupported_ToolTip() As String
            Get
                Return ResourceManager.GetString("TheAssignedNormteilTypIsNotSupported_ToolTip", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_Ready() As String
            Get
                Return ResourceManager.GetString("Activity_Ready", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_WritingAutomationCommandsFor() As String
            Get
                Return ResourceManager.GetString("Activity_WritingAutomationCommandsFor", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Activity_AutoInsertMovesFromCSVConverter() As String
            Get
                Return ResourceManager.GetString("Activity_AutoInsertMovesFromCSVConverter", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Caption_ErrorDuringImport() As String
            Get
                Return ResourceManager.GetString("Caption_ErrorDuringImport", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Error_FeatureCannotBeWritten() As String
            Get
                Return ResourceManager.GetString("Error_FeatureCannotBeWritten", resourceCulture)
            End Get
        End Property

        Public Shared ReadOnly Property Question_DoYouWantToContinue() As String
            Get
                Return ResourceManager.GetString("Question_DoYouWantToContinue", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
