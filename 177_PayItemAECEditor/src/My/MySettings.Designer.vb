Option Strict On
Option Explicit On

Namespace My

  <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
   Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.2.0.0"),  _
   Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
  Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
      Get

#If _MyType = "WindowsForms" Then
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
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2016.C3D.PROJECTS]")>  _
    Public Property PELTELINProjectsFolder() As String
      Get
        Return CType(Me("PELTELINProjectsFolder"),String)
      End Get
      Set
        Me("PELTELINProjectsFolder") = value
      End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2016.C3D.SERVER]")>  _
    Public Property PELTELINSoftwareFolder() As String
      Get
        Return CType(Me("PELTELINSoftwareFolder"),String)
      End Get
      Set
        Me("PELTELINSoftwareFolder") = value
      End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Data\Pay Item Data")>  _
    Public Property PELTELINPayItemFolder() As String
      Get
        Return CType(Me("PELTELINPayItemFolder"),String)
      End Get
      Set
        Me("PELTELINPayItemFolder") = value
      End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Florida Categories")>  _
    Public Property FDOTAECMergeTitle() As String
      Get
        Return CType(Me("FDOTAECMergeTitle"),String)
      End Get
      Set
        Me("FDOTAECMergeTitle") = value
      End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("FloridaCategories.xml")>  _
    Public Property PELTELINFloridaCategoriesXML() As String
      Get
        Return CType(Me("PELTELINFloridaCategoriesXML"),String)
      End Get
      Set
        Me("PELTELINFloridaCategoriesXML") = value
      End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("AECMERGE.XML")>  _
    Public Property FDOTAECMergeXML() As String
      Get
        Return CType(Me("FDOTAECMergeXML"),String)
      End Get
      Set
        Me("FDOTAECMergeXML") = value
      End Set
    End Property
  End Class
End Namespace
