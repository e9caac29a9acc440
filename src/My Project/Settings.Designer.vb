'------------------------------------------------------------------------------
' User settings of Settings.settings: the folders and databases that the main window saves.
'------------------------------------------------------------------------------

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SourceServer() As String
            Get
                Return CType(Me("SourceServer"), String)
            End Get
            Set(value As String)
                Me("SourceServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SourceData() As String
            Get
                Return CType(Me("SourceData"), String)
            End Get
            Set(value As String)
                Me("SourceData") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SourceImages() As String
            Get
                Return CType(Me("SourceImages"), String)
            End Get
            Set(value As String)
                Me("SourceImages") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LogFolder() As String
            Get
                Return CType(Me("LogFolder"), String)
            End Get
            Set(value As String)
                Me("LogFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DestServer() As String
            Get
                Return CType(Me("DestServer"), String)
            End Get
            Set(value As String)
                Me("DestServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property DestDatabase() As String
            Get
                Return CType(Me("DestDatabase"), String)
            End Get
            Set(value As String)
                Me("DestDatabase") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.AlteVan.My.MySettings
            Get
                Return Global.AlteVan.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
