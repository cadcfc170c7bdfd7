' Initializes the Entity Manager palette when the control loads. It hooks application and document
' events and binds to the active drawing. It then loads rule and pay item databases, unit
' definitions, known blocks and layers, auto-complete sources, favorites and settings, builds the
' pay item list view columns and returns the tree view to its last saved location. The order
' matters: the document, editor and database are set before any commands are sent, and the custom
' database path is resolved before deciding whether to import pay item databases. Option Compare
' Text makes the string equality tests in this file case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports EntityManagerCore.Main
Imports Microsoft.Win32

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs once per control load; later steps depend on the shared fields filled in by earlier
    ''' steps.
    ''' </summary>
    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        My.Settings.Save()
        PanelAttributesOn.BackColor = SystemColors.Control
        ed_WriteMessage("Loading document event handlers...")
        AddApplicationEventHandlers()

        'Use MdiActiveDocument as we might have started the command any of the previously open or new dwg.
        doc = Application.DocumentManager.MdiActiveDocument
        ' The editor and database come from the same document, so messages and database work
        ' target the drawing that was active when the palette opened.
        ed = doc.Editor
        db = doc.Database
        AddDocumentEventHandlers(doc)

        ' Set custom annotation scale
        LabelSettings = New ClassLabelSettings
        frmMain.LoadAlignmentComboBoxes()
        InitializeDefaultAnnotationScale()

        ' The "_." prefix runs the built-in, non-localized HIGHLIGHT command, which sets selection
        ' highlighting on.
        InvokeCommand("_.HIGHLIGHT 1")
        Log.Info("Initialize Entity manager pay item column attributes.")

        SendCancel_Command(1)
        ed_WriteMessage("Loading layer rules database...")
        ' Access layer rules and block rules stylesheet transforms
        Proj.CustomDatabasePath = UpdatePayItemsDatabase()

        'Load Unit definitions
        udefs = New UnitDefinitions
        ' A fresh UnitDefinitions instance is filled from the definition file, replacing any
        ' earlier one.
        udefs.Read(UnitDefinitionFile)

        ed_WriteMessage("Loading standard block names from PELTELIN libraries...")
        GetKnownBlocks()
        GetKnownLayers()


        ' Pay item databases are imported when the path is empty, the file is missing, or opening
        ' it returns False. AndAlso means OpenPayitemDatabase runs only for an existing file. For
        ' example, a non-empty path to a missing file makes the bracket False, so the import runs.
        If Proj.CustomDatabasePath = "" OrElse (New FileInfo(Proj.CustomDatabasePath).Exists AndAlso OpenPayitemDatabase(Proj.CustomDatabasePath)) = False Then
            ed_WriteMessage("Loading pay items databases...")
            ImportPayitemDatabases(False)
        End If

        ' These run after known blocks and layers are loaded, so the tests see the full lists.
        GetKnownExceptions()
        TestBlocks()
        TestLayers()
        ed_WriteMessage("Loading block names auto-complete...")
        LoadBlocksAutoComplete()
        ed_WriteMessage("Loading IntellAssembly targets...")
        ImportIntellAssemblyTargets()
        ed_WriteMessage("Loading favorites and selected...")
        LoadFavoritesMenu() ' Build favorites from stylesheet transforms
        LoadSelectedPayItems() ' Prepare selected items
        ed_WriteMessage("Loading application settings...")
        LoadAppSettings()
        ' Captures the search and filter boxes' initial colour and prompt text before any user
        ' input changes them.
        SearchTextBackcolor = ToolStripTextBoxSearch.BackColor
        SearchTextPrompt = ToolStripTextBoxSearch.Text
        FilterTextBackcolor = ToolStripTextBoxFilter.BackColor
        FilterTextPrompt = ToolStripTextBoxFilter.Text

        ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
        ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete

        Dim lEntity As New EntityAttributes(True)

        Try
            ' Create header columns for payitems ListView
            Dim PayitemLvColumns(4), FilteredPayitemLvColumns(4) As ColumnHeader

            ' Arrays are indexed directly by enum value, so the members from PayItem to
            ' ComputeMethod must fall in 0 to 4, the arrays' bounds. Each list view gets its own
            ' set of header objects with the same text and width.
            For i = PayitemCol.PayItem To PayitemCol.ComputeMethod
                PayitemLvColumns(i) = New ColumnHeader
                FilteredPayitemLvColumns(i) = New ColumnHeader
                Select Case i
                    Case PayitemCol.PayItem
                        PayitemLvColumns(i).Text = PayitemCol.PayItem.ToString
                        FilteredPayitemLvColumns(i).Text = PayitemCol.PayItem.ToString
                        PayitemLvColumns(i).Width = 100
                        FilteredPayitemLvColumns(i).Width = 100
                    Case PayitemCol.Description
                        PayitemLvColumns(i).Text = PayitemCol.Description.ToString
                        FilteredPayitemLvColumns(i).Text = PayitemCol.Description.ToString
                        PayitemLvColumns(i).Width = 300
                        FilteredPayitemLvColumns(i).Width = 300
                    Case PayitemCol.Layer
                        PayitemLvColumns(i).Text = PayitemCol.Layer.ToString
                        FilteredPayitemLvColumns(i).Text = PayitemCol.Layer.ToString
                        PayitemLvColumns(i).Width = 100
                        FilteredPayitemLvColumns(i).Width = 100
                    Case PayitemCol.Block
                        PayitemLvColumns(i).Text = PayitemCol.Block.ToString
                        FilteredPayitemLvColumns(i).Text = PayitemCol.Block.ToString
                        PayitemLvColumns(i).Width = 80
                        FilteredPayitemLvColumns(i).Width = 80
                    Case PayitemCol.ComputeMethod
                        PayitemLvColumns(i).Text = PayitemCol.ComputeMethod.ToString
                        FilteredPayitemLvColumns(i).Text = PayitemCol.ComputeMethod.ToString
                        PayitemLvColumns(i).Width = 300
                        FilteredPayitemLvColumns(i).Width = 300
                End Select
            Next

            ' AddRange appends, so these columns are added to whatever columns the list views
            ' already hold.
            ListViewPayitems.Columns.AddRange(PayitemLvColumns)
            ListViewFilteredPayitems.Columns.AddRange(FilteredPayitemLvColumns)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' A failure is logged and loading continues, leaving the list views without the new
            ' columns.
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        'Get last path viewed in treeview before the palette closed
        CurrentPath = New Favorite


        ' Each value is read from the per-user VB settings store under AppName. Missing entries
        ' fall back to an empty string, or icon 0.
        CurrentPath.Path = GetSetting(AppName, "TreeView\CurrentPath", "Path", "")
        CurrentPath.Image = CInt(GetSetting(AppName, "TreeView\CurrentPath", "Icon", "0"))
        CurrentPath.Description = GetSetting(AppName, "TreeView\CurrentPath", "Description", "")
        CurrentPath.Layer = GetSetting(AppName, "TreeView\CurrentPath", "Layer", "")
        CurrentPath.Block = GetSetting(AppName, "TreeView\CurrentPath", "Block", "")
        ' Moves to the restored favorite; with an empty saved path, this receives an empty
        ' Favorite.
        LocatePayitem(CurrentPath, True)

        ' Initialized is set only after every load step, just before the database is handed the
        ' tree view's node collection.
        Initialized = True
        EntityManagerDatabase.Initialize(TreeViewPayitems.Nodes)
        ed_WriteMessage("Loading finished.")
    End Sub

#Region ":: LOAD FUNCTIONS ::"
    ''' <summary>
    '''   Apply the application's settings values
    ''' </summary>
    Private Sub LoadAppSettings()
        ' Only AutoCAD runtime exceptions are caught here; other exceptions propagate to the
        ' caller.
        Try
            ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning
            ToolStripMenuItemShowDrawingTools.Checked = My.Settings.ShowDrawingTools
            ToolStripMenuItemShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
            ToolStripMenuItemShowObjectProperties.Checked = My.Settings.ShowObjectProperties
            ' The single ShowToolstripsTooltips setting controls the general tooltip component and
            ' all toolstrip and context menu tooltips. The four list views always show item
            ' tooltips.
            ToolTipsGeneral.Active = My.Settings.ShowToolstripsTooltips
            ListViewPayitems.ShowItemToolTips = True
            ListViewFilteredPayitems.ShowItemToolTips = True
            ListViewProperties.ShowItemToolTips = True
            ListViewSelectedPayitems.ShowItemToolTips = True
            ToolStripMain.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ToolStripDraw.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ToolStripSearch.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ContextMenuStripTreeViewPayitem.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ContextMenuStripListViewPayitem.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ContextMenuStripHelp.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ContextMenuStripEntityPayItems.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ContextMenuStripSelectedPayItems.ShowItemToolTips = My.Settings.ShowToolstripsTooltips
            ' The show and hide menu items are set as opposites from one setting, and the
            ' categories panel collapses when hiding is checked.
            ShowCategoriesToolStripMenuItem.Checked = Not My.Settings.HidePayitemCategories
            HideCategoriesToolStripMenuItem.Checked = My.Settings.HidePayitemCategories
            SplitContainerMainPayitemCategoriesAndListView.Panel1Collapsed = HideCategoriesToolStripMenuItem.Checked
            HorizontalViewToolStripMenuItem.Checked = My.Settings.SetViewsHorizontal
            ' The checked state read back from the menu item picks the split orientation, so the
            ' menu and the layout agree.
            If HorizontalViewToolStripMenuItem.Checked Then
                SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Horizontal
            Else
                SplitContainerMainPayitemCategoriesAndListView.Orientation = Orientation.Vertical
            End If
            ToolStripDraw.Visible = My.Settings.ShowDrawingTools
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fill block library names and block names for auto-complete from known block library and block names dictionaries
    ''' </summary>
    Private Sub LoadBlocksAutoComplete()

        Dim pnBlocks As List(Of String)
        Try
            ' Both collections are re-created, so repeated calls do not add to entries from an
            ' earlier call.
            BlockLibsAutoComplete = New AutoCompleteStringCollection
            BlocksAutoComplete = New AutoCompleteStringCollection
            ' Each entry's key is a library name and its value is the list of block names for that
            ' library.
            For Each lb As DictionaryEntry In slKnownBlockLibraries
                BlockLibsAutoComplete.Add(CStr(lb.Key))
                pnBlocks = CType(lb.Value, List(Of String))
                For Each bl In pnBlocks
                    ' Block names are de-duplicated across libraries. A block listed in two
                    ' libraries is added once, while each library name is added once per
                    ' dictionary key.
                    If BlocksAutoComplete.Contains(bl) = False Then
                        BlocksAutoComplete.Add(bl)
                    End If
                Next
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
