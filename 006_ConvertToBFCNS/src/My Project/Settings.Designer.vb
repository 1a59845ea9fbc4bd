'------------------------------------------------------------------------------
' The settings of ConvertToBFC_NS (Settings.settings), in the form the settings designer writes.
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The company (ENUM_COMPANIES) whose conventions the CSV files follow; 0 is None.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property SelectedFirma() As Integer
            Get
                Return CType(Me("SelectedFirma"), Integer)
            End Get
            Set(value As Integer)
                Me("SelectedFirma") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.ConvertToBFC_NS.My.MySettings
            Get
                Return Global.ConvertToBFC_NS.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
