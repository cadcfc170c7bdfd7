Option Strict On
Option Explicit On

' The settings the program reads: the names of the environment variables that hold the project
' folders the Open dialog starts at, for each platform.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN2024_PROJECTS")>
        Public ReadOnly Property ProjectPathEnvVarAC() As String
            Get
                Return CType(Me("ProjectPathEnvVarAC"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN_WORKSETS_2024")>
        Public ReadOnly Property ProjectPathEnvVarMS() As String
            Get
                Return CType(Me("ProjectPathEnvVarMS"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Create3DDeliverables.My.MySettings
            Get
                Return Global.Create3DDeliverables.My.MySettings.Default
            End Get
        End Property

    End Module
End Namespace
