Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0")>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property bGruppieren() As Boolean
            Get
                Return CType(Me("bGruppieren"), Boolean)
            End Get
            Set
                Me("bGruppieren") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Suchlauf1() As Integer
            Get
                Return CType(Me("Suchlauf1"), Integer)
            End Get
            Set
                Me("Suchlauf1") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IsEinDrehenUeberWinkel() As Boolean
            Get
                Return CType(Me("IsEinDrehenUeberWinkel"), Boolean)
            End Get
            Set
                Me("IsEinDrehenUeberWinkel") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property IsMoveAfter() As Boolean
            Get
                Return CType(Me("IsMoveAfter"), Boolean)
            End Get
            Set
                Me("IsMoveAfter") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("10")>
        Public Property MoveDistance() As Double
            Get
                Return CType(Me("MoveDistance"), Double)
            End Get
            Set
                Me("MoveDistance") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterAlignment_L() As Integer
            Get
                Return CType(Me("CounterAlignment_L"), Integer)
            End Get
            Set
                Me("CounterAlignment_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterConstCircle_L() As Integer
            Get
                Return CType(Me("CounterConstCircle_L"), Integer)
            End Get
            Set
                Me("CounterConstCircle_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterCone_L() As Integer
            Get
                Return CType(Me("CounterCone_L"), Integer)
            End Get
            Set
                Me("CounterCone_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterCylinder_L() As Integer
            Get
                Return CType(Me("CounterCylinder_L"), Integer)
            End Get
            Set
                Me("CounterCylinder_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterDist() As Integer
            Get
                Return CType(Me("CounterDist"), Integer)
            End Get
            Set
                Me("CounterDist") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterGenericFeat_L() As Integer
            Get
                Return CType(Me("CounterGenericFeat_L"), Integer)
            End Get
            Set
                Me("CounterGenericFeat_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterLine_L() As Integer
            Get
                Return CType(Me("CounterLine_L"), Integer)
            End Get
            Set
                Me("CounterLine_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterPlane_L() As Integer
            Get
                Return CType(Me("CounterPlane_L"), Integer)
            End Get
            Set
                Me("CounterPlane_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterPoint_L() As Integer
            Get
                Return CType(Me("CounterPoint_L"), Integer)
            End Get
            Set
                Me("CounterPoint_L") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property CounterSlot_L() As Integer
            Get
                Return CType(Me("CounterSlot_L"), Integer)
            End Get
            Set
                Me("CounterSlot_L") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Common.WriteToPCD.My.MySettings
            Get
                Return Global.Common.WriteToPCD.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
