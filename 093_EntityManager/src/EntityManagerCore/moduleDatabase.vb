' Loads pay item data into the main form's tree view and list view, merges in the AEC pay items,
' and saves or exports the result. There are two load paths. OpenPayitemDatabase reads a saved XML
' database through EntityManagerDatabase and walks it with RecursePayitems. ImportPayitemDatabases
' parses the default line-based text database with ImportEntityManagerPayitemDatabase and then
' saves the merged result. Both paths finish in ImportAECPayitems, which appends an AEC root
' category and links AEC records to rows already loaded, using the module-level colPayItems (rows
' keyed by pay item text) and sufPayItems (entries whose trailing letter was stripped), so a
' loader must rebuild those collections first. Option Compare Text makes every `=`, `<>` and
' Select Case string test in this module case-insensitive.
Option Compare Text

Imports System.IO

Namespace EntityManagerCore
Module moduleDatabase

    ''' <summary>
    ''' The dialog fields are only used here, never created, so they must be assigned before any
    ''' load, save or export routine runs. cdDatabase is Reset on each open, so settings from a
    ''' previous use do not carry over.
    ''' </summary>
    Public odDatabase As OpenFileDialog
    Public cdDatabase As OpenFileDialog
    Public cdDatabaseSave As SaveFileDialog
    Public cdDatabaseExport As SaveFileDialog

    Public LoadedDatabaseSHA1 As String = ""
    ''' <summary>
    ''' Maps list item text to a List(Of ListViewItem) holding every row loaded with that pay item
    ''' text. ProcessCategoryPayitems consumes an entry by storing Nothing under the key, so the
    ''' same originals are never paired with AEC rows twice. VB Collection keys compare
    ''' case-insensitively.
    ''' </summary>
    Private colPayItems As Collection
    ''' <summary>
    ''' Holds the EntityAttributes whose pay item lost its trailing letters in PayitemSuffix.
    ''' ProcessCategoryPayitems matches AEC IDs against them, and ImportAECPayitemDatabase then
    ''' removes their original list rows.
    ''' </summary>
    Private sufPayItems As Collection
    ''' <summary>
    ''' Filled by RemoveComputationalPayItems in its first pass. It maps a numeric pay item's text
    ''' to the non-blank fourth-column text of the first row seen with that text, and the second
    ''' pass uses it to delete description-only duplicates.
    ''' </summary>
    Private slPayItemsWithBlocks As SortedList
    ''' <summary>
    ''' Tree nodes left unchecked after RecurseTreeIdentify. getTreeNodesPurgeList adds them in
    ''' post-order, and the import removes them in that order.
    ''' </summary>
    Private rNodes As List(Of TreeNode)

    Private dictionaryEntries As New List(Of DictionaryEntry)

    ''' <summary>
    ''' Returns True only when the whole read and the AEC merge finish without an exception reaching
    ''' the outer Catch. Cancelling the dialog exits with False before the cursor, the list or the
    ''' tree are touched, so the cleanup after the Try (layout resume, selection, empty-tree
    ''' warning, cursor reset) runs only once loading has begun, including after a logged exception.
    ''' </summary>
    Public Function OpenPayitemDatabase(Optional FileName As String = Nothing) As Boolean
        OpenPayitemDatabase = False

        Dim FileSpecified As Boolean = False

        Try

            ed_WriteMessage("Loading pay items database...")

            ' FileSpecified is True only when the user picks the file. Only then are the slow
            ' repaints done and the tree removed node by node.
            If FileName Is Nothing OrElse Not New FileInfo(FileName).Exists Then

                ' Default name offered in the open dialog when the project has no stored database
                ' path.
                FileName = "PayitemDB.xml"

                Dim dbPath As String = PELTELINProjectsPath

                ' A stored custom path seeds the dialog with its file name and folder. If FileInfo
                ' rejects the path, the exception is swallowed and the defaults stay in place.
                If Proj.CustomDatabasePath <> "" Then
                    Try
                        Dim nfo As New FileInfo(Proj.CustomDatabasePath)
                        FileName = System.IO.Path.GetFileName(nfo.FullName)
                        dbPath = nfo.DirectoryName
                    Catch

                    End Try
                End If

                With cdDatabase
                    .Reset()
                    .Title = "Open Pay Items Database"
                    .CheckFileExists = True
                    .FileName = FileName
                    .InitialDirectory = dbPath

                    ' Cancelling leaves the function here, returning False with nothing changed.
                    If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Function

                    FileName = .FileName

                End With


                FileSpecified = True
            End If

            frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' Paired with the ResumeLayout(False) after the Try, so the list is not re-laid out
            ' for every row added.
            frmMain.ListViewPayitems.SuspendLayout()
            ' listviews
            lvPayitems.Items.Clear()

            ' treeviews
            If FileSpecified Then
                Try
                    ' Removes one node per pass, refreshes so the tree visibly empties, and then
                    ' restarts the enumeration. The Exit For ends each pass after a single
                    ' removal, so the collection is never enumerated after it has changed.
                    While tvPayitems.Nodes.Count > 0
                        For Each tnode As TreeNode In tvPayitems.Nodes
                            If tnode IsNot Nothing Then
                                tnode.Remove()
                                Exit For
                            End If
                        Next
                        tvPayitems.Refresh()
                    End While
                Catch ex As Exception
                    Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                End Try
            End If
            ' Runs on both paths, so the tree is empty before RecursePayitems adds nodes, whether
            ' or not the slow removal above ran.
            tvPayitems.Nodes.Clear()

            ' autocomplete lists
            PayitemsAutoComplete = New AutoCompleteStringCollection()

            ' Fresh collections for this load. RecursePayitems and ImportAECPayitemDatabase add to
            ' them, and they are handed to the toolbar text boxes only after both have run.
            TextFilterAutoComplete = New AutoCompleteStringCollection()


            ' for now - when tv was purged, have to reperform expand.
            ' update could take longer

            If FileSpecified Then
                frmMain.Refresh()
            End If

            ed_WriteMessage("Reading pay items data from " & FileName & "...")
            ' Loads the chosen file into EntityManagerDatabase.Root, which RecursePayitems walks
            ' below.
            EntityManagerDatabase.Initialize(FileName)

            ' Records the file actually read, whether picked or passed in. SavePayitemDatabase
            ' then writes back to it without a dialog while the file still exists.
            Proj.CustomDatabasePath = FileName

            ' Cleared before the walk. RecursePayitems sets it when it meets the AEC category
            ' title, so a saved AEC root is not loaded as ordinary items; ImportAECPayitems
            ' rebuilds that root afterwards.
            AECRootFound = False
            ' Both collections must be new before the walk, because RecursePayitems fills
            ' colPayItems. sufPayItems stays empty on this path, since PayitemSuffix is only
            ' called by the text importer.
            colPayItems = New Collection()
            sufPayItems = New Collection()

            ed_WriteMessage("Loading pay items data...")
            RecursePayitems(EntityManagerDatabase.Root, FileSpecified)

            ' Must follow the walk: ProcessCategoryPayitems looks up colPayItems to pair AEC
            ' records with the rows just loaded.
            ImportAECPayitems(FileSpecified)

            ' Assigned after both the walk and the AEC merge, so the search and filter boxes see
            ' every entry those steps added.
            frmMain.ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
            frmMain.ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete

            Main.Log.Info("Finished reading pay items from " & FileName & ".")
            OpenPayitemDatabase = True

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Both handlers only log. A failure after the tree was cleared leaves whatever was
            ' added so far, and the empty-tree check below still runs.
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try


        frmMain.ListViewPayitems.ResumeLayout(False)

        ' Selects the first root node. When nothing loaded, the user is told to open a database
        ' instead.
        If tvPayitems.Nodes.Count <> 0 Then
            tvPayitems.SelectedNode = tvPayitems.Nodes(0)
        Else
            MsgBox("Warning: No payitems loaded from database. Try opening PayitemDB.xml or Default pay items.")
            Main.Log.[Error]("No payitems loaded from database")
        End If
        frmMain.Cursor = System.Windows.Forms.Cursors.Default

    End Function

    ''' <summary>
    ''' Depth-first walk of the category tree. For each child category it adds a tree node under _tn
    ''' (or at the root when _tn is Nothing) and an italic category row tagged with that node. It
    ''' then adds one row per pay item, tagged with the item's EntityAttributes, and recurses into
    ''' the category, so a category's own pay items precede its subcategories' rows. _update forces
    ''' a repaint after every node.
    ''' </summary>
    Private Sub RecursePayitems(ByVal _PayitemCategory As PayitemCategory, _update As Boolean, Optional ByVal _tn As TreeNode = Nothing)

        Dim lvItem As ListViewItem
        Dim tn As TreeNode

        If _PayitemCategory.Categories IsNot Nothing Then
            For Each pc As PayitemCategory In _PayitemCategory.Categories
                Try
                    ' Exit Sub leaves only the current level, so this category and its later
                    ' siblings are skipped. The flag stays set, so in categories visited
                    ' afterwards the pay item check below skips the items, while the category
                    ' nodes and rows are still created.
                    If pc.Title = FDOTAECCategoryTitle Then
                        AECRootFound = True
                        Exit Sub
                    End If

                    If _tn Is Nothing Then
                        tn = tvPayitems.Nodes.Add(pc.Title)
                    Else
                        tn = _tn.Nodes.Add(pc.Title)
                    End If


                    ' A negative image index falls back to 0, the index every category node uses
                    ' elsewhere in this module.
                    If pc.ImageIndex < 0 Then
                        tn.ImageIndex = 0
                    Else
                        tn.ImageIndex = pc.ImageIndex
                    End If
                    ' Repaints per node only when the user picked the file, matching the visible
                    ' node-by-node clearing in OpenPayitemDatabase.
                    If _update Then
                        tvPayitems.Update()
                    End If

                    ' The node's Name carries the description, which the category row also shows
                    ' in its second column. The row's key is the node's full path and its Tag
                    ' points back to the node.
                    tn.Name = pc.Description
                    lvItem = New ListViewItem(tn.Text, tn.ImageIndex)

                    lvItem.BackColor = BackColorNormal
                    lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                    lvItem.SubItems.Add(pc.Description)
                    lvItem.Name = tn.FullPath
                    lvItem.Tag = tn
                    lvPayitems.Items.Add(lvItem)

                    If pc.PayItems IsNot Nothing Then
                        ' The Tag collection gathers this category's pay item rows. It is created
                        ' only when the category has pay items, so a category without them keeps a
                        ' Nothing Tag.
                        tn.Tag = New Collection
                        For Each pi As PayitemCategory.PayItem In pc.PayItems
                            Try
                                If Not AECRootFound Then
                                    ' LoadAttributes must run before PayItem and Attributes are
                                    ' read for the row.
                                    pi.ea.LoadAttributes()
                                    lvItem = New ListViewItem(pi.ea.PayItem(), pi.ImageIndex)
                                    pi.ea.NodeOriginal = tn
                                    lvItem.Tag = pi.ea
                                    lvItem.BackColor = BackColorNormal
                                    lvItem.ForeColor = ForeColorSubdued
                                    lvItem.Text = pi.ea.PayItem.ToString
                                    lvItem.UseItemStyleForSubItems = False

                                    Dim ahVal As String = ""

                                    ' Columns one to four take attribute values 1 to 4. The value
                                    ' at index 2 is also offered to the text filter, with
                                    ' duplicates skipped.
                                    For i As Integer = 1 To 4

                                        ahVal = pi.ea.Attributes(i).Value

                                        If i = 2 Then
                                            If Not TextFilterAutoComplete.Contains(ahVal) Then
                                                TextFilterAutoComplete.Add(ahVal)
                                            End If
                                        End If

                                        lvItem.SubItems.Add(ahVal)
                                        ' These per-column colours show only because
                                        ' UseItemStyleForSubItems was set to False above;
                                        ' otherwise the row's own style would apply to every
                                        ' column.
                                        lvItem.SubItems(i).BackColor = BackColorData
                                        lvItem.SubItems(i).ForeColor = ForeColorSubdued

                                    Next
                                    CType(tn.Tag, Collection).Add(lvItem)

                                    ' Replaces the image given in the constructor with the icon
                                    ' SetIcon derives from the adhocs and the compute method.
                                    lvItem.ImageIndex = SetIcon(pi.ea)

                                    lvPayitems.Items.Add(lvItem)

                                    ' for lvItem_Click
                                    CType(lvItem.Tag, EntityAttributes).ListViewItemOriginal = lvItem

                                    ' Every pay item row's text is offered to the search box
                                    ' autocomplete.
                                    PayitemsAutoComplete.Add(lvItem.Text)

                                    Try
                                        ' Words for the filter autocomplete come from the
                                        ' description. Commas become spaces, one pass collapses
                                        ' double spaces, and quotes are dropped: "PIPE, CULVERT
                                        ' 'A'" becomes "PIPE CULVERT A", giving PIPE, CULVERT and
                                        ' A. Any exception here, such as a Nothing description, is
                                        ' ignored.
                                        Dim TextFilterText As String = Trim(pi.ea.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", "")
                                        Dim textarray As String() = Split(TextFilterText, " ")
                                        For Each word In textarray
                                            If Not TextFilterAutoComplete.Contains(word) Then
                                                TextFilterAutoComplete.Add(word)
                                            End If
                                        Next
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        ' The first row with a given text creates the list stored
                                        ' under that key. Later rows with the same text are
                                        ' appended to that stored list, which is a reference
                                        ' object, so ProcessCategoryPayitems later sees every row
                                        ' sharing the pay item.
                                        If Not colPayItems.Contains(lvItem.Text) Then
                                            Dim itemList As New List(Of ListViewItem)
                                            itemList.Add(lvItem)
                                            colPayItems.Add(itemList, lvItem.Text)
                                        Else
                                            Dim itemList As List(Of ListViewItem) = colPayItems(lvItem.Text)
                                            If itemList Is Nothing Then
                                                itemList = New List(Of ListViewItem)
                                            End If
                                            itemList.Add(lvItem)
                                        End If
                                    Catch ex As Exception
                                        Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                                    End Try

                                End If

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                            Catch ex As Exception
                                Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                            End Try
                        Next
                    End If

                    ' Recursion comes after the pay items so the list view shows a category's
                    ' items before its subcategories' rows.
                    RecursePayitems(pc, _update, tn)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                Catch ex As Exception
                    Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                End Try

            Next
        End If
    End Sub

    ''' <summary>
    ''' Asks for a target file and passes it to ExportPayitems. Cancelling does nothing.
    ''' </summary>
    Public Sub ExportPayitemDatabase()

        With cdDatabaseExport
            .CheckFileExists = False
            .Title = AppName + " - Export Pay Items to AECMerge (for FTM) Database"

            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                ExportPayitems(.FileName)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Builds an AEC-format file from the list rows. Every row tagged with EntityAttributes that
    ''' has a non-blank compute method becomes a PayItem. Fields from the AEC record with the same
    ''' ID are merged in, adhocs are filled, the first PayItem per ID is kept, and the result is
    ''' written in ID key order. A row that throws is logged and skipped; an exception outside the
    ''' row loop skips the write entirely.
    ''' </summary>
    Public Sub ExportPayitems(ByVal filename As String)
        Dim pitemAEC As AECPayItems = New AECPayItems
        Dim pitemPELTELIN As AECPayItems = New AECPayItems

        Try

            ' The AEC database is read first, so its records can supply descriptive fields. The
            ' empty instance created in the declaration is simply replaced.
            pitemAEC = AECPayItems.Read(FDOTAECDatabaseFile)

            Dim pi As AECPayItems.PayItem
            Dim attribs As EntityAttributes
            Dim slPayItemsProcessed As New SortedList
            Dim slPayItemsExported As New SortedList

            ' Indexes the AEC records by ID, keeping the first record for each ID. It is used
            ' below to look up existing AEC data, not to record what was written.
            For Each key In pitemAEC.Items
                If slPayItemsExported.Contains(key.PayItemID.ID) Then
                Else
                    slPayItemsExported.Add(key.PayItemID.ID, key)
                End If
            Next

            ' Walks every list row, AEC-side copies included. Category rows are tagged with a
            ' TreeNode, so TryCast gives Nothing and they are skipped.
            For Each item In frmMain.ListViewPayitems.Items
                If item.Tag IsNot Nothing Then
                    Try
                        attribs = TryCast(item.Tag, EntityAttributes)
                        If attribs IsNot Nothing Then
                            If Trim(attribs.ComputeMethod) <> "" Then
                                pi = New AECPayItems.PayItem
                                With pi
                                    .ComputeMethod = attribs.ComputeMethod
                                    .UnitOfMeasure.units = attribs.Unit
                                    .PayItemID.ID = attribs.PayItem
                                    .PayItemDescription = attribs.Description
                                    .AdhocGroup = New AECPayItems.AdhocGroup
                                    If attribs.Adhocs IsNot Nothing Then
                                        ' An adhoc is kept when its unquoted, lower-cased name
                                        ' occurs anywhere in the compute method, except "qf" and
                                        ' the unit itself. For "LF=IF(LF>0,LF*QF,(length)*QF)"
                                        ' with unit LF, "length" is kept and "lf" and "qf" are
                                        ' dropped. The test is a substring match, so a short name
                                        ' also matches inside a longer word.
                                        For Each adhoc In attribs.Adhocs
                                            Dim adhocName = Unquote(adhoc.Name).ToLower
                                            If InStr(Trim(.ComputeMethod).ToLower, adhocName, CompareMethod.Text) > 0 Then
                                                If adhocName <> "qf" Then
                                                    If adhocName <> Trim(.UnitOfMeasure.units).ToLower Then
                                                        .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(Unquote(adhoc.Name).ToLower, Unquote(adhoc.Value)))
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' find AEC payitem if it exists and change attributes
                                    If slPayItemsExported.Contains(.PayItemID.ID) Then
                                        ' When the AEC file has this ID, its description,
                                        ' rounding, grouping and lump-sum fields replace the row's
                                        ' values. The compute method and unit stay as taken from
                                        ' the row.
                                        Dim pitemAECitem As AECPayItems.PayItem = slPayItemsExported(.PayItemID.ID)

                                        .PayItemDescription = pitemAECitem.PayItemDescription
                                        .SpecBookVersion = pitemAECitem.SpecBookVersion
                                        .Rounding = pitemAECitem.Rounding
                                        .RoundUp = pitemAECitem.RoundUp
                                        .PayItemID.Type = pitemAECitem.PayItemID.Type
                                        .GroupId = pitemAECitem.GroupId
                                        .LumpSum = pitemAECitem.LumpSum
                                        .SupplementalDescriptionRequired = pitemAECitem.SupplementalDescriptionRequired
                                        .ComputeMethodDescription = pitemAECitem.ComputeMethodDescription
                                        .CompositeGroup = pitemAECitem.CompositeGroup

                                        ' adhocs

                                        ' update new compute method (.ComputeMethod) with adhocs not already included
                                        Try
                                            ' Adds each AEC adhoc whose unquoted name is not
                                            ' already present and which occurs in the compute
                                            ' method. Unlike the first pass, the name keeps its
                                            ' original case here.
                                            If pitemAECitem.AdhocGroup IsNot Nothing Then
                                                If pitemAECitem.AdhocGroup.Adhocs IsNot Nothing Then
                                                    Dim peltelinAdhocName = ""
                                                    Dim adhocFound As Boolean = False
                                                    For Each adhocPELTELIN As GEOPayItems.PayItem.AdhocClass In pitemAECitem.AdhocGroup.Adhocs
                                                        adhocFound = False
                                                        peltelinAdhocName = Unquote(adhocPELTELIN.Name).ToLower
                                                        ' if any adhocs contained with the name already in the list, skip adding
                                                        If .AdhocGroup.Adhocs IsNot Nothing Then
                                                            For Each adhocAEC As GEOPayItems.PayItem.AdhocClass In .AdhocGroup.Adhocs
                                                                If peltelinAdhocName = Unquote(adhocAEC.Name).ToLower Then
                                                                    adhocFound = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' if second adhoc not already contained in the list from .ComputeMethod, add it
                                                        If Not adhocFound Then
                                                            ' if adhoc is contained in the compute method
                                                            If InStr(Trim(.ComputeMethod).ToLower, peltelinAdhocName, CompareMethod.Text) > 0 Then
                                                                .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(Unquote(adhocPELTELIN.Name), Unquote(adhocPELTELIN.Value)))
                                                            End If
                                                        End If

                                                    Next
                                                End If
                                            End If
                                        Catch ex As Exception
                                            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                                        End Try


                                    End If

                                    ' if no adhocs after step above - add units and qf
                                    If .AdhocGroup.Adhocs Is Nothing Then
                                        ' With no adhocs left at all, the unit becomes an adhoc
                                        ' with value "0", and QF takes QuantityFactor when Val of
                                        ' it exceeds 1, otherwise "1". "2.5" gives QF 2.5, while
                                        ' "1", blank or non-numeric text give 1.
                                        If Trim(.UnitOfMeasure.units) <> "" Then
                                            .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(.UnitOfMeasure.units, "0"))
                                        End If
                                        If Val(attribs.QuantityFactor) > 1 Then
                                            .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass("QF", attribs.QuantityFactor))
                                        Else
                                            .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass("QF", "1"))
                                        End If
                                    End If

                                    ' create new Item for AEC payitems array
                                    If slPayItemsProcessed.Contains(pi.PayItemID.ID) Then
                                    Else
                                        ' The first PayItem built for an ID wins. Later rows with
                                        ' the same ID, such as an original and its AEC copy, are
                                        ' dropped, so list order decides which one is exported.
                                        slPayItemsProcessed.Add(pi.PayItemID.ID, pi)
                                    End If
                                End With
                            End If
                        End If
                    Catch ex As Exception
                        Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                    End Try
                End If
            Next

            ' SortedList enumerates in key order, so items are added to the output ordered by ID.
            For Each key As DictionaryEntry In slPayItemsProcessed
                pitemPELTELIN.AddItem(key.Value)
            Next

            pitemPELTELIN.Write(filename)

            ed_WriteMessage("Exported " & slPayItemsProcessed.Count.ToString & " pay items to AECMerge (for FTM) database.")

        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the database from the current tree and writes it. AutoSave exits early when Root
    ''' reports no modification. An explicit Filepath is written straight away. An existing stored
    ''' path is written silently and remembered. Otherwise the user is prompted, in a loop, for a
    ''' place to save. Warn controls whether the explanatory text may be shown first.
    ''' </summary>
    Public Sub SavePayitemDatabase(Optional ByVal AutoSave As Boolean = False, Optional ByVal Warn As Boolean = False, Optional ByVal Filepath As String = "")

        ed_WriteMessage("Saving pay items database...")

        ' should we save the UI changeable "Favorites"?
        frmMain.SaveProjectFavorites()

        ' Root is rebuilt from the tree nodes, after the favourites are saved, so the Modified
        ' check and every write below use what the tree currently holds.
        EntityManagerDatabase.Initialize(tvPayitems.Nodes)

        ' An autosave with nothing modified stops here; the favourites have still been saved.
        If AutoSave AndAlso Not EntityManagerDatabase.Root.Modified Then
            Return
        End If

        Dim CustomDatabaseFileName As String = "PayitemDB.xml"
        Dim DatabasePath As String = PELTELINProjectsPath

        ' Each modified adhoc takes the value held in its Tag before anything is written, so
        ' pending edits reach the file.
        For Each adhoc In ModifiedAdhocs
            adhoc.Value = adhoc.Tag
        Next

        Try
            ' remove the special AEC categories category from the output if present. it should never be saved.
            If EntityManagerDatabase.Root.Categories(EntityManagerDatabase.Root.Categories.Length - 1).Title = FDOTAECCategoryTitle Then
                ' The AEC root is only looked for in the last slot, which is where
                ' ImportAECPayitemDatabase appends it after every other root node. If Categories
                ' is empty or Nothing, this throws; the Catch logs it and the code falls through
                ' to the save dialog with the default name and folder.
                EntityManagerDatabase.Root.Categories(EntityManagerDatabase.Root.Categories.Length - 1) = Nothing
            End If

            ' An explicit path is written immediately. No setting is stored and the write's result
            ' is not checked.
            If Filepath <> "" Then
                EntityManagerDatabase.Root.Write(Filepath)
                Exit Sub
            End If

            ' A stored path to an existing file is written without asking and saved through
            ' SaveSetting for the next session. If the file is missing or the write fails, its
            ' name and folder only seed the dialog below.
            If Proj.CustomDatabasePath <> "" Then
                Dim cf As New FileInfo(Proj.CustomDatabasePath)
                If cf.Exists Then
                    ' already exists so we just automatically save it here.
                    If EntityManagerDatabase.Root.Write(Proj.CustomDatabasePath) Then
                        Main.Log.Info("Saved custom database to """ & Proj.CustomDatabasePath & """.")
                        ' save location
                        SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)
                        Exit Sub
                    End If
                End If
                CustomDatabaseFileName = System.IO.Path.GetFileName(cf.FullName)
                DatabasePath = cf.DirectoryName
            End If

        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        ' Lists the source files that the explanatory text below shows to the user.
        Dim sAuto As String = getDefaultDatabasePaths()

        Dim s As String = "Entity Manager creates a custom database for you by first reading the following files " & vbNewLine &
            "from the current PELTELIN AutoCAD Civil 3D software:" & vbNewLine & vbNewLine &
                    sAuto & vbNewLine & vbNewLine &
                    "The pay item data is categorized, merged and then saved for your personal use." & vbNewLine &
                    "The default location is the Civil 3D Projects folder (System Variable - " & My.Settings.PELTELINProjectsFolder & "), " & vbNewLine &
                    "but you can save the database anywhere convenient." & vbNewLine & vbNewLine &
                    "Entity Manager remembers the location for next session.  Use ""File->Save As..."" to change the " & vbNewLine &
                    "location or use ""File->Open..."" to read an existing one."

        ' ShowDatabaseDialog acts as a remembered choice. Maybe asks once and records Yes or No,
        ' Yes shows the text each time, and No never shows it. All of this happens only when Warn
        ' is set.
        If ShowDatabaseDialog = ShowMe.Maybe And Warn Then

            If MsgBox("Do you want to see the details?", vbYesNo + vbDefaultButton2, "Creating Custom Database for Entity Manager") = vbYes Then
                Using f As New formInstall(s, True)
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, f)
                End Using
                ShowDatabaseDialog = ShowMe.Yes
            Else
                ShowDatabaseDialog = ShowMe.No
            End If

        ElseIf ShowDatabaseDialog = ShowMe.Yes And Warn Then
            Using f As New formInstall(s, True)
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, f)
            End Using
        End If

        ' Repeats until the save succeeds or the user confirms abandoning it. A failed write with
        ' OK, or a cancelled dialog answered No, goes round again. The stored path is updated
        ' before the write, so it keeps the chosen name even if writing fails.
        While True

            With cdDatabaseSave
                .FileName = CustomDatabaseFileName
                .InitialDirectory = DatabasePath
                .CheckFileExists = False
                .Title = AppName + " - Save Pay Items Database"

                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    Proj.CustomDatabasePath = .FileName

                    ' note the AEC categories category is excluded above.

                    If EntityManagerDatabase.Root.Write(.FileName) Then
                        Main.Log.Info("Saved custom database to """ & Proj.CustomDatabasePath & """.")
                        ' save location
                        SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)
                    Else
                        ' try again
                        If MsgBox("Failed to save customized database. Try again?", MsgBoxStyle.OkCancel, AppName + " - Saving customizations") = MsgBoxResult.Ok Then
                            Continue While
                        End If
                    End If
                Else
                    ' try again
                    If MsgBox("Are you sure you want to cancel saving customized database?", MsgBoxStyle.YesNo + vbDefaultButton2, AppName + " - Saving customizations") = MsgBoxResult.No Then
                        Continue While
                    End If
                End If
            End With
            ' Reached after a successful write or a confirmed cancel.
            Exit While
        End While

    End Sub

    ''' <summary>
    ''' Reads the known-exceptions file that sits beside the default database and fills the block,
    ''' layer and annotation-scale exception lists. Any exception ends the read and is logged;
    ''' entries already added remain.
    ''' </summary>
    Public Sub GetKnownExceptions()

        Try
            Dim ank As KnownExceptions

            Dim nFile As String
            Dim fFile As String = PELTELINDatabaseFile

            ' The file name is the database path with ".ano" appended: "items.txt" becomes
            ' "items.txt.ano".
            nFile = fFile & ".ano"

            Dim fInfo As FileInfo = New FileInfo(nFile)
            Dim s As String
            If fInfo.Exists Then

                s = "Reading GEOPAK known exceptions lists from """ + nFile & """."
                Main.Log.Info(s)
                ank = KnownExceptions.Read(nFile)

                For i As Integer = 0 To ank.Items.Count - 1
                    ' ItemsElementName runs parallel to Items and names which element each entry
                    ' came from, so the cast in each Case matches the entry's real type.
                    Select Case ank.ItemsElementName(i)
                        Case ItemsChoiceType.Blocks
                            For Each item As KnownException In CType(ank.Items(i), KnownExceptionsBlocks).Exceptions
                                ' validate code and replace string if necessary
                                Dim ksp As New myStringPair(item.Value, item.Replace)
                                ' Block and layer exceptions store a value/replacement pair under
                                ' the exception name. Annotation-scale exceptions below store only
                                ' the value.
                                slBlockExceptions.Add(item.Name, ksp)
                            Next
                        Case ItemsChoiceType.Layers
                            For Each item As KnownException In CType(ank.Items(i), KnownExceptionsLayers).Exceptions
                                ' validate code and replace string if necessary
                                Dim ksp As New myStringPair(item.Value, item.Replace)
                                slLayerExceptions.Add(item.Name, ksp)
                            Next
                        Case ItemsChoiceType.AnnotatonScales
                            For Each item As KnownException In CType(ank.Items(i), KnownExceptionsAnnotatonScales).Exceptions
                                slBlockScaleExceptions.Add(item.Name, item.Value)
                            Next
                    End Select
                Next
            Else

                s = "GEOPAK exceptions lists file not read/found - """ & nFile & """."
                Main.Log.Info(s)
            End If
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Full rebuild from the default text database. It parses the file, hands the autocomplete
    ''' lists to the toolbar, appends the AEC categories, and then saves with Warn set, so the
    ''' merged result becomes the user's custom database and the explanation may be offered.
    ''' </summary>
    Public Sub ImportPayitemDatabases(ByVal _update As Boolean)

        Try

            frmMain.Cursor = System.Windows.Forms.Cursors.Default

            If _update Then
                ed_WriteMessage("")
            End If

            ed_WriteMessage("Loading DEFAULT pay items database...")

            Dim fFile As String = PELTELINDatabaseFile

            Dim s As String = "Importing default pay items from """ & fFile & """."

            Main.Log.Info(s)
            If _update Then
                ed_WriteMessage(s)
                frmMain.Refresh()
            End If

            ' Rebuilds the tree, the list view, colPayItems, sufPayItems and the autocomplete
            ' collections, which the AEC import below depends on.
            ImportEntityManagerPayitemDatabase(fFile, _update)

            frmMain.ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
            frmMain.ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete

            Main.Log.Info("Imported default pay items from """ & fFile & """.")

            fFile = FDOTAECDatabaseFile

            ImportAECPayitems(_update)

            ' Saving comes last, after the AEC root exists. SavePayitemDatabase drops that root
            ' from the written data.
            SavePayitemDatabase(False, True)


        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ + ex.Message + """.")
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        frmMain.Cursor = System.Windows.Forms.Cursors.Default
    End Sub


    ''' <summary>
    ''' Reads the AEC pay items and category rules and then builds the AEC subtree. It needs
    ''' colPayItems, sufPayItems and the autocomplete collections already set up by one of the
    ''' loaders. Errors are echoed, logged and end the import, and the cursor is reset either way.
    ''' </summary>
    Public Sub ImportAECPayitems(ByVal _update As Boolean)

        Try
            Dim fFile As String = FDOTAECDatabaseFile

            Dim s As String = "Loading AEC Merge pay items from " & System.IO.Path.GetFileName(fFile) & " database..."

            Main.Log.Info(s)
            If _update Then
                ed_WriteMessage(s)
                frmMain.Refresh()
            End If


            pitemsAEC = New AECPayItems
            ' The instance created just above is replaced by the one Read returns.
            pitemsAEC = AECPayItems.Read(fFile)

            ' The items are sorted next, so ProcessCategoryPayitems meets them in ID order and
            ' adds rows to each category in that order.
            Main.Log.Info("Imported default pay items from """ & fFile & """.")

            ' sort payitems
            pitemsAEC = PayItemsSort(pitemsAEC)

            fFile = FDOTAECCategoriesFile
            AECCategories = New iAECCategories
            ' The rule elements read here are walked by ImportAECPayitemDatabase to build the
            ' category nodes.
            AECCategories = iAECCategories.Read(fFile)
            Main.Log.Info("Imported default pay items " & FDOTAECCategoryTitle & " from """ & fFile & """.")

            ImportAECPayitemDatabase()

            Main.Log.Info("Pay item databases import completed.")

        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ + ex.Message + """.")
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        frmMain.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns a new AECPayItems whose items are ordered by ID key, keeping duplicates under
    ''' derived keys. The first "0101 1" keys as itself, the next as "0101 11001", and a third as
    ''' "0101 11002". The counter resets to 1000 on each new ID, and the Do loop steps past any key
    ''' already taken. On an exception the input is returned unchanged.
    ''' </summary>
    Private Function PayItemsSort(ByVal pitems As AECPayItems) As AECPayItems
        Dim sl As SortedList = New SortedList
        Dim x As Integer = 1000

        Try
            Dim pl As AECPayItems

            For Each k As AECPayItems.PayItem In pitems.Items
                If Not sl.Contains(k.PayItemID.ID) Then
                    x = 1000
                    sl.Add(k.PayItemID.ID, k)
                Else
                    Do
                        x += 1
                    Loop While sl.Contains(k.PayItemID.ID & x.ToString)
                    sl.Add(k.PayItemID.ID & x.ToString, k)
                End If
            Next

            pl = New AECPayItems

            For Each key As DictionaryEntry In sl
                pl.AddItem(key.Value)
            Next

            PayItemsSort = pl

        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ + ex.Message + """.")
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
            Return pitems
        End Try

    End Function

    ''' <summary>
    ''' Holds what one "computemethod=" line yields: whether it was seen, the method number, the
    ''' unit, the raw formula and the translated formula. Instances are also stored per pay item in
    ''' pitemsComputeMethods and reused by later items with the same ID.
    ''' </summary>
    Private Class ComputeMethodObject

        Private _flag As Boolean = False
        Private _method As ComputeMethodEnum = ComputeMethodEnum.Standard
        Private _unit As String = ""
        Private _formulaIn As String = ""
        Private _formulaOut As String = ""

        Public Property Flag As Boolean
            Get
                Return _flag
            End Get
            Set(ByVal value As Boolean)
                _flag = value
            End Set
        End Property
        Public Property Method As ComputeMethodEnum
            Get
                Return _method
            End Get
            Set(ByVal value As ComputeMethodEnum)
                _method = value
            End Set
        End Property
        Public Property Unit As String
            Get
                ' The getter upper-cases the stored text, so every reader of Unit sees it in upper
                ' case.
                Return _unit.ToUpper
            End Get
            Set(ByVal value As String)
                _unit = value
            End Set
        End Property
        Public Property FormulaOut As String
            Get
                Return _formulaOut
            End Get
            Set(ByVal value As String)
                _formulaOut = value
            End Set
        End Property
        Public Property FormulaIn As String
            Get
                Return _formulaIn
            End Get
            Set(ByVal value As String)
                _formulaIn = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the text between the first and second "=" of FormulaOut, or "" when there is
        ''' none. "LF=length*2" gives "length*2", and "A=B=C" gives "B".
        ''' </summary>
        Public ReadOnly Property BaseFormula As String
            Get
                If InStr(_formulaOut, "=", CompareMethod.Text) > 0 Then
                    Return Split(_formulaOut, "=")(1)
                Else
                    Return ""
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Parses the text database into the tree and list. A line whose second character is ":"
    ''' carries a single-digit level. A level line without "=" is a category: level 1 goes at the
    ''' root, and deeper levels go under the last node of the level above. A level line with "item="
    ''' starts a pay item whose attribute lines follow until the next level line. Afterwards,
    ''' categories holding no pay items anywhere below them are purged from both views.
    ''' </summary>
    Private Sub ImportEntityManagerPayitemDatabase(ByVal FileName As String, _update As Boolean)

        ' Import pi database file into a new database.  We will then 
        ' compare the databases and modify only those records that we match.
        '
        ' There are a couple of separate items that we need to deal with, currently:
        '   * computemeth=
        '   * description=
        '   * any other attributes on the same line as the computemeth=.
        '
        ' In some cases a computemeth= will supply an attribute that is either
        ' not specified in this database at all, or the braces will be missing.
        ' We will put these on the adhoc list.  We will look for other adhocs
        ' and add those to the adhoc list too.

        Dim pitemsComputeMethods As New SortedList

        Try

            ' A missing name or file ends the import before any control is cleared.
            If FileName Is Nothing Then
                ed_WriteMessage("Could not open attributes database, file name not specified.")
                Main.Log.[Error]("Could not open attributes database, file name not specified.")
                Exit Sub
            End If

            Dim fInfo As FileInfo = New FileInfo(FileName)
            If Not fInfo.Exists Then
                ed_WriteMessage("Could not load attributes database, not found " & FileName & ".")
                Main.Log.[Error]("Could not load attributes database, not found " & FileName)
                Exit Sub
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed_WriteMessage("Error. The reason is """ + ex.Message + """.")
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            ed_WriteMessage("Error. The reason is """ + ex.Message + """.")
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Main.Log.Info("Loading application treeview and listview controls.")

        ' Paired with ResumeLayout(False) at the end of the method.
        lvPayitems.SuspendLayout()

        If _update Then
            ' remove nodes already in treeview
            Try
                While tvPayitems.Nodes.Count > 0
                    For Each tnode As TreeNode In tvPayitems.Nodes
                        If tnode IsNot Nothing Then
                            tnode.Remove()
                            Exit For
                        End If
                    Next
                    tvPayitems.Refresh()
                End While
            Catch ex As Exception
                Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
            End Try
        End If

        ' Read the file and display it line by line.
        Try
            ' Clears both views even when _update skipped the node-by-node removal.
            tvPayitems.Nodes.Clear()
            lvPayitems.Items.Clear()

            Using sr As New StreamReader(FileName)
                Dim tn As New TreeNode

                ' Nodes(level) holds the most recent category at each level, so a level-N category
                ' is added under Nodes(N-1). "1:Roadway" grows the array to slots 0 to 2 and fills
                ' Nodes(1); "2:Drainage" is added under Roadway and stored in Nodes(2); "3:..."
                ' grows the array to slots 0 to 4.
                Dim Nodes(0) As TreeNode
                Dim index As Integer = 1
                PayitemsAutoComplete = New AutoCompleteStringCollection
                TextFilterAutoComplete = New AutoCompleteStringCollection
                colPayItems = New Collection
                sufPayItems = New Collection

                Dim line As String = ""
                ' The loop also runs while line is "#EOD#". When the item reader stops on a final
                ' level line, that line is buffered inside ReadLine even though Peek reports the
                ' end, and this extra pass processes it.
                While sr.Peek() <> -1 OrElse line = "#EOD#"

                    line = ReadLine(sr)
                    ' Only lines with a single-digit level prefix are handled. "2:Drainage"
                    ' qualifies, while "12:X" and lines without a colon in second place are
                    ' skipped here.
                    If InStr(line, ":", CompareMethod.Text) = 2 Then

                        Dim x() As String = Split(line, ":")
                        ' Rejoins a value containing one colon: "3:item=a:b" keeps "item=a:b" as
                        ' the value.
                        If x.Length > 2 Then
                            x(1) = x(1) & ":" & x(2)
                        End If

                        index = CInt(x(0))
                        Dim Value As String = x(1).Trim


                        ' Level 1 creates a root node. At the root its full path equals its text,
                        ' so the node's Name and the row's key are both the title.
                        If index = 1 Then
                            ' we now have a new treenode
                            ' first add it to the treeview
                            tn = tvPayitems.Nodes.Add(Value)
                            tn.ImageIndex = 0
                            tn.Name = tn.FullPath

                            If index > Nodes.Count - 1 Then
                                ReDim Preserve Nodes(index + 1)
                            End If

                            tn.Tag = New Collection


                            Nodes(index) = tn

                            ' now add it to the listview
                            Dim lvItem As New ListViewItem(tn.Text, tn.ImageIndex)
                            lvItem.SubItems.Add(tn.FullPath)
                            lvItem.Name = tn.FullPath

                            lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                            lvItem.BackColor = BackColorNormal
                            lvItem.Tag = tn
                            lvPayitems.Items.Add(lvItem)
                        Else

                            If x.Count > 1 Then
                                ' A value containing "=" is a key=value entry; without one it is a
                                ' category title, handled in the Else branch.
                                x = Split(Value, "=")
                                If x.Count > 1 Then

                                    Dim Key As String = Trim(x(0))
                                    Value = Trim(x(1))

                                    Select Case Key.ToLower
                                        ' Starts a pay item. The item reader below consumes its
                                        ' attribute lines, and its row is attached to tn, the
                                        ' category created most recently.
                                        Case "item"
                                            ' start a new payitem here
                                            Dim ea As New EntityAttributes(True)

                                            Dim cfm As New ComputeMethodObject
                                            ea.PayItem = Value

                                            Dim lvItem As New ListViewItem(ea.PayItem)

                                            ' ReadLine with Item set returns "#EOD#" when it
                                            ' reaches the next level line and keeps that line for
                                            ' the outer loop. Lines without "=" are skipped.
                                            While sr.Peek() <> -1
                                                line = ReadLine(sr, True)
                                                If line = "#EOD#" Then
                                                    Exit While
                                                End If


                                                x = Split(line, "=")
                                                If x.Count > 1 Then
                                                    Key = Trim(x(0))
                                                    Value = x(1)
                                                    Select Case Key.ToLower
                                                        Case "description"
                                                            CleanupPayitemDescription(Value)

                                                        Case "attribute"

                                                            ' For pay items whose ID, without spaces, is not
                                                            ' numeric, a normalised attribute longer than four
                                                            ' characters becomes the pay item, and its
                                                            ' ComputeMethodType is set to "3".
                                                            If Not IsNumeric(ea.PayItem.Replace(" ", "")) Then
                                                                Dim newitem As String = Trim(PayitemNormalizeCore.NormalizePayItem.Normalize(RemoveNonCodeLetters(Value)))
                                                                If newitem <> "" And newitem.Length > 4 Then
                                                                    ea.PayItem = newitem
                                                                    ea.ComputeMethodType = "3"
                                                                End If
                                                            End If
                                                        Case "computemethod"

                                                            ' key = computemethod
                                                            ' value = ComputeMethod No.,formula
                                                            ' retrieve the compute method type, the unit and the formula,
                                                            ' then translate the formula into its Civil 3D equivalent.

                                                            cfm.Flag = True

                                                            ' The line was split on "=", so Value holds only the
                                                            ' text between the first and second "=".
                                                            ' "computemethod=2,LF=length*2" gives Value "2,LF",
                                                            ' method 2 (Equation), FormulaIn "LF" and unit "LF".
                                                            ' A non-numeric first field leaves the method at
                                                            ' Standard.
                                                            Dim CMs As String = Value.Split(",")(0)
                                                            If IsNumber(CMs) Then
                                                                cfm.Method = Val(CMs)
                                                            End If
                                                            ea.ImportAttribute("ComputeMethodType", cfm.Method)

                                                            cfm.FormulaIn = Value.Split(",")(1)

                                                            Dim tTest As Char() = CType(":=", Char())

                                                            ' A two-character formula is taken whole as the
                                                            ' unit. Otherwise the unit is the text before the
                                                            ' first ":" or "=", so "SY:thickness" gives "SY".
                                                            If cfm.FormulaIn.Length = 2 Then
                                                                cfm.Unit = cfm.FormulaIn
                                                            Else
                                                                cfm.Unit = cfm.FormulaIn.Split(tTest)(0)
                                                            End If

                                                            ' For an Equation line with exactly one extra "="
                                                            ' part, the formula is built from the unit and the
                                                            ' lower-cased text after the second "=", with "lift"
                                                            ' renamed. "computemethod=2,SY=lift*area" gives
                                                            ' "SY=thickness*area". All other forms are
                                                            ' translated from FormulaIn, with square brackets
                                                            ' turned into parentheses.
                                                            If cfm.Method = ComputeMethodEnum.Equation Then
                                                                If x.Length = 3 Then
                                                                    cfm.FormulaOut = cfm.Unit & "=" & x(2).ToLower.Replace("lift", "thickness")
                                                                Else
                                                                    ' translate GEOPAK sp_functions into their Civil 3D equivalents.
                                                                    cfm.FormulaOut = GEOPayItems.TranslateComputeMethod(cfm.FormulaIn).Replace("[", "(").Replace("]", ")")
                                                                End If
                                                            Else
                                                                cfm.FormulaOut = GEOPayItems.TranslateComputeMethod(cfm.FormulaIn).Replace("[", "(").Replace("]", ")")
                                                            End If

                                                            Value = Trim(cfm.FormulaOut)

                                                            ' Only the first non-empty compute method per pay
                                                            ' item is kept, for reuse by later items with the
                                                            ' same ID that have no line of their own.
                                                            If Value <> "" Then
                                                                If Not pitemsComputeMethods.Contains(ea.PayItem) Then
                                                                    pitemsComputeMethods.Add(ea.PayItem, cfm)
                                                                End If
                                                            End If

                                                        Case "placement"
                                                            ' Only the first comma field of a placement goes to
                                                            ' the filter autocomplete and into the attribute.
                                                            Value = Trim(Split(x(1), ",")(0))
                                                            If Not TextFilterAutoComplete.Contains(Value) Then
                                                                TextFilterAutoComplete.Add(Value)
                                                            End If
                                                        Case Else

                                                            ' Restores "=" signs inside the value: "label=A=B"
                                                            ' splits into three parts and is rebuilt as "A=B".
                                                            If x.Count > 2 Then
                                                                ' compute method has "=" as part of equation.
                                                                For i As Integer = 2 To x.Count - 1
                                                                    Value &= "=" & x(i)
                                                                Next
                                                            End If
                                                    End Select
                                                    ea.ImportAttribute(Key, Trim(Value))

                                                Else

                                                    Continue While

                                                End If
                                            End While

                                            ' if no computemethod attribute is present, get one from pitemcm list
                                            If Not cfm.Flag Then
                                                ' Borrows the earlier item's ComputeMethodObject.
                                                ' Its Flag is True, so the adhoc step below runs for
                                                ' this item as well.
                                                If pitemsComputeMethods.Contains(ea.PayItem) Then
                                                    cfm = pitemsComputeMethods(ea.PayItem)
                                                    ea.ComputeMethodType = cfm.Method
                                                End If
                                            End If

                                            If cfm.Flag Then
                                                ' Adds an adhoc for every name in the translated
                                                ' formula that the item lacks, taking values from
                                                ' FormulaIn fields or defaults.
                                                AddMissingAdhocs(ea, cfm)
                                            End If

                                            ' An Adhoc-type method whose translation came out
                                            ' empty gets its compute method rebuilt from the
                                            ' item's own adhocs.
                                            If cfm.FormulaOut = "" Then
                                                If cfm.Flag Then
                                                    If cfm.Method = ComputeMethodEnum.Adhoc Then
                                                        AddMissingFormula(ea)
                                                    End If
                                                End If
                                            End If

                                            ' The unit comes from the compute method line first,
                                            ' then from the item's own Unit attribute.
                                            Dim unitz As String = Trim(cfm.Unit).ToUpper
                                            Dim strAdhoc As Boolean = False

                                            If unitz = "" Then unitz = Trim(ea.Unit).ToUpper


                                            If unitz <> "" Then

                                                ' The unit already counts as present when an adhoc
                                                ' is named after it, or when an adhoc named after
                                                ' the pay item has the unit as its value.
                                                If ea.Adhocs IsNot Nothing Then
                                                    ' if adhoc with units name is already present, don't add it
                                                    For Each ahx As EntityAttributes.Adhoc In ea.Adhocs
                                                        If ahx IsNot Nothing Then
                                                            If Trim(Unquote(ahx.Name)).ToUpper = unitz Then
                                                                strAdhoc = True
                                                                Exit For
                                                            Else
                                                                If Trim(Unquote(ahx.Name)) = ea.PayItem Then
                                                                    If Trim(Unquote(ahx.Value)).ToUpper = unitz Then
                                                                        strAdhoc = True
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next

                                                End If

                                                If Not strAdhoc Then
                                                    ' Adds the missing unit adhoc under the upper-cased
                                                    ' unit name, with unit type.
                                                    ea.AddAdhocs(New EntityAttributes.Adhoc(unitz, EntityAttributes.Adhoc.AttributeType.unit, "1", "0", True))
                                                End If

                                                If Trim(cfm.BaseFormula) <> "" Then
                                                    ' Wraps the base formula so a positive unit value
                                                    ' overrides it. Unit "LF" with BaseFormula
                                                    ' "length*2" gives
                                                    ' "LF=IF(LF>0,LF*QF,(length*2)*QF)".
                                                    ea.ComputeMethod = cfm.Unit & "=IF(" & cfm.Unit & ">0," & cfm.Unit & "*QF,(" & cfm.BaseFormula & ")*QF)"
                                                End If

                                                ' Scans the rewritten compute method so any term it
                                                ' names that still has no adhoc gets a hidden one.
                                                ' The result is not needed.
                                                If AddMissingAdhocs(ea, ea.ComputeMethod) Then
                                                End If

                                            End If

                                            ' Links the item to the category it was read under.
                                            ' ImportAECPayitemDatabase relies on NodeOriginal when
                                            ' it queues nodes for updating.
                                            ea.NodeOriginal = tn
                                            lvItem.Tag = ea
                                            lvItem.SubItems.Clear()
                                            lvItem.ForeColor = ForeColorSubdued
                                            lvItem.BackColor = BackColorNormal
                                            lvItem.Text = ea.PayItem.ToString
                                            lvItem.UseItemStyleForSubItems = False

                                            ' Columns one to four show attribute values 1 to 4, in
                                            ' the subdued colour used for items not yet matched
                                            ' with AEC data.
                                            For i As Integer = 1 To 4

                                                lvItem.SubItems.Add(ea.Attributes(i).Value)

                                                lvItem.SubItems(i).BackColor = BackColorData
                                                lvItem.SubItems(i).ForeColor = ForeColorSubdued

                                            Next

                                            lvItem.ImageIndex = SetIcon(ea)

                                            lvPayitems.Items.Add(lvItem)

                                            ' for lvItem_Click
                                            CType(lvItem.Tag, EntityAttributes).ListViewItemOriginal = lvItem

                                            ' Adding the row to the category's Tag collection is
                                            ' what marks that category as non-empty for
                                            ' RecurseTreeIdentify.
                                            CType(tn.Tag, Collection).Add(lvItem)

                                            Try
                                                Dim TextFilterText As String = Trim(ea.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", "")
                                                Dim textarray As String() = Split(TextFilterText, " ")
                                                For Each word In textarray
                                                    If Not TextFilterAutoComplete.Contains(word) Then
                                                        TextFilterAutoComplete.Add(word)
                                                    End If
                                                Next
                                            Catch ex As Exception
                                            End Try

                                            ' An item ending in a letter has it stripped and is
                                            ' parked in sufPayItems instead of being registered
                                            ' for search and colPayItems. Its row stays until
                                            ' ImportAECPayitemDatabase removes it after matching
                                            ' AEC items against the stripped ID.
                                            If Not PayitemSuffix(ea) Then
                                                PayitemsAutoComplete.Add(lvItem.Text)

                                                Try
                                                    If Not colPayItems.Contains(lvItem.Text) Then
                                                        Dim itemList As New List(Of ListViewItem)
                                                        itemList.Add(lvItem)
                                                        colPayItems.Add(itemList, lvItem.Text)
                                                    Else
                                                        Dim itemList As List(Of ListViewItem) = colPayItems(lvItem.Text)
                                                        If itemList Is Nothing Then
                                                            itemList = New List(Of ListViewItem)
                                                        End If
                                                        itemList.Add(lvItem)
                                                    End If
                                                Catch ex As Exception
                                                    Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                                                End Try


                                            End If

                                        Case "dgn_attribute"
                                        Case "template"
                                    End Select

                                    Continue While


                                Else

                                    tn = Nodes(index - 1).Nodes.Add(x(0))
                                    tn.ImageIndex = 0

                                    If index > Nodes.Count - 1 Then
                                        ReDim Preserve Nodes(index + 1)
                                    End If

                                    tn.Name = tn.FullPath

                                    tn.Tag = New Collection
                                    Nodes(index) = tn
                                    Dim lvItem As New ListViewItem(tn.Text, tn.ImageIndex)

                                    lvItem.BackColor = BackColorNormal
                                    lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                                    lvItem.SubItems.Add(tn.FullPath)
                                    lvItem.Name = tn.FullPath

                                    lvItem.Tag = tn
                                    lvPayitems.Items.Add(lvItem)

                                End If
                            End If

                        End If

                    End If

                End While
            End Using
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        ' Check boxes are switched on so Checked can mark nodes. Every node with pay items is
        ' checked along with its ancestors, the unchecked ones are collected, their category rows
        ' and nodes are removed, and the check boxes are switched off again.
        tvPayitems.CheckBoxes = True
        rNodes = New List(Of TreeNode)
        RecurseTreeIdentify(tvPayitems.Nodes)

        getTreeNodesPurgeList(tvPayitems.Nodes)

        ' purge all nodes which have not been identified.
        Try
            ' Only category rows, which are tagged with a TreeNode, are examined; pay item rows
            ' carry EntityAttributes and are left alone.
            For Each lvItem As ListViewItem In lvPayitems.Items
                ' if listview item is categoryless leave it alone. 
                ' it is protected above in getTreeNodesPurgeList
                Dim tnode As TreeNode = TryCast(lvItem.Tag, TreeNode)

                If Not tnode Is Nothing Then
                    If Not tnode.Checked Then
                        ' if its not attached to a checked treenode remove it.
                        lvItem.Remove()
                    End If
                End If

            Next
            ' rNodes is in post-order, so children are removed before their parents.
            For Each tnode As TreeNode In rNodes
                tnode.Remove()
            Next
            tvPayitems.CheckBoxes = False
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        lvPayitems.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Makes two passes over numeric pay item rows before the AEC root row. The first records items
    ''' with fourth-column text and deletes a row when the next row has the same text, a second
    ''' column that begins with this row's, the same third column, and a fourth column that is blank
    ''' here or equal. The second pass deletes rows with a blank fifth column, and
    ''' blank-fourth-column rows whose pay item was recorded.
    ''' </summary>
    Private Sub RemoveComputationalPayItems()

        slPayItemsWithBlocks = New SortedList

        Dim s As String = ""

        Try
            For Each lvItem As ListViewItem In lvPayitems.Items

                ' Every row after the AEC root row belongs to the AEC subtree, which these passes
                ' leave untouched.
                If lvItem.Text = FDOTAECCategoryTitle Then
                    Exit For
                End If

                ' Spaces are removed before the numeric test: "0101 1" tests as "01011" and
                ' passes, while "0101 1A" fails.
                If IsNumeric(Trim(lvItem.Text).Replace(" ", "")) Then

                    s = Trim(lvItem.SubItems(3).Text)
                    If s <> "" Then
                        If Not slPayItemsWithBlocks.Contains(lvItem.Text) Then
                            slPayItemsWithBlocks.Add(lvItem.Text, s)
                        End If
                    End If

                    ' remove EM verions of AEC compute payitems 
                    ' where they both have the same unit and display texts and only the 
                    ' compute methods differ with code identifier behind the unit.
                    ' also remove compute displayonly versions where the AEC version is present
                    Dim nIdx As Integer = lvItem.Index + 1

                    If nIdx < lvPayitems.Items.Count Then
                        Dim lvItemNext As ListViewItem = lvPayitems.Items(nIdx)

                        If lvItemNext.Text = lvItem.Text Then

                            ' unit compare
                            If InStr(lvItemNext.SubItems(1).Text, lvItem.SubItems(1).Text, CompareMethod.Text) = 1 Then

                                ' displaytext compare
                                If lvItemNext.SubItems(2).Text = lvItem.SubItems(2).Text Then

                                    ' Or evaluates both sides, so both columns are read even when
                                    ' the first test already holds.
                                    If Trim(lvItem.SubItems(3).Text) = "" _
                                        Or lvItemNext.SubItems(3).Text = lvItem.SubItems(3).Text Then

                                        frmMain.DeleteListItem(lvItem)

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        Try
            For Each lvItem As ListViewItem In lvPayitems.Items

                If lvItem.Text = FDOTAECCategoryTitle Then
                    Exit For
                End If

                If IsNumeric(Trim(lvItem.Text).Replace(" ", "")) Then
                    ' get rid of all station only paym entries
                    If Trim(lvItem.SubItems(4).Text) = "" Then
                        frmMain.DeleteListItem(lvItem)
                    Else
                        If Trim(lvItem.SubItems(3).Text) = "" Then
                            ' description only payitems
                            If slPayItemsWithBlocks.Contains(lvItem.Text) Then
                                ' any EM description only version that has an AEC counter part, delete it.
                                frmMain.DeleteListItem(lvItem)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True and moves the item into sufPayItems when its pay item starts with a digit and
    ''' ends with a letter, cutting it at the first letter: "0101 1A" becomes "0101 1". An empty pay
    ''' item makes Chars(0) throw; this is logged and the result is False.
    ''' </summary>
    Private Function PayitemSuffix(ByVal ea As EntityAttributes) As Boolean
        Try
            If Char.IsDigit(ea.PayItem.Chars(0)) AndAlso Char.IsLetter(ea.PayItem.Chars(Len(ea.PayItem) - 1)) Then
                Dim s As String = ""
                For Each c In ea.PayItem
                    If Not Char.IsLetter(c) Then
                        s &= c
                    Else
                        Exit For
                    End If
                Next
                If s <> "" Then
                    ea.PayItem = s
                    sufPayItems.Add(ea)
                    Return True
                End If
            End If
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Collects unchecked nodes in post-order, children before their parent, so removing them in
    ''' list order empties a branch from the leaves up.
    ''' </summary>
    Private Sub getTreeNodesPurgeList(ByVal tnodes As TreeNodeCollection)

        Try
            For Each treeNode As TreeNode In tnodes
                getTreeNodesPurgeList(treeNode.Nodes)
                ' have to remove leaf treenodes first - second pass for exposed parent leaves
                If Not treeNode.Checked Then
                    rNodes.Add(treeNode)
                End If
            Next
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Walks up to the root, checking each ancestor, so a category with pay items keeps its whole
    ''' path.
    ''' </summary>
    Private Sub CheckParent(ByVal cNode As TreeNode)

        While cNode.Parent IsNot Nothing
            cNode.Parent.Checked = True
            cNode = cNode.Parent
        End While

    End Sub

    ''' <summary>
    ''' Visits children first, then checks any node whose Tag collection has rows, together with its
    ''' ancestors. A node with a Nothing or empty Tag stays unchecked unless some descendant has
    ''' rows.
    ''' </summary>
    Private Sub RecurseTreeIdentify(ByVal tnodes As TreeNodeCollection)

        Try
            For Each treeNode As TreeNode In tnodes
                RecurseTreeIdentify(treeNode.Nodes)
                Dim _collection As Microsoft.VisualBasic.Collection = TryCast(treeNode.Tag, Microsoft.VisualBasic.Collection)
                If _collection IsNot Nothing AndAlso _collection.Count > 0 Then
                    treeNode.Checked = True
                    ' set the parent
                    CheckParent(treeNode)
                End If
            Next
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Looks only at adhocs named exactly as the pay item. A unit-type one supplies the unit, and a
    ''' formula-type one supplies the formula. As soon as both are set, the compute method becomes
    ''' the formula value, "=" and the unit value, passed through Unquote. Otherwise it is left
    ''' unchanged.
    ''' </summary>
    Private Sub AddMissingFormula(ByVal ea As EntityAttributes)
        ' after going through the compute method translator, the formula is blank
        ' get the formula from the adhocs
        Try
            If ea.Adhocs IsNot Nothing Then
                Dim formula As String = ""
                Dim unitz As String = ""

                For Each adhoc As EntityAttributes.Adhoc In ea.Adhocs
                    If adhoc.Name = ea.PayItem Then
                        Select Case adhoc.Type
                            Case EntityAttributes.Adhoc.AttributeType.length
                            Case EntityAttributes.Adhoc.AttributeType.unit
                                unitz = adhoc.Value
                            Case EntityAttributes.Adhoc.AttributeType.blockname
                            Case EntityAttributes.Adhoc.AttributeType.label
                            Case EntityAttributes.Adhoc.AttributeType.formula
                                formula = adhoc.Value
                            Case EntityAttributes.Adhoc.AttributeType.unknown
                        End Select
                    End If
                    If unitz <> "" AndAlso formula <> "" Then
                        ea.ComputeMethod = Unquote(formula & "=" & unitz)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Tokenises the text between the first and second "=" on * / - + ( ) [ ] , and &gt;. It skips
    ''' "if", "qf", numbers and tokens containing "element_", and adds a hidden, locked adhoc with
    ''' value "1" for each token no existing adhoc covers. "LF=IF(LF&gt;0,LF*QF,(length*2)*QF)"
    ''' yields the candidates "lf" and "length". Returns True when at least one adhoc was added.
    ''' </summary>
    Private Function AddMissingAdhocs(ByVal ea As EntityAttributes, ByVal ComputeMethod As String) As Boolean

        ' the entitattributes object should have an Adhocs array that is invariably up to date.
        ' it is created from the pi attribute strings only.
        ' sometimes the adhocs in the computemethod are not in the .ea.Adhocs array
        ' this routine adds the missing adhocs to the Adhocs array.

        AddMissingAdhocs = False

        Try
            If InStr(ComputeMethod, "=", CompareMethod.Text) > 0 Then
                ' Parse the formula after "="
                Dim x() As String
                Dim breaks As Char() = CType("*/-+()[],>", Char())
                Dim hasAdhoc As Boolean = False
                x = ComputeMethod.Split("=")
                x = x(1).Split(breaks, StringSplitOptions.RemoveEmptyEntries)
                Dim ah As EntityAttributes.Adhoc
                For Each sh As String In x
                    sh = Trim(sh).ToLower
                    If Not (sh = "if") AndAlso Not (sh = "qf") Then
                        If InStr(sh, "element_", CompareMethod.Text) < 1 Then
                            If Not IsNumeric(sh) Then
                                hasAdhoc = False
                                If ea.Adhocs IsNot Nothing Then
                                    For Each ah In ea.Adhocs
                                        If ah IsNot Nothing Then
                                            Select Case ah.Type
                                                ' A length or unit adhoc covers a token by its
                                                ' unquoted name. A formula adhoc covers it by its
                                                ' unquoted value, or whenever its value contains the
                                                ' item's unit followed by ":".
                                                Case EntityAttributes.Adhoc.AttributeType.length, EntityAttributes.Adhoc.AttributeType.unit
                                                    If Unquote(ah.Name).ToLower = sh Then
                                                        hasAdhoc = True
                                                        Exit For
                                                    End If
                                                Case EntityAttributes.Adhoc.AttributeType.formula
                                                    If Unquote(ah.Value).ToLower = sh Then
                                                        hasAdhoc = True
                                                        Exit For
                                                    End If
                                                    If InStr(ah.Value, ea.Unit & ":", CompareMethod.Text) > 0 Then
                                                        hasAdhoc = True
                                                        Exit For
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                                If Not hasAdhoc Then
                                    ah = New EntityAttributes.Adhoc
                                    ah.Name = Quote(sh)
                                    ah.Type = EntityAttributes.Adhoc.getAHType(ah.Name)
                                    ah.Locked = "1"
                                    ah.Value = "1"
                                    ah.Hidden = True
                                    AddMissingAdhocs = True
                                    ea.AddAdhocs(ah)
                                End If
                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Function

    ''' <summary>
    ''' Same scan as the string overload, but on FormulaOut, without "," and "&gt;" as breaks,
    ''' without skipping "if" and "qf", and without the unit-colon test. Adhocs added here are not
    ''' hidden, and their values depend on the compute method type.
    ''' </summary>
    Private Sub AddMissingAdhocs(ByVal ea As EntityAttributes, ByVal cmo As ComputeMethodObject)

        ' the entitattributes object should have an Adhocs array that is invariably up to date.
        ' it is created from the pi attribute strings only.
        ' sometimes the adhocs in the computemethod are not in the .ea.Adhocs array
        ' this routine adds the missing adhocs to the Adhocs array.

        Try
            If InStr(cmo.FormulaOut, "=", CompareMethod.Text) > 0 Then
                ' Parse the formula after "="
                Dim x() As String
                Dim breaks As Char() = CType("*/-+()[]", Char())
                Dim hasAdhoc As Boolean = False
                Dim ah As EntityAttributes.Adhoc
                Dim iCount As Integer = 0
                x = cmo.FormulaOut.Split("=")
                x = x(1).Split(breaks, StringSplitOptions.RemoveEmptyEntries)
                iCount = 0
                For Each sh As String In x
                    sh = Trim(sh).ToLower
                    If InStr(sh, "element_", CompareMethod.Text) < 1 Then
                        If Not IsNumeric(sh) Then
                            hasAdhoc = False
                            If ea.Adhocs IsNot Nothing Then
                                For Each ah In ea.Adhocs
                                    If ah IsNot Nothing Then
                                        Select Case ah.Type
                                            Case EntityAttributes.Adhoc.AttributeType.length, EntityAttributes.Adhoc.AttributeType.unit
                                                If Unquote(ah.Name).ToLower = sh Then
                                                    hasAdhoc = True
                                                    Exit For
                                                End If
                                            Case EntityAttributes.Adhoc.AttributeType.formula
                                                If Unquote(ah.Value).ToLower = sh Then
                                                    hasAdhoc = True
                                                    Exit For
                                                End If
                                        End Select
                                    End If
                                Next
                            End If
                            If Not hasAdhoc Then
                                iCount += 1
                                ah = New EntityAttributes.Adhoc
                                ah.Name = Quote(sh)
                                ah.Type = EntityAttributes.Adhoc.getAHType(ah.Name)
                                ah.Locked = "1"
                                ah.Value = "1"
                                ' For Standard methods, the n-th missing token takes field n of
                                ' FormulaIn split on ":". With "SY:6:12", the first takes "6", the
                                ' second "12", and a third keeps "1" because the index is out of
                                ' range and the exception is swallowed.
                                If cmo.Method = ComputeMethodEnum.Standard Then
                                    Try
                                        ah.Value = cmo.FormulaIn.Split(":")(iCount)
                                    Catch
                                    End Try
                                    ah.Locked = "1"
                                Else
                                    ' Other methods give weight the value "110", and thickness,
                                    ' volume and every other name "1".
                                    Select Case sh
                                        Case "weight"
                                            ah.Value = "110"
                                        Case "thickness"
                                            ah.Value = "1"
                                        Case "volume"
                                            ah.Value = "1"
                                    End Select
                                End If
                                ea.AddAdhocs(ah)
                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Appends the AEC root after every existing root node and builds its categories from the rule
    ''' elements. Each leaf category takes the AEC items in its range, and what is left goes under
    ''' "Uncategorized". Suffixed source rows are then removed, the duplicate passes run, and the
    ''' nodes collected in NodesNeedUpdating are refreshed even after an exception.
    ''' </summary>
    Private Sub ImportAECPayitemDatabase()

        ' add the AEC Merge payitems to the main tvPayitems in their own root category.
        ' categories come from the categorization rules, e.g.
        '    <category title="Fundamental Costs" start="0200" end="0810">
        '      <category title="Construction Equipment" start="0300" end="0310" />

        lvPayitems.SuspendLayout()
        ' A new list each run; the suffix cleanup below queues the nodes whose rows changed.
        frmMain.NodesNeedUpdating = New List(Of TreeNode)

        Try

            ' add AEC categories
            Dim ic As payItemCategorizationRulesCategories
            Dim tn As TreeNode
            Dim ptn As TreeNode

            ' add AEC root category node to tv
            ptn = tvPayitems.Nodes.Add(FDOTAECCategoryTitle)
            ptn.ImageIndex = 0
            ptn.Name = FDOTAECCategoryTitle
            Dim lvItem As New ListViewItem(ptn.Text, ptn.ImageIndex)
            lvItem.SubItems.Add(ptn.FullPath)
            lvItem.Name = ptn.FullPath
            lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvItem.BackColor = BackColorNormal
            lvItem.Tag = ptn
            lvPayitems.Items.Add(lvItem)

            slAECPayitems = New SortedList

            For Each item As AECPayItems.PayItem In pitemsAEC.Items
                Try
                    ' SortedList.Add throws on a duplicate key, so only the first AEC record per
                    ' ID is indexed and each duplicate is logged as a warning.
                    slAECPayitems.Add(item.PayItemID.ID, item)
                Catch ex As Exception
                    Main.Log.Warn($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                End Try

            Next

            ' iterate the categories, adding categories and the payitems within them
            For Each categoryItem As Object In AECCategories.Items
                ' Only elements of exactly this type carry categories; any other rule element is
                ' skipped.
                If categoryItem.GetType Is GetType(payItemCategorizationRulesCategories) Then
                    ic = categoryItem
                    For Each cat As category In ic.category
                        ' add the category
                        tn = ptn.Nodes.Add(cat.title)

                        tn.ImageIndex = 0
                        tn.Name = cat.description
                        tn.Tag = New Collection

                        lvItem = New ListViewItem(tn.Text, tn.ImageIndex)
                        lvItem.SubItems.Add(cat.description)
                        lvItem.Name = tn.FullPath
                        lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                        lvItem.BackColor = BackColorNormal
                        lvItem.Tag = tn

                        lvPayitems.Items.Add(lvItem)

                        ' first check for subcategories, if subcategories add them and their payitems
                        If cat.category1 IsNot Nothing Then
                            ' add the subcategory
                            RecurseSubCategories(cat, tn)
                        Else
                            ' Only leaf categories receive pay items, by ID range. A category with
                            ' subcategories gets none directly.
                            ProcessCategoryPayitems(tn, cat.start, cat.end)
                        End If

                    Next
                End If
            Next

            ' add uncategorizable payitems to Uncategorized category
            tn = ptn.Nodes.Add("Uncategorized")
            tn.ImageIndex = 0
            tn.Name = "Uncategorized"
            tn.Tag = New Collection

            lvItem = New ListViewItem(tn.Text, tn.ImageIndex)
            lvItem.BackColor = BackColorNormal
            lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvItem.SubItems.Add("Uncategorized")
            lvItem.Name = tn.FullPath
            lvItem.Tag = tn
            lvPayitems.Items.Add(lvItem)

            ' The derived prefix always falls between 0 and 9999, unparsable IDs giving 0, so
            ' every item not already marked Found lands here.
            ProcessCategoryPayitems(tn, "0000", "9999")

            ' remove the stragglers so they don't appear in search results
            For Each item In sufPayItems
                ' Removes the original row of each suffixed item so it does not appear in
                ' searches, and queues its category node once for UpdateTreeNodes.
                CType(item, EntityAttributes).ListViewItemOriginal.Remove()

                ' changing the description, need to update this node
                If Not frmMain.NodesNeedUpdating.Contains(CType(item, EntityAttributes).NodeOriginal) Then

                    frmMain.NodesNeedUpdating.Add(CType(item, EntityAttributes).NodeOriginal)

                End If

            Next

            ' Runs after every AEC row has been added, so both of its passes see the complete
            ' list.
            RemoveComputationalPayItems()

        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        frmMain.UpdateTreeNodes(frmMain.NodesNeedUpdating)

        lvPayitems.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Mirrors the top-level category handling at every depth: each subcategory gets a node and an
    ''' italic row, then either recurses or takes its range of pay items.
    ''' </summary>
    Private Sub RecurseSubCategories(ByVal cat As category, ByVal tn As TreeNode)

        Dim ptn As TreeNode
        Dim lvItem As ListViewItem

        For Each subcat As category In cat.category1

            ptn = tn.Nodes.Add(subcat.title)

            ptn.ImageIndex = 0
            ptn.Name = subcat.description
            ptn.Tag = New Collection

            lvItem = New ListViewItem(ptn.Text, ptn.ImageIndex)
            lvItem.SubItems.Add(subcat.description)
            lvItem.Name = ptn.FullPath
            lvItem.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvItem.BackColor = BackColorNormal
            lvItem.Tag = ptn
            lvPayitems.Items.Add(lvItem)

            If subcat.category1 IsNot Nothing Then

                RecurseSubCategories(subcat, ptn)

            Else

                ProcessCategoryPayitems(ptn, subcat.start, subcat.end)

            End If

        Next
    End Sub

    ''' <summary>
    ''' Adds to tn every AEC item not yet marked Found whose derived prefix lies in start..end; a
    ''' blank end means the single value start. A matched item is marked Found so later categories
    ''' skip it. It is then paired with loaded rows by exact ID, or with suffixed items by a
    ''' shortened ID, or, failing both, added as a plain row.
    ''' </summary>
    Private Sub ProcessCategoryPayitems(ByVal tn As TreeNode, ByVal start As String, ByVal [end] As String)

        If [end] = "" Then
            [end] = start
        End If

        Dim e As Integer = CInt([end])
        Dim i As Integer = CInt(start)
        Dim tp As Integer = 0
        Dim itemOriginal As ListViewItem
        Dim itemAlternate As ListViewItem
        Dim peltelinPayItems As New Microsoft.VisualBasic.Collection
        Dim _list As List(Of ListViewItem)
        Dim si As Integer = 0

        For Each pia As AECPayItems.PayItem In pitemsAEC.Items

            ' tracks whether the AEC payitem was matched
            Dim itemFound = False

            If Not pia.Found Then
                tp = 0
                Try

                    ' manufacture a pi number to sort it into the correct category
                    If Val(Trim(pia.PayItemID.ID).Replace(" ", "")) > 0 Then
                        ' The prefix is built from the characters before the first space (or the
                        ' whole ID when there is none), capped at four. "0101 1" has its space at
                        ' position 5, so "0101" gives 101. "12 3" has its space at position 3, so
                        ' "12" gives 12. An ID whose Val is not positive gives 0.
                        si = InStr(pia.PayItemID.ID, " ", CompareMethod.Text)
                        If si = 0 Then
                            si = Len(pia.PayItemID.ID)
                        End If

                        If 1 < si And si < 4 Then
                            tp = CInt(Left(pia.PayItemID.ID, si - 1))
                        ElseIf Not (si < 4) Then
                            tp = CInt(Left(pia.PayItemID.ID, 4))
                        Else
                            tp = 0
                        End If
                    End If

                Catch
                    ' if it blows up, tp will be < start and will disqualify this entry for processing now.
                    tp = 0
                End Try

                ' CInt of the range strings compares numerically, so "0200".."0810" takes prefixes
                ' 200 to 810.
                If tp >= i And tp <= e Then
                    Try

                        pia.Found = True
                        Dim ea As EntityAttributes
                        Dim item As Object
                        ' Exact match on the ID. Each loaded row gets an AEC-side clone under tn,
                        ' linked both ways and recoloured from subdued to normal. The key is then
                        ' re-added holding Nothing, so a later AEC record with the same ID counts
                        ' as found but adds no row.
                        If colPayItems.Contains(pia.PayItemID.ID) Then

                            itemFound = True
                            If colPayItems.Item(pia.PayItemID.ID) IsNot Nothing Then
                                Try

                                    _list = colPayItems(pia.PayItemID.ID)
                                    For Each itemOriginal In _list

                                        itemAlternate = itemOriginal.Clone

                                        itemAlternate.Font = New Font("Segoe UI", 9, GraphicsUnit.Point)
                                        lvPayitems.Items.Add(itemAlternate)

                                        CType(itemAlternate.Tag, EntityAttributes).NodeAlternate = tn
                                        CType(itemAlternate.Tag, EntityAttributes).ListViewItemOriginal = itemOriginal
                                        CType(itemOriginal.Tag, EntityAttributes).ListViewItemAlternate = itemAlternate

                                        itemAlternate.ForeColor = ForeColorNormal
                                        itemAlternate.UseItemStyleForSubItems = False
                                        For x As Integer = 1 To 4
                                            itemAlternate.SubItems(x).BackColor = BackColorData
                                            itemAlternate.SubItems(x).ForeColor = ForeColorNormal
                                        Next


                                        itemOriginal.ForeColor = ForeColorNormal
                                        itemOriginal.UseItemStyleForSubItems = False
                                        For x As Integer = 1 To 4
                                            itemOriginal.SubItems(x).BackColor = BackColorData
                                            itemOriginal.SubItems(x).ForeColor = ForeColorNormal
                                        Next

                                        CType(tn.Tag, Microsoft.VisualBasic.Collection).Add(itemAlternate)

                                    Next
                                    colPayItems.Remove(pia.PayItemID.ID)
                                    colPayItems.Add(Nothing, pia.PayItemID.ID)
                                Catch ex As Exception

                                End Try

                            End If

                            ' get attributes for item
                            ea = New EntityAttributes(True)
                            If ea.Adhocs Is Nothing Then
                                If pia.AdhocGroup IsNot Nothing Then
                                    If pia.AdhocGroup.Adhocs IsNot Nothing Then
                                        Try
                                            For Each ahc As GEOPayItems.PayItem.AdhocClass In pia.AdhocGroup.Adhocs
                                                ea.AddAdhocs(New EntityAttributes.Adhoc(ahc.Name,
                                                                    EntityAttributes.Adhoc.getAHType(ahc.Name), "1",
                                                                    ahc.Value,
                                                                    (pia.UnitOfMeasure.units.ToLower = ahc.Name.ToLower) Or
                                                                    "qf" = ahc.Name.ToLower))
                                            Next

                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                                        Catch ex As Exception
                                            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                                        End Try
                                    End If
                                End If
                            End If
                        Else
                            ' Without an exact match, a numeric ID longer than three characters is
                            ' shortened by one, two and then three characters. Each normalised
                            ' result is compared with every suffixed item. "0101 1" tries "0101 ",
                            ' "0101" and "010", and a match on any of them creates rows.
                            If isNumber(pia.PayItemID.ID) Then
                                If Len(pia.PayItemID.ID) > 3 Then
                                    Dim code As String = pia.PayItemID.ID
                                    For d As Integer = 1 To 3
                                        code = Left(code, Len(code) - 1)
                                        For Each item In sufPayItems
                                            Dim iEa As EntityAttributes = TryCast(item, EntityAttributes)
                                            If iEa IsNot Nothing Then
                                                If iEa.PayItem = PayitemNormalizeCore.NormalizePayItem.Normalize(code) Then

                                                    itemFound = True

                                                    Dim eaDescription As String = iEa.Description

                                                    Dim piaDescription As String = CleanupPayitemDescription(pia.PayItemDescription)

                                                    ' The AEC description merges the two descriptions
                                                    ' into the text used by both new entries.
                                                    Dim desc As String = MergeDescriptions(eaDescription, piaDescription)

                                                    Dim ahea As EntityAttributes = iEa.Clone
                                                    Dim ror As EntityAttributes = iEa.Clone
                                                    ahea.PayItem = pia.PayItemID.ID
                                                    ror.PayItem = pia.PayItemID.ID
                                                    ahea.ImportAttribute("description", desc)
                                                    ror.ImportAttribute("description", desc)

                                                    Dim itemNewPELTELIN = CType(iEa.ListViewItemOriginal.Clone(), ListViewItem)
                                                    itemNewPELTELIN.Text = pia.PayItemID.ID
                                                    itemNewPELTELIN.SubItems(1).Text = ahea.Description

                                                    ' The source-side copy is inserted just before the
                                                    ' suffixed original row, which is removed later, so
                                                    ' it takes that row's place. The AEC-side copy is
                                                    ' appended to the end of the list.
                                                    lvPayitems.Items.Insert(iEa.ListViewItemOriginal.Index, itemNewPELTELIN)
                                                    itemNewPELTELIN.Tag = ahea
                                                    itemNewPELTELIN.Font = New Font("Segoe UI", 9, GraphicsUnit.Point)

                                                    Dim itemNewAEC = CType(iEa.ListViewItemOriginal.Clone(), ListViewItem)
                                                    itemNewAEC.Text = pia.PayItemID.ID
                                                    itemNewAEC.SubItems(1).Text = ror.Description
                                                    itemNewAEC.Font = New Font("Segoe UI", 9, GraphicsUnit.Point)
                                                    lvPayitems.Items.Add(itemNewAEC)
                                                    itemNewAEC.Tag = ror

                                                    ' The source copy keeps the suffixed item's original
                                                    ' node and points to the AEC copy as its alternate.
                                                    ' The AEC copy records tn as its alternate node, and
                                                    ' both of them name the source copy as their
                                                    ' original.
                                                    CType(itemNewPELTELIN.Tag, EntityAttributes).NodeOriginal = CType(iEa.ListViewItemOriginal.Tag, EntityAttributes).NodeOriginal

                                                    CType(itemNewPELTELIN.Tag, EntityAttributes).ListViewItemOriginal = itemNewPELTELIN
                                                    CType(itemNewPELTELIN.Tag, EntityAttributes).ListViewItemAlternate = itemNewAEC

                                                    CType(itemNewAEC.Tag, EntityAttributes).NodeAlternate = tn
                                                    CType(itemNewAEC.Tag, EntityAttributes).ListViewItemOriginal = itemNewPELTELIN
                                                    CType(itemNewAEC.Tag, EntityAttributes).ListViewItemAlternate = itemNewAEC

                                                    itemNewPELTELIN.ImageIndex = SetIcon(ahea)
                                                    itemNewAEC.ImageIndex = SetIcon(ror)

                                                    Dim cs As System.Drawing.Color = ForeColorNormal

                                                    itemNewPELTELIN.ForeColor = cs
                                                    itemNewPELTELIN.UseItemStyleForSubItems = False
                                                    For x As Integer = 1 To 4
                                                        itemNewPELTELIN.SubItems(x).BackColor = BackColorData
                                                        itemNewPELTELIN.SubItems(x).ForeColor = cs
                                                    Next


                                                    itemNewAEC.ForeColor = cs
                                                    itemNewAEC.UseItemStyleForSubItems = False
                                                    For x As Integer = 1 To 4
                                                        itemNewAEC.SubItems(x).BackColor = BackColorData
                                                        itemNewAEC.SubItems(x).ForeColor = cs
                                                    Next

                                                    ' Each copy joins its own category's Tag collection:
                                                    ' the AEC copy under tn, the source copy under the
                                                    ' original category.
                                                    CType(tn.Tag, Microsoft.VisualBasic.Collection).Add(itemNewAEC)
                                                    CType(CType(itemNewPELTELIN.Tag, EntityAttributes).NodeOriginal.Tag, Microsoft.VisualBasic.Collection).Add(itemNewPELTELIN)

                                                End If
                                            End If
                                        Next
                                    Next
                                End If
                            End If

                        End If

                        ' any payitems left over are added to this category with no other attributes applied
                        If Not itemFound Then

                            ' get attributes for item
                            ea = New EntityAttributes(True)

                            ea.ImportAttribute("description", CleanupPayitemDescription(pia.PayItemDescription))
                            ea.ImportAttribute("computemethod", Trim(pia.ComputeMethod))
                            Dim misc As New ListViewItem(pia.PayItemID.ID, SetIcon(ea))
                            ea.PayItem = pia.PayItemID.ID
                            ea.NodeOriginal = tn
                            misc.Tag = ea

                            Dim cs As System.Drawing.Color = ForeColorSubdued

                            misc.ForeColor = cs
                            ' changed back color to normal before adding subitems
                            misc.BackColor = BackColorNormal
                            If ea IsNot Nothing Then
                                misc.Text = ea.PayItem.ToString
                                misc.UseItemStyleForSubItems = False
                                For x As Integer = 1 To 4
                                    misc.SubItems.Add(ea.Attributes(x).Value)
                                    misc.SubItems(x).BackColor = BackColorData
                                    misc.SubItems(x).ForeColor = cs
                                Next
                            End If

                            CType(tn.Tag, Microsoft.VisualBasic.Collection).Add(misc)
                            lvPayitems.Items.Add(misc)
                            CType(misc.Tag, EntityAttributes).ListViewItemOriginal = misc
                            PayitemsAutoComplete.Add(misc.Text)

                            Try
                                Dim TextFilterText As String = Trim(ea.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", "")
                                Dim textarray As String() = Split(TextFilterText, " ")
                                For Each word In textarray
                                    If Not TextFilterAutoComplete.Contains(word) Then
                                        TextFilterAutoComplete.Add(word)
                                    End If
                                Next
                            Catch ex As Exception
                            End Try

                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                    Catch ex As Exception
                        Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only for the adhoc named after the item's unit (compared case-insensitively), with unit
    ''' type and locked "1". SetIcon uses this test to leave out the unit adhoc.
    ''' </summary>
    Private Function isUnitsAdhoc(ByVal ah As EntityAttributes.Adhoc, ByVal ea As EntityAttributes) As Boolean
        If Unquote(ah.Name) = ea.Unit Then
            If ah.Type = EntityAttributes.Adhoc.AttributeType.unit Then
                If Unquote(ah.Locked) = "1" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Any adhoc other than the locked unit adhoc selects an adhoc icon. An exception while
    ''' scanning, for example from a Nothing entry, falls back to the icons without adhocs.
    ''' </summary>
    Public Function SetIcon(ByVal ea As EntityAttributes) As ImageIcons

        Try
            If ea.Adhocs IsNot Nothing Then
                For Each adhoc In ea.Adhocs
                    If Not isUnitsAdhoc(adhoc, ea) Then
                        Return SetIcon(True, ea.ComputeMethod)
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        Catch ex As Exception
            Main.Log.[Error]($"Exception in: {System.Reflection.MethodBase.GetCurrentMethod().Name} Reason: {ex.Message}")
        End Try

        Return SetIcon(False, ea.ComputeMethod)

    End Function

    ''' <summary>
    ''' Combines two flags into four icons. A compute method counts when its trimmed text is
    ''' non-empty, and VB Trim of Nothing gives "", so a Nothing method counts as absent.
    ''' </summary>
    Private Function SetIcon(ByVal adhoc As Boolean, ByVal compute As String) As ImageIcons

        Dim blCM As Boolean = False

        If Trim(compute).Length > 0 Then
            blCM = True
        End If

        If adhoc And blCM = True Then
            Return ImageIcons.AdhocCompute
        ElseIf adhoc Then
            Return ImageIcons.AdhocOnly
        ElseIf blCM = True Then
            Return ImageIcons.ComputeMethodOnly
        Else
            Return ImageIcons.Display
        End If

    End Function

    ''' <summary>
    ''' Static locals keep the last compressed line and a held-back flag for the whole module. With
    ''' Item set, a line whose second character is ":" returns "#EOD#" and is held, and the next
    ''' call returns it without reading. Callers must check Peek first, since at the end of the
    ''' stream ReadLine gives Nothing and Trim would throw.
    ''' </summary>
    Private Function ReadLine(ByRef sr As StreamReader, Optional Item As Boolean = False) As String
        Static sLine As String = ""
        Static blReadItem As Boolean = False
        If blReadItem Then
            blReadItem = False
            Return sLine
        End If
        Dim x = sr.ReadLine().Trim()

        sLine = Compress(x)
        If InStr(sLine, ":", CompareMethod.Text) = 2 And Item Then
            blReadItem = True
            Return "#EOD#"
        Else
            Return sLine
        End If
    End Function

    Public Sub ImportIntellAssemblyTargets()
        ' Loads the targets file into the shared IntellAssemblyTargets instance.
        IntellAssemblyTargets.Instance.Read(PELTELINIntellAssemblyTargetsFile)
    End Sub

    ''' <summary>
    ''' The values match the leading number of a computemethod line, set through Val. Standard makes
    ''' AddMissingAdhocs take values from FormulaIn fields, Equation enables the "=" handling of the
    ''' formula, and Adhoc triggers AddMissingFormula when the translation comes out empty.
    ''' </summary>
    Public Enum ComputeMethodEnum As Integer
        Standard = 0
        Criteria = 1
        Equation = 2
        Adhoc = 3
    End Enum
End Module
End Namespace
