' Exposes the application's configuration values as typed properties on one shared, synchronized
' settings object, reached through My.Settings. Application-scoped values are read-only and fall
' back to the default in each property's attribute when the configuration file has no entry. The
' two user-scoped Boolean values can be set, and Save persists them. In a Windows Forms build, the
' first read of Default hooks application shutdown, so user settings are saved on exit when the
' application allows it.
Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' Every caller shares this one instance, and Synchronized wraps it in a thread-safe
        ''' wrapper so concurrent reads and writes of setting values go through a lock.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Becomes True once the Shutdown handler is attached, so repeated reads of Default do not add
    ''' the handler again and save more than once.
    ''' </summary>
    Private Shared addedHandler As Boolean

    ''' <summary>
    ''' Lock target for the double-checked test in Default; its only job is to serialize the first
    ''' attachment of the handler.
    ''' </summary>
    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               ' Double-checked test: the unlocked check keeps later reads cheap, and the repeat
               ' check inside the lock stops two threads that both saw False from each attaching
               ' the handler.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        ''' <summary>
        ''' Application-scoped, so there is no setter: the value comes from the configuration file
        ''' or, when that has no entry, from the default string in the attribute.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("FDOTSS4_SERVER")>  _
        Public ReadOnly Property PELTELIN_SERVER() As String
            Get
                ' The indexer returns Object; CType converts it to the declared type and throws if
                ' the stored value cannot be converted.
                Return CType(Me("PELTELIN_SERVER"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN2SS4_PROJECTS")>  _
        Public ReadOnly Property PELTELIN_PROJECTS() As String
            Get
                Return CType(Me("PELTELIN_PROJECTS"),String)
            End Get
        End Property
        
        ''' <summary>
        ''' Held as a relative path string; nothing in this class joins it to a root folder.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("APPS\ustnQCInspector\MasterStandards.xlsx")>  _
        Public ReadOnly Property PELTELIN_COMPLIANCE_DATA() As String
            Get
                Return CType(Me("PELTELIN_COMPLIANCE_DATA"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PELTELIN QCInspector Status Report")>  _
        Public ReadOnly Property PELTELIN_QC_SEARCH_TITLE() As String
            Get
                Return CType(Me("PELTELIN_QC_SEARCH_TITLE"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("GDM Software QC Summary")>  _
        Public ReadOnly Property PELTELIN_GDM_SEARCH_TITLE() As String
            Get
                Return CType(Me("PELTELIN_GDM_SEARCH_TITLE"),String)
            End Get
        End Property
        
        ''' <summary>
        ''' User-scoped with a setter: a change lives in memory until Save runs, for example through
        ''' AutoSaveSettings at shutdown; the default is True.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property OPEN_CURRENT_PROJECT() As Boolean
            Get
                Return CType(Me("OPEN_CURRENT_PROJECT"),Boolean)
            End Get
            Set
                Me("OPEN_CURRENT_PROJECT") = value
            End Set
        End Property
        
        ''' <summary>
        ''' The indexer looks the value up by this exact key string, so the key must match the
        ''' configuration entry character for character, spelling included.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-")>  _
        Public ReadOnly Property PROJ_NAME_DELIMETER() As String
            Get
                Return CType(Me("PROJ_NAME_DELIMETER"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PROJECT_TEMPLATE")>  _
        Public ReadOnly Property PELTELIN_PROJECT_TEMPLATE() As String
            Get
                Return CType(Me("PELTELIN_PROJECT_TEMPLATE"),String)
            End Get
        End Property
        
        ''' <summary>
        ''' Off by default; as with OPEN_CURRENT_PROJECT, a change persists only after Save.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ENABLE_CLASSIC_ELECTRONIC_DELIVERY() As Boolean
            Get
                Return CType(Me("ENABLE_CLASSIC_ELECTRONIC_DELIVERY"),Boolean)
            End Get
            Set
                Me("ENABLE_CLASSIC_ELECTRONIC_DELIVERY") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.FileChecker.My.MySettings
            Get
                ' Going through Default rather than the field means that, in a Windows Forms
                ' build, the first access also attaches the shutdown save handler.
                Return Global.FileChecker.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
