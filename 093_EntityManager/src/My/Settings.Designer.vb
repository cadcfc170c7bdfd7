Option Strict On
Option Explicit On

Imports EntityManagerCore

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.5.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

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

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\EntityManagerPayitemDatabase.txt")> _
        Public Property PELTELINDatabaseFile() As String
            Get
                Return CType(Me("PELTELINDatabaseFile"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\EntityManagerIntellassemblyTargets.xml")> _
        Public Property PELTELINIntellAssemblyTargetsFile() As String
            Get
                Return CType(Me("PELTELINIntellAssemblyTargetsFile"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINIntellAssemblyTargetsFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Templates\fdotmaster.dwt")> _
        Public Property PELTELINLayerTemplateFile() As String
            Get
                Return CType(Me("PELTELINLayerTemplateFile"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINLayerTemplateFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Blocks")> _
        Public Property PELTELINBlockLibraryFolder() As String
            Get
                Return CType(Me("PELTELINBlockLibraryFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINBlockLibraryFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowLayerWarning() As Boolean
            Get
                Return CType(Me("ShowLayerWarning"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowLayerWarning") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowDrawingTools() As Boolean
            Get
                Return CType(Me("ShowDrawingTools"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowDrawingTools") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\QCInspector\MasterStandards.xlsx")> _
        Public Property PELTELINRuleStandardsFile() As String
            Get
                Return CType(Me("PELTELINRuleStandardsFile"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINRuleStandardsFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("#[TEMP]EntityManagerLog.txt")> _
        Public Property AlternateLogFile() As String
            Get
                Return CType(Me("AlternateLogFile"), String)
            End Get
            Set(ByVal value As String)
                Me("AlternateLogFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Pay Item Data\AECMERGE.XML")> _
        Public Property FDOTAECDatabaseFile() As String
            Get
                Return CType(Me("FDOTAECDatabaseFile"), String)
            End Get
            Set(ByVal value As String)
                Me("FDOTAECDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Pay Item Data\FloridaCategories.xml")> _
        Public Property FDOTAECCategoriesFile() As String
            Get
                Return CType(Me("FDOTAECCategoriesFile"), String)
            End Get
            Set(ByVal value As String)
                Me("FDOTAECCategoriesFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property HidePayitemCategories() As Boolean
            Get
                Return CType(Me("HidePayitemCategories"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("HidePayitemCategories") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1:40")> _
        Public Property DefaultAnnotationScale() As String
            Get
                Return CType(Me("DefaultAnnotationScale"), String)
            End Get
            Set(ByVal value As String)
                Me("DefaultAnnotationScale") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SetViewsHorizontal() As Boolean
            Get
                Return CType(Me("SetViewsHorizontal"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SetViewsHorizontal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowToolstripsTooltips() As Boolean
            Get
                Return CType(Me("ShowToolstripsTooltips"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowToolstripsTooltips") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2025.C3D.LOCAL]\APPS\EntityManager\Data\UnitDefinitions.csv")> _
        Public Property UnitDefinitionFile() As String
            Get
                Return CType(Me("UnitDefinitionFile"), String)
            End Get
            Set(ByVal value As String)
                Me("UnitDefinitionFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2025.C3D.PROJECTS]")> _
        Public Property PELTELINProjectsFolder() As String
            Get
                Return CType(Me("PELTELINProjectsFolder"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINProjectsFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("#[PELTELIN2025.C3D.PROJECTS]Custom\PayitemDB.xml")> _
        Public Property OverrideDatabaseFile() As String
            Get
                Return CType(Me("OverrideDatabaseFile"), String)
            End Get
            Set(ByVal value As String)
                Me("OverrideDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2025.C3D.LOCAL]")> _
        Public Property PELTELINSoftwareLocation() As String
            Get
                Return CType(Me("PELTELINSoftwareLocation"), String)
            End Get
            Set(ByVal value As String)
                Me("PELTELINSoftwareLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Florida Categories")> _
        Public Property FDOTAECCategoryTitle() As String
            Get
                Return CType(Me("FDOTAECCategoryTitle"), String)
            End Get
            Set(ByVal value As String)
                Me("FDOTAECCategoryTitle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ShowObjectProperties() As Boolean
            Get
                Return CType(Me("ShowObjectProperties"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowObjectProperties") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property AutomaticLabeling() As Boolean
            Get
                Return CType(Me("AutomaticLabeling"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutomaticLabeling") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\PELTELIN Entity Manager Reference Guide.pdf")> _
        Public Property ZalroRaReferenceGuide() As String
            Get
                Return CType(Me("ZalroRaReferenceGuide"), String)
            End Get
            Set(ByVal value As String)
                Me("ZalroRaReferenceGuide") = value
            End Set
        End Property

        Private Sub MySettings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
            Try
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As Exception
            End Try
        End Sub

        Private Sub MySettings_SettingChanging(sender As Object, e As System.Configuration.SettingChangingEventArgs) Handles Me.SettingChanging
            Try

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As Exception
            End Try
        End Sub

        Private Sub MySettings_SettingsLoaded(sender As Object, e As System.Configuration.SettingsLoadedEventArgs) Handles Me.SettingsLoaded
            Try
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As Exception
            End Try
        End Sub

        Private Sub MySettings_SettingsSaving(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            Try
                Main.Log.Info("Saved User Configuration settings.")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
