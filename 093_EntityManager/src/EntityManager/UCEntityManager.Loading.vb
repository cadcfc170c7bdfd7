' Runs the entity manager control's start-up when it loads: it hooks AutoCAD application and
' document events, caches the active document, editor and database, then loads layer rules, unit
' definitions, known blocks and layers, pay item databases, auto-complete sources, favorites,
' selected pay items and user settings. The order matters, since exceptions are read only after
' the databases load and column attributes only after the layer database. Favorites and selected
' pay items are read from stored settings and checked against the pay item tree through
' LocatePayitem, and entries that are not found are dropped. Option Compare Text makes the = and
' <> string tests in this file ignore case.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Autodesk.AutoCAD.DatabaseServices.TransactionManager
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports PayItemDataBase
Imports PELTELIN.CADD.Civil3D
Imports PELTELIN.CADD.Standards
Imports System.IO

Imports Autodesk.AutoCAD.PlottingServices
Imports System.Security

Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

#Region "Form Events"

    ''' <summary>
    ''' Runs once on load, in a fixed order; later steps read state that earlier steps fill in.
    ''' </summary>
    Private Sub formMain_Load(
                            ByVal sender As System.Object,
                            ByVal e As System.EventArgs) _
                        Handles MyBase.Load

        ' Writes the current user settings out before any of them are read below.
        My.Settings.Save()

        'this is a hack. the back color was being set when loading the control in design mode.
        'didn't appear to be a need to set this in code.
        'somewhere it is being set to control.
        'even though when selected in design mode the back color is set to 'control' on this frame 
        'it comes up 'as is' when the mouse pointer moves over the group. no state is set whatsoever.
        'have tried numerous things to reset this property but it resets automatically.
        PanelAttributesOn.BackColor = SystemColors.Control

        ed_WriteMessage("Loading document event handlers...")

        'Both of these events monitor while in entity manager
        AddApplicationEventHandlers()

        ' The editor and database come from the document active at load time, and the document
        ' event handlers attach to that document alone.
        doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ed = doc.Editor
        db = doc.Database

        'listen for command cancels while active
        AddDocumentEventHandlers(doc)

        LabelSettings = New ClassLabelSettings

        frmMain.LoadAlignmentComboBoxes()
        InitializeDefaultAnnotationScale()

        ' Sets the AutoCAD HIGHLIGHT system variable to 1 so that selected objects are drawn
        ' highlighted; the "_." prefix calls the global, built-in command name.
        InvokeCommand("_.HIGHLIGHT 1")

        Log.Info("Initialize Entity manager pay item column attributes.")
        SendCancel_Command(1)

        ed_WriteMessage("Loading layer rules database...")
        ' The returned path may be empty or may name a missing file; the test below falls back to
        ' importing in either case.
        Proj.CustomDatabasePath = UpdatePayItemsDatabase()

        udefs = New UnitDefinitions
        udefs.Read(UnitDefinitionFile)

        ed_WriteMessage("Loading standard block names from PELTELIN libraries...")

        GetKnownBlocks()
        GetKnownLayers()

        'we should be identifying this from the custom database
        If Proj.CustomDatabasePath = "" OrElse Not New FileInfo(Proj.CustomDatabasePath).Exists OrElse Not OpenPayitemDatabase(Proj.CustomDatabasePath) Then

            ' Reached when the path is empty, the file does not exist, or OpenPayitemDatabase
            ' returns False; OrElse stops at the first true test, so no FileInfo is built from an
            ' empty path and no open is tried on a missing file.
            ed_WriteMessage("Loading pay items databases...")

            ImportPayitemDatabases(False)

        End If

        'Requires the databases be loaded
        GetKnownExceptions()

        TestBlocks()
        TestLayers()

        ed_WriteMessage("Loading block names auto-complete...")

        LoadBlocksAutoComplete()
        ed_WriteMessage("Loading IntellAssembly targets...")

        ImportIntellAssemblyTargets()
        ed_WriteMessage("Loading favorites and selected...")

        ' Both loaders check each stored path through LocatePayitem, so they run after the pay
        ' item databases are loaded.
        LoadFavoritesMenu()
        LoadSelectedPayItems()

        ed_WriteMessage("Loading application settings...")

        LoadAppSettings()

        ' Stores the designer-set colour and text of both boxes as their prompt state, before
        ' anything here changes them.
        SearchTextBackcolor = ToolStripTextBoxSearch.BackColor
        SearchTextPrompt = ToolStripTextBoxSearch.Text

        FilterTextBackcolor = ToolStripTextBoxFilter.BackColor
        FilterTextPrompt = ToolStripTextBoxFilter.Text

        'set the auto complete values
        ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
        ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete

        'attributes must be initiated after the layer database has been loaded
        Dim columnAttributes As New EntityAttributes(True)

        Try

            ' Create the columns
            Dim typeColumn As ColumnHeader() = New ColumnHeader(PayitemCol.ComputeMethod) {}
            ' The loop stores each header at the index equal to its PayitemCol value, so the
            ' arrays run up to ComputeMethod and expect the values from PayItem to ComputeMethod
            ' to be their indices.
            Dim filtercolumn As ColumnHeader() = New ColumnHeader(PayitemCol.ComputeMethod) {}

            ' Both list views get the same headers: the enum name as text, with widths 100, 300,
            ' 100, 80 and 300, for 880 pixels in all.
            For value As PayitemCol = PayitemCol.PayItem To PayitemCol.ComputeMethod
                typeColumn(value) = New ColumnHeader()
                filtercolumn(value) = New ColumnHeader()

                Select Case value
                    Case PayitemCol.PayItem
                        typeColumn(value).Text = PayitemCol.PayItem.ToString
                        filtercolumn(value).Text = PayitemCol.PayItem.ToString
                        typeColumn(value).Width = 100
                        filtercolumn(value).Width = 100
                    Case PayitemCol.Description
                        typeColumn(value).Text = PayitemCol.Description.ToString
                        filtercolumn(value).Text = PayitemCol.Description.ToString
                        typeColumn(value).Width = 300
                        filtercolumn(value).Width = 300
                    Case PayitemCol.Layer
                        typeColumn(value).Text = PayitemCol.Layer.ToString
                        filtercolumn(value).Text = PayitemCol.Layer.ToString
                        typeColumn(value).Width = 100
                        filtercolumn(value).Width = 100
                    Case PayitemCol.Block
                        typeColumn(value).Text = PayitemCol.Block.ToString
                        filtercolumn(value).Text = PayitemCol.Block.ToString
                        typeColumn(value).Width = 80
                        filtercolumn(value).Width = 80
                    Case PayitemCol.ComputeMethod
                        typeColumn(value).Text = PayitemCol.ComputeMethod.ToString
                        filtercolumn(value).Text = PayitemCol.ComputeMethod.ToString
                        typeColumn(value).Width = 300
                        filtercolumn(value).Width = 300
                End Select
            Next value

            ' Add the columns
            ListViewPayitems.Columns.AddRange(typeColumn)
            ' AddRange adds the headers in array order, so the columns follow PayitemCol value
            ' order.
            ListViewFilteredPayitems.Columns.AddRange(filtercolumn)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)

        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try

        ' Restores the last tree position from the "TreeView\CurrentPath" settings; a missing
        ' entry yields empty strings and icon 0.
        CurrentPath = New Favorite
        CurrentPath.Path = GetSetting(AppName, "TreeView\CurrentPath", "Path", "")
        CurrentPath.Image = CInt(GetSetting(AppName, "TreeView\CurrentPath", "Icon", "0"))
        CurrentPath.Description = GetSetting(AppName, "TreeView\CurrentPath", "Description", "")
        CurrentPath.Layer = GetSetting(AppName, "TreeView\CurrentPath", "Layer", "")
        CurrentPath.Block = GetSetting(AppName, "TreeView\CurrentPath", "Block", "")

        LocatePayitem(CurrentPath, True)

        ' Set after the restore above, so Initialized is still False while LocatePayitem runs.
        Initialized = True    ' Everything is loaded properly. Its OK to run all embedded processes.

        'initialize the pay item data base
        EntityManagerDatabase.Initialize(TreeViewPayitems.Nodes)

        ed_WriteMessage("Loading finished.")

    End Sub
    ''' <summary>
    ''' Copies the saved user flags onto menu check marks, tooltips, panel layout and toolbar
    ''' visibility; only AutoCAD runtime exceptions are caught here, and any other exception reaches
    ''' formMain_Load.
    ''' </summary>
    Private Sub LoadAppSettings()

        Try
            ToolStripMenuItemShowLayerWarning.Checked = My.Settings.ShowLayerWarning
            ToolStripMenuItemShowDrawingTools.Checked = My.Settings.ShowDrawingTools
            ToolStripMenuItemShowToolstripsTooltips.Checked = My.Settings.ShowToolstripsTooltips
            ToolStripMenuItemShowObjectProperties.Checked = My.Settings.ShowObjectProperties

            ToolTipsGeneral.Active = My.Settings.ShowToolstripsTooltips
            ' The four list views always show item tooltips, while the toolstrips and context
            ' menus follow the ShowToolstripsTooltips setting.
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

            ' The Show and Hide checks are kept opposite each other, and the category panel
            ' collapses when HidePayitemCategories is True.
            ShowCategoriesToolStripMenuItem.Checked = Not My.Settings.HidePayitemCategories
            HideCategoriesToolStripMenuItem.Checked = My.Settings.HidePayitemCategories
            SplitContainerMainPayitemCategoriesAndListView.Panel1Collapsed = HideCategoriesToolStripMenuItem.Checked

            HorizontalViewToolStripMenuItem.Checked = My.Settings.SetViewsHorizontal
            If HorizontalViewToolStripMenuItem.Checked Then
                SplitContainerMainPayitemCategoriesAndListView.Orientation = System.Windows.Forms.Orientation.Horizontal
            Else
                SplitContainerMainPayitemCategoriesAndListView.Orientation = System.Windows.Forms.Orientation.Vertical
            End If

            ToolStripDraw.Visible = My.Settings.ShowDrawingTools

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try


    End Sub
#Region "Option Initializations"
    ''' <summary>
    ''' Rebuilds both auto-complete sources from slKnownBlockLibraries on each call: library names
    ''' come from the keys, and block names are merged across libraries without repeats, so
    ''' libraries A {X, Y} and B {Y, Z} give libraries A, B and blocks X, Y, Z.
    ''' </summary>
    Private Sub LoadBlocksAutoComplete()

        Try

            BlockLibsAutoComplete = New AutoCompleteStringCollection
            BlocksAutoComplete = New AutoCompleteStringCollection

            For Each de As DictionaryEntry In slKnownBlockLibraries
                BlockLibsAutoComplete.Add(CStr(de.Key))
                ' Each value must be a List(Of String), or the cast throws, the error is logged
                ' and the remaining libraries are skipped; Contains compares with plain string
                ' equality, so names that differ only in case are both added.
                For Each sBlock As String In CType(de.Value, List(Of String))
                    If Not BlocksAutoComplete.Contains(sBlock) Then BlocksAutoComplete.Add(sBlock)
                Next sBlock
            Next de

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Load Selected ListView"


    ''' <summary>
    ''' Refreshes each favorite's icon from the item its path now resolves to and keeps only
    ''' favorites that resolve, building a new list and swapping it in at the end; the SortedList
    ''' being enumerated is never changed, and an exception leaves slFavorites as it was.
    ''' </summary>
    Private Sub UpdateFavorites()

        Try

            Dim slTemp As New SortedList
            For Each de As DictionaryEntry In slFavorites
                Dim newFav As Favorite = CType(de.Value, Favorite)

                'locate this path in the treeview
                'verify that the path exists, otherwise remove it from the sortedlist
                Dim oTest As Object = LocatePayitem(newFav.Path, False)
                If oTest IsNot Nothing Then
                    'the item was found.

                    'Now determine if it is a listview item or treeview node
                    If oTest.GetType Is GetType(ListViewItem) Then
                        newFav.Image = CType(oTest, ListViewItem).ImageIndex
                    Else
                        newFav.Image = CType(oTest, TreeNode).ImageIndex
                    End If

                    'add to the temporary sorted list
                    slTemp.Add(newFav.Key, newFav)
                Else
                    ' Leaving a favorite out of slTemp is what removes it.
                    Log.Warn("Cound not locate Favorite's pay item or category. Removed, " & de.Key.ToString & " from Favorites.")
                End If
            Next de

            'replace favorites sortedlist with the new one
            slFavorites = slTemp

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' UpdateFavorites replaces slFavorites after the read and before the save and upload.
    ''' </summary>
    Private Sub LoadFavoritesMenu()
        ReadFavorites()
        UpdateFavorites()
        SaveProjectFavorites()
        UploadFavorites()
    End Sub

    Private Sub LoadSelectedPayItems()
        ReadSelectedPayItems()
        LoadSelectedListview()
    End Sub

    ''' <summary>
    ''' Reads numbered entries Path1, Path2 and on until the first blank path, so a gap ends the
    ''' read: with Path1 and Path2 set and Path3 blank, two items load and Path4 is never read.
    ''' slSelected is not cleared first, and an entry whose Key is already present is skipped.
    ''' </summary>
    Private Sub ReadSelectedPayItems()
        Dim indexer As Integer = 1

        Try

            While True
                Dim newFav As New Favorite

                newFav.Path = GetSetting(AppName, "ListView\Selected", "Path" & indexer.ToString, "")
                ' A missing icon entry defaults to "0", which becomes image index 0.
                newFav.Image = CInt(GetSetting(AppName, "ListView\Selected", "Icon" & indexer.ToString, "0"))
                newFav.Description = GetSetting(AppName, "ListView\Selected", "Description" & indexer.ToString, "")
                newFav.Layer = GetSetting(AppName, "ListView\Selected", "Layer" & indexer.ToString, "")
                newFav.Block = GetSetting(AppName, "ListView\Selected", "Block" & indexer.ToString, "")

                indexer += 1

                If newFav.Path.Trim <> "" Then
                    'there can't be more than one favorite with the same path as the key is built with the path and name
                    If slSelected.Contains(newFav.Key) = False Then

                        slSelected.Add(newFav.Key, newFav)
                    End If
                End If

                ' A path of only spaces counts as blank, ends the loop and is not added.
                If newFav.Path.Trim = "" Then Exit While

            End While

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Clears the list and rebuilds it from slSelected; rows are added only for paths that resolve
    ''' to a ListViewItem, so tree-node matches and unresolved paths get no row.
    ''' </summary>
    Private Sub LoadSelectedListview()

        ListViewSelectedPayitems.Items.Clear()

        Try

            For Each de As DictionaryEntry In slSelected
                Dim treePayitem As Object = LocatePayitem(CType(de.Value, Favorite).Path, False)

                If treePayitem IsNot Nothing Then
                    If treePayitem.GetType Is GetType(ListViewItem) Then

                        Dim lviPayItem As ListViewItem = CType(treePayitem, ListViewItem)
                        Dim newItem As New ListViewItem(lviPayItem.Text)

                        ' The row key joins the item text and its second column, and the found
                        ' item must have at least two subitems or the cast fails, is logged and
                        ' the remaining entries are skipped.
                        newItem.Name = lviPayItem.Text & lviPayItem.SubItems(1).Text

                        newItem.SubItems.Add(lviPayItem.SubItems(1).Text)

                        ' Without this, WinForms would ignore the separate subitem background
                        ' colour set two lines below.
                        newItem.UseItemStyleForSubItems = False
                        newItem.BackColor = BackColorNormal
                        newItem.SubItems(1).BackColor = BackColorData

                        'is this text search or text filter view

                        'lvPayitems = text search
                        'ListViewFilteredPayitems = text filter

                        'could use 'isdrawing' but it is confusing

                        If lviPayItem.ListView.Name = lvPayitems.Name Then
                            ' Items from the search view carry their own Tag, which is copied as
                            ' is. Items from the filter view carry an EntityAttributes, whose
                            ' TextFilterListViewItem supplies the Tag instead. The view-name test
                            ' ignores case.
                            newItem.Tag = lviPayItem.Tag
                        Else
                            newItem.Tag = CType(lviPayItem.Tag, EntityAttributes).TextFilterListViewItem.Tag
                        End If

                        ' The new row is a copy, so the source item remains in its own list view.
                        ListViewSelectedPayitems.Items.Add(newItem)
                    End If
                End If
            Next de

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name &
                                        " Reason: " & ex.Message)
        End Try
    End Sub

#End Region

#End Region      ' Form Events

End Class
End Namespace
