Imports System.Configuration
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows

Namespace EntityManagerCore
''' <summary>
''' The palette's globals: the module both halves import and no file declared. Written from the names the program
''' reads: the palette and its lists, the current document, the configured paths (set by the EMX command), colours,
''' selection filters, open dialogs, flags, and the start and shut-down routines.
''' </summary>
Public Module moduleMain

    ' ---------- enumerations ----------
    ''' <summary>Columns of a pay item's attributes (EntityAttributes slots), PayItem first and AlignmentName last.</summary>
    Public Enum PayitemCol
        PayItem
        Description
        Layer
        Block
        ComputeMethod
        ComputeMethodType
        QuantityFactor
        BlockScale
        BlockLibrary
        CategoryPath
        AlignmentName
    End Enum

    Public Enum AdhocType
        [String] = 1
        Numeric
        Unit
        Remarks
        Quantity
        Unknown
    End Enum

    Public Enum EM As Integer
        Annotative
        ExternalProcessing
        dll
    End Enum

    ''' <summary>The host class names a draw command creates (the runtime class name, as ObjectAppended reports it).</summary>
    Public Enum AC
        AcDbLine
        AcDbPolyline
        AcDbCircle
        AcDbSpline
        AcDbArc
        AcDbEllipse
        AcDbBlockReference
        AcDbMLine
        AcDbOffsetCommand
    End Enum

    Public Enum DrawableState
        ClearHighlight
        HighlightObjectsWithSelectedPayItems
        HightlightObjectsWithPayItems
        HightlightObjectsWithoutPayItems
    End Enum

    Public Enum ShowMe
        Maybe
        Yes
        No
    End Enum

    ''' <summary>The project's custom database, as opened or saved last (kept under AppName\Database\Custom).</summary>
    Public Class ProjectSettings
        Public Property CustomDatabasePath As String = ""
    End Class

    ' ---------- names and constants ----------
    Public AppName As String = "ZalroRa"
    Public AppTitle As String = "PELTELIN Entity Manager"
    Public Const vbEscape As String = ChrW(27)
    Public LocalAppData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), AppName)

    ''' <summary>The log (Main.Log), reachable from every file of the namespace.</summary>
    Public Property Log As ILog
        Get
            Return Main.Log
        End Get
        Set(value As ILog)
            Main.Log = value
        End Set
    End Property
    ''' <summary>The unit definitions (embedded, or the configured UnitDefinitionFile).</summary>
    Public udefs As New UnitDefinitions

    ' ---------- palette, document and lists ----------
    Public frmMain As UCEntityManager
    Public ps As PaletteSet
    Public doc As Document
    Public db As Database
    Public ed As Editor
    Public tvPayitems As TreeView
    Public lvPayitems As ListView
    Public lvFilteredPayitems As ListView
    Public SelectedPayitem As ListViewItem
    Public CurrentPath As Favorite
    Public CurrentObjectID As ObjectId
    Public LabelSettings As ClassLabelSettings
    Public Proj As New ProjectSettings
    Public pitemsAEC As AECPayItems
    Public AECCategories As iAECCategories
    Public AECRootFound As Boolean
    Public sDisplay As New SubdueEntityDisplay
    Public DrawableDisplayState As DrawableState = DrawableState.ClearHighlight

    ' ---------- dialogs ----------
    Public frmTableData As formTableData
    Public frmEditEntity As formEditEntity
    Public frmEditPayItem As formEditPayItem
    Public frmPayItemExceptions As formPayItemExceptions
    Public ShowDatabaseDialog As ShowMe = ShowMe.Maybe

    ' ---------- configured paths (set by EMX from My.Settings) ----------
    Public PELTELINSoftwareLocation As String = ""
    Public PELTELINProjectsPath As String = ""
    Public PELTELINBlockLibraryPath As String = ""
    Public PELTELINLayerTemplate As String = ""
    Public PELTELINDatabaseFile As String = ""
    Public FDOTAECDatabaseFile As String = ""
    Public FDOTAECCategoryTitle As String = "Florida Categories"
    Public FDOTAECCategoriesFile As String = ""
    Public PELTELINIntellAssemblyTargetsFile As String = ""
    Public ZalroRaReferenceGuide As String = ""
    Public PELTELINRuleStandardsFile As String = ""
    Public UnitDefinitionFile As String = ""
    Public OverrideDatabaseFile As String = ""

    ' ---------- colours ----------
    Public BackColorNormal As Color = SystemColors.Window
    Public BackColorData As Color = Color.LightYellow
    Public ForeColorNormal As Color = SystemColors.WindowText
    Public ForeColorSubdued As Color = Color.Gray
    Public ForeColorSpecial As Color = Color.Blue
    Public ButtonHighlight As Color = SystemColors.ButtonHighlight

    ' ---------- lists and auto-complete sources ----------
    Public slFavorites As New SortedList
    Public slSelected As New SortedList
    Public slKnownBlockLibraries As New SortedList
    Public slLayerExceptions As New SortedList
    Public slBlockScaleExceptions As New SortedList
    Public slBlockExceptions As New SortedList
    Public slAECPayitems As New SortedList
    Public PayitemsAutoComplete As New AutoCompleteStringCollection
    Public TextFilterAutoComplete As New AutoCompleteStringCollection
    Public BlocksAutoComplete As New AutoCompleteStringCollection
    Public BlockLibsAutoComplete As New AutoCompleteStringCollection

    ' ---------- command state ----------
    Public isDummyCommand As Boolean
    Public isDummyHatchCommand As Boolean
    Public isNotEMXEntity As Boolean
    Public isEMXHatch As Boolean
    Public LoopBlockCommand As Boolean
    Public isCurrentPayItemLayername As String = ""
    ''' <summary>The class name of what the pending draw command makes; its new objects get the selected pay items.</summary>
    Public cObjectName As String = ""
    Public ShowSelectedPayitemsWarning As Boolean = True
    Public ShowSelectedPayitemsWarningFlag As Boolean = True
    Public ShowDebugMenuItem As Boolean

    ' ---------- selection filters ----------
    Private Const PayItemEntityTypes As String = "LINE,LWPOLYLINE,POLYLINE,CIRCLE,ARC,ELLIPSE,SPLINE,INSERT,MLINE,HATCH,MTEXT,MULTILEADER,POINT,TEXT"
    ''' <summary>Any entity a pay item can be put on.</summary>
    Public acTypValArraySelectionFilter As TypedValue() = {New TypedValue(DxfCode.Start, PayItemEntityTypes)}
    ''' <summary>Entities carrying pay-item xdata of either application.</summary>
    Public acTypValArraySelectionFilter_aeccUiQTOEntityPayItemData_or_ZalroRa As TypedValue() = {
        New TypedValue(DxfCode.Operator, "<or"),
        New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa"),
        New TypedValue(DxfCode.ExtendedDataRegAppName, "aeccUiQTOEntityPayItemData"),
        New TypedValue(DxfCode.Operator, "or>")}
    Public acTypValArraySelectionFilter_MTEXT_MLEADER As TypedValue() = {New TypedValue(DxfCode.Start, "MTEXT,MULTILEADER")}
    Public acTypValArraySelectionFilter_HATCH_and_ZalroRa As TypedValue() = {
        New TypedValue(DxfCode.Operator, "<and"),
        New TypedValue(DxfCode.Start, "HATCH"),
        New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa"),
        New TypedValue(DxfCode.Operator, "and>")}
    Public acTypValArraySelectionFilter_MTEXT_MLEADER_HATCH_and_ZalroRa As TypedValue() = {
        New TypedValue(DxfCode.Operator, "<and"),
        New TypedValue(DxfCode.Start, "MTEXT,MULTILEADER,HATCH"),
        New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa"),
        New TypedValue(DxfCode.Operator, "and>")}

    ' ---------- start and shut-down ----------
    ''' <summary>The folder for the log and the database backups.</summary>
    Public Sub CreateTempFolder()
        Directory.CreateDirectory(LocalAppData)
    End Sub

    ''' <summary>
    ''' Reads the default configuration: the user settings of the plug-in's own configuration file (the assembly's
    ''' .config beside it) when there is one, else the built-in defaults. Returns where the settings came from.
    ''' </summary>
    Public Function ReadMappedExeConfigurationFile() As String
        Dim configFile As String = GetType(moduleMain).Assembly.Location & ".config"
        My.Settings.Reset()
        If Not File.Exists(configFile) Then Return "built-in defaults"
        Dim map As New ExeConfigurationFileMap With {.ExeConfigFilename = configFile}
        Dim config As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)
        Dim group As ConfigurationSectionGroup = config.GetSectionGroup("userSettings")
        If group Is Nothing Then Return configFile
        For Each section As ConfigurationSection In group.Sections
            Dim cs As ClientSettingsSection = TryCast(section, ClientSettingsSection)
            If cs Is Nothing Then Continue For
            For Each element As SettingElement In cs.Settings
                Dim p As SettingsProperty = My.Settings.Properties(element.Name)
                If p IsNot Nothing Then
                    My.Settings(element.Name) = Convert.ChangeType(element.Value.ValueXml.InnerText, p.PropertyType)
                End If
            Next
        Next
        My.Settings.Save()
        Return configFile
    End Function

    ''' <summary>
    ''' Takes the default configuration when this version of the plug-in runs for the first time (the version last
    ''' seen is kept under AppName\Settings\Version). Returns where the settings came from, or "" when nothing changed.
    ''' </summary>
    Public Function UpdateIfNeeded() As String
        Dim version As String = GetType(moduleMain).Assembly.GetName().Version.ToString()
        If GetSetting(AppName, "Settings", "Version", "") = version Then Return ""
        Dim status As String = ReadMappedExeConfigurationFile()
        SaveSetting(AppName, "Settings", "Version", version)
        Return status
    End Function

    ''' <summary>The files the custom database is made from, one a line (for the install message).</summary>
    Public Function getDefaultDatabasePaths() As String
        Return PELTELINDatabaseFile & vbNewLine & FDOTAECDatabaseFile & vbNewLine & FDOTAECCategoriesFile
    End Function

    ''' <summary>The custom database to use: the one saved last under AppName\Database\Custom, when it still exists.</summary>
    Public Function UpdatePayItemsDatabase() As String
        Dim custom As String = GetSetting(AppName, "Database", "Custom", "")
        If custom <> "" AndAlso File.Exists(custom) Then Return custom
        Return ""
    End Function

    ''' <summary>Sets the drawing's annotation scale to the configured default (paper:drawing, e.g. 1:40).</summary>
    Public Sub InitializeDefaultAnnotationScale()
        Dim scale As String = My.Settings.DefaultAnnotationScale
        If doc Is Nothing OrElse scale = "" Then Return
        Dim parts() As String = scale.Split(":"c)
        If parts.Length <> 2 OrElse Not IsNumeric(parts(0)) OrElse Not IsNumeric(parts(1)) Then
            Main.Log?.Warn("Default annotation scale " & scale & " is not of the form paper:drawing.")
            Return
        End If
        doc.Database.Cannoscale = New AnnotationScale With {.Name = scale, .PaperUnits = CDbl(parts(0)), .DrawingUnits = CDbl(parts(1))}
    End Sub

    ' ---------- document events: draw commands tag what they make ----------
    Private ReadOnly appended As New List(Of ObjectId)
    Private ReadOnly hooked As New List(Of Document)

    Public Sub AddApplicationEventHandlers()
        RemoveHandler Application.DocumentManager.DocumentActivated, AddressOf eventHandler_DocumentActivated
        AddHandler Application.DocumentManager.DocumentActivated, AddressOf eventHandler_DocumentActivated
    End Sub

    Public Sub AddDocumentEventHandlers(_doc As Document)
        If _doc Is Nothing OrElse hooked.Contains(_doc) Then Return
        hooked.Add(_doc)
        AddHandler _doc.Database.ObjectAppended, AddressOf eventHandler_ObjectAppended
        AddHandler _doc.CommandEnded, AddressOf eventHandler_CommandEnded
        AddHandler _doc.CommandCancelled, AddressOf eventHandler_CommandEnded
    End Sub

    Private Sub eventHandler_DocumentActivated(sender As Object, e As DocumentCollectionEventArgs)
        If e.Document Is Nothing Then Return
        doc = e.Document
        db = doc.Database
        ed = doc.Editor
        AddDocumentEventHandlers(doc)
    End Sub

    ''' <summary>Keeps the new objects of the class the pending draw command makes.</summary>
    Private Sub eventHandler_ObjectAppended(sender As Object, e As ObjectEventArgs)
        If cObjectName = "" OrElse cObjectName = EM.ExternalProcessing.ToString Then Return
        If e.DBObject.GetRXClass().Name = cObjectName Then appended.Add(e.DBObject.ObjectId)
    End Sub

    ''' <summary>When the draw command ends, its new objects get the selected pay items.</summary>
    Private Sub eventHandler_CommandEnded(sender As Object, e As CommandEventArgs)
        If appended.Count = 0 Then Return
        Dim ids As ObjectId() = appended.ToArray()
        appended.Clear()
        cObjectName = ""
        ProcessPayItems(DirectCast(sender, Document), ids, False)
    End Sub

    ''' <summary>Shut-down: keeps the palette's settings and the user settings.</summary>
    Public Sub ApplicationExit()
        If frmMain IsNot Nothing AndAlso Not frmMain.IsDisposed Then frmMain.SaveSettings()
        My.Settings.Save()
    End Sub

End Module
End Namespace
