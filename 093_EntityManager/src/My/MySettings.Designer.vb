Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.4.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\EntityManagerPayitemDatabase.txt")>
        Public Property PELTELINDatabaseFile() As String
            Get
                Return CType(Me("PELTELINDatabaseFile"), String)
            End Get
            Set
                Me("PELTELINDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\EntityManagerIntellassemblyTargets.xml")>
        Public Property PELTELINIntellAssemblyTargetsFile() As String
            Get
                Return CType(Me("PELTELINIntellAssemblyTargetsFile"), String)
            End Get
            Set
                Me("PELTELINIntellAssemblyTargetsFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Templates\fdotmaster.dwt")>
        Public Property PELTELINLayerTemplateFile() As String
            Get
                Return CType(Me("PELTELINLayerTemplateFile"), String)
            End Get
            Set
                Me("PELTELINLayerTemplateFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Blocks")>
        Public Property PELTELINBlockLibraryFolder() As String
            Get
                Return CType(Me("PELTELINBlockLibraryFolder"), String)
            End Get
            Set
                Me("PELTELINBlockLibraryFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowLayerWarning() As Boolean
            Get
                Return CType(Me("ShowLayerWarning"), Boolean)
            End Get
            Set
                Me("ShowLayerWarning") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowDrawingTools() As Boolean
            Get
                Return CType(Me("ShowDrawingTools"), Boolean)
            End Get
            Set
                Me("ShowDrawingTools") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\QCInspector\MasterStandards.xlsx")>
        Public Property PELTELINRuleStandardsFile() As String
            Get
                Return CType(Me("PELTELINRuleStandardsFile"), String)
            End Get
            Set
                Me("PELTELINRuleStandardsFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("#[TEMP]EntityManagerLog.txt")>
        Public Property AlternateLogFile() As String
            Get
                Return CType(Me("AlternateLogFile"), String)
            End Get
            Set
                Me("AlternateLogFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Pay Item Data\AECMERGE.XML")>
        Public Property FDOTAECDatabaseFile() As String
            Get
                Return CType(Me("FDOTAECDatabaseFile"), String)
            End Get
            Set
                Me("FDOTAECDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Data\Pay Item Data\FloridaCategories.xml")>
        Public Property FDOTAECCategoriesFile() As String
            Get
                Return CType(Me("FDOTAECCategoriesFile"), String)
            End Get
            Set
                Me("FDOTAECCategoriesFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property HidePayitemCategories() As Boolean
            Get
                Return CType(Me("HidePayitemCategories"), Boolean)
            End Get
            Set
                Me("HidePayitemCategories") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1:40")>
        Public Property DefaultAnnotationScale() As String
            Get
                Return CType(Me("DefaultAnnotationScale"), String)
            End Get
            Set
                Me("DefaultAnnotationScale") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property SetViewsHorizontal() As Boolean
            Get
                Return CType(Me("SetViewsHorizontal"), Boolean)
            End Get
            Set
                Me("SetViewsHorizontal") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowToolstripsTooltips() As Boolean
            Get
                Return CType(Me("ShowToolstripsTooltips"), Boolean)
            End Get
            Set
                Me("ShowToolstripsTooltips") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("#C:\FDOTSS4\GEOPAK\bin\computationunitdefinitionenglish.csv")>
        Public Property UnitDefinitionFile() As String
            Get
                Return CType(Me("UnitDefinitionFile"), String)
            End Get
            Set
                Me("UnitDefinitionFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2019.C3D.PROJECTS]")>
        Public Property PELTELINProjectsFolder() As String
            Get
                Return CType(Me("PELTELINProjectsFolder"), String)
            End Get
            Set
                Me("PELTELINProjectsFolder") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("#[PELTELIN2019.C3D.PROJECTS]Custom\PayitemDB.xml")>
        Public Property OverrideDatabaseFile() As String
            Get
                Return CType(Me("OverrideDatabaseFile"), String)
            End Get
            Set
                Me("OverrideDatabaseFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("[PELTELIN2019.C3D.LOCAL]")>
        Public Property PELTELINSoftwareLocation() As String
            Get
                Return CType(Me("PELTELINSoftwareLocation"), String)
            End Get
            Set
                Me("PELTELINSoftwareLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Florida Categories")>
        Public Property FDOTAECCategoryTitle() As String
            Get
                Return CType(Me("FDOTAECCategoryTitle"), String)
            End Get
            Set
                Me("FDOTAECCategoryTitle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowObjectProperties() As Boolean
            Get
                Return CType(Me("ShowObjectProperties"), Boolean)
            End Get
            Set
                Me("ShowObjectProperties") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property AutomaticLabeling() As Boolean
            Get
                Return CType(Me("AutomaticLabeling"), Boolean)
            End Get
            Set
                Me("AutomaticLabeling") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("APPS\EntityManager\PELTELIN Entity Manager Reference Guide.pdf")>
        Public Property ZalroRaReferenceGuide() As String
            Get
                Return CType(Me("ZalroRaReferenceGuide"), String)
            End Get
            Set
                Me("ZalroRaReferenceGuide") = value
            End Set
        End Property

        Private Sub MySettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged

        End Sub

        Private Sub MySettings_SettingChanging(ByVal sender As Object, ByVal e As System.Configuration.SettingChangingEventArgs) Handles Me.SettingChanging

        End Sub

        Private Sub MySettings_SettingsLoaded(ByVal sender As Object, ByVal e As System.Configuration.SettingsLoadedEventArgs) Handles Me.SettingsLoaded

        End Sub

        Private Sub MySettings_SettingsSaving(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.SettingsSaving
            Try
                Main.Log.Info("Saved User Configuration settings.")
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Catch ex As System.Exception
            End Try
        End Sub
    End Class
End Namespace
