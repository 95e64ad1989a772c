Namespace My

    ''' <summary>
    ''' The user-scoped settings of Settings.settings. MyRide's constructor sets them from MyRide.cfg
    ''' and saves them.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("None")>
        Public Property SaveVehicle() As Global.System.Windows.Forms.Keys
            Get
                Return CType(Me("SaveVehicle"), Global.System.Windows.Forms.Keys)
            End Get
            Set(value As Global.System.Windows.Forms.Keys)
                Me("SaveVehicle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SaveVehicle2() As String
            Get
                Return CType(Me("SaveVehicle2"), String)
            End Get
            Set(value As String)
                Me("SaveVehicle2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UnlockVehicle() As String
            Get
                Return CType(Me("UnlockVehicle"), String)
            End Get
            Set(value As String)
                Me("UnlockVehicle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property HasLowriderUpdate() As Boolean
            Get
                Return CType(Me("HasLowriderUpdate"), Boolean)
            End Get
            Set(value As Boolean)
                Me("HasLowriderUpdate") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.MyRide.My.MySettings
            Get
                Return Global.MyRide.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
