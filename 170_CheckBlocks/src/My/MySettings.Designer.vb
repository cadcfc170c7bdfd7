Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The part's settings: where the block libraries are (PELTELINBlockLibraryFolder, "[ENVVAR]sub" allowed, read by
    ''' modUtils.GetSettingVariablePath) and the exception list file beside the DLL (ExceptionListBlocks).
    ''' </summary>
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

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2025.C3D.LOCAL]Data\Blocks")>
        Public Property PELTELINBlockLibraryFolder() As String
            Get
                Return CType(Me("PELTELINBlockLibraryFolder"), String)
            End Get
            Set(value As String)
                Me("PELTELINBlockLibraryFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("ExceptionListBlocks.txt")>
        Public Property ExceptionListBlocks() As String
            Get
                Return CType(Me("ExceptionListBlocks"), String)
            End Get
            Set(value As String)
                Me("ExceptionListBlocks") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.CheckBlocks.My.MySettings
            Get
                Return Global.CheckBlocks.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
