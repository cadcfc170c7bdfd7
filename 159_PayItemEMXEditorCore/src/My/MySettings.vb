' The My.Settings the editor reads: the projects and software folders, as "[ENVIRONMENT VARIABLE]"
' paths that GetSettingVariablePath expands (defaults as in the AEC editor's settings).
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance made when the class loads, so access to its
        ''' properties from several threads is locked.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        ''' <summary>
        ''' Returns that same wrapped instance on every call.
        ''' </summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' User-scoped, so the bracketed default is used until a value is set and saved for the
        ''' current user.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2016.C3D.PROJECTS]")>
        Public Property PELTELINProjectsFolder() As String
            Get
                ' The base indexer returns Object, so the value is cast to String.
                Return CType(Me("PELTELINProjectsFolder"), String)
            End Get
            Set(value As String)
                ' The change is held in memory only, until Save is called on the settings.
                Me("PELTELINProjectsFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2016.C3D.SERVER]")>
        Public Property PELTELINSoftwareFolder() As String
            Get
                Return CType(Me("PELTELINSoftwareFolder"), String)
            End Get
            Set(value As String)
                Me("PELTELINSoftwareFolder") = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' HideModuleName lets code write My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PayItemEMXEditorCore.My.MySettings
            Get
                Return Global.PayItemEMXEditorCore.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
