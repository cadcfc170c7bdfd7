Option Strict On
Option Explicit On

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.2.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("\AppData\Roaming\Autodesk\C3D 2024\enu\Support\Profiles\\")> _
    Public Property UserProfileDir() As String
        Get
            Return CType(Me("UserProfileDir"), String)
        End Get
        Set(ByVal value As String)
            Me("UserProfileDir") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Software\Autodesk\AutoCAD\R24.3\ACAD-7100:409\Profiles\")> _
    Public Property UserProfileRegistryKey() As String
        Get
            Return CType(Me("UserProfileRegistryKey"), String)
        End Get
        Set(ByVal value As String)
            Me("UserProfileRegistryKey") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN2024C3D")> _
    Public Property ProfileName() As String
        Get
            Return CType(Me("ProfileName"), String)
        End Get
        Set(ByVal value As String)
            Me("ProfileName") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN2024.C3D.LOCAL")> _
    Public Property PELTELINLocalDir() As String
        Get
            Return CType(Me("PELTELINLocalDir"), String)
        End Get
        Set(ByVal value As String)
            Me("PELTELINLocalDir") = value
        End Set
    End Property
End Class
