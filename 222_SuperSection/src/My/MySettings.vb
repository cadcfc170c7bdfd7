' The My.Settings the program keeps between runs: the user configuration, host program and seed file paths the Draw
' job last used (saved when "save configuration" is checked), shown again when the form opens.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' One shared instance is created when the class is first used; Synchronized wraps it so
        ''' that calls from several threads are serialized.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' User-scoped settings are stored per user and can be written at run time. Until a value
        ''' is saved, the getter returns the empty default.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UCFPath() As String
            Get
                ' The string key must match the property name exactly, or the indexer fails to
                ' find the setting.
                Return CType(Me("UCFPath"), String)
            End Get
            Set(value As String)
                ' The assignment changes only the in-memory value. Nothing reaches disk until Save
                ' is called on the settings object.
                Me("UCFPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UstationLocation() As String
            Get
                Return CType(Me("UstationLocation"), String)
            End Get
            Set(value As String)
                Me("UstationLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SeedFileLocation() As String
            Get
                Return CType(Me("SeedFileLocation"), String)
            End Get
            Set(value As String)
                Me("SeedFileLocation") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming the module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.SuperSection.My.MySettings
            Get
                Return Global.SuperSection.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
