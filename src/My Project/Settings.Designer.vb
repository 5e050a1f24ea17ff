Namespace My

    'Form1 が読み書きする設定 (ユーザー スコープ)。
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property DebugMode() As Boolean
            Get
                Return CType(Me("DebugMode"), Boolean)
            End Get
            Set(value As Boolean)
                Me("DebugMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("30000")> _
        Public Property DocumentReadTimeoutTimer() As Integer
            Get
                Return CType(Me("DocumentReadTimeoutTimer"), Integer)
            End Get
            Set(value As Integer)
                Me("DocumentReadTimeoutTimer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2000")> _
        Public Property DocumentReadTimer() As Integer
            Get
                Return CType(Me("DocumentReadTimer"), Integer)
            End Get
            Set(value As Integer)
                Me("DocumentReadTimer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
        Public Property AJAXReadSleepTimer() As Integer
            Get
                Return CType(Me("AJAXReadSleepTimer"), Integer)
            End Get
            Set(value As Integer)
                Me("AJAXReadSleepTimer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property IsChangeUA() As Boolean
            Get
                Return CType(Me("IsChangeUA"), Boolean)
            End Get
            Set(value As Boolean)
                Me("IsChangeUA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowProcessEndMessage() As Boolean
            Get
                Return CType(Me("ShowProcessEndMessage"), Boolean)
            End Get
            Set(value As Boolean)
                Me("ShowProcessEndMessage") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.GoogleMapSearchInputCheckTool.My.MySettings
            Get
                Return Global.GoogleMapSearchInputCheckTool.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
