' Builds the pay item tree view (tvPayitems) and list view (lvPayitems) from a saved XML database
' or from the default level-prefixed text database. It then merges the AEC pay item and
' categorization files into a separate branch titled FDOTAECCategoryTitle, and writes the result
' back out or exports it. OpenPayitemDatabase walks the saved tree with RecursePayitems, and
' ImportPayitemDatabases parses the text file in ImportEntityManagerPayitemDatabase; both fill
' colPayItems and then call ImportAECPayitems, whose ProcessCategoryPayitems reads colPayItems and
' sufPayItems, so a loader must run first. Loaded rows carry their EntityAttributes in Tag,
' category rows carry their TreeNode, and each node's Tag collection lists the rows shown under
' it. Option Compare Text makes the module's string equality, Select Case and default InStr
' comparisons case-insensitive.
Option Compare Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports EntityManager.moduleUtilities
Imports PELTELIN.CADD.Standards
Imports GEOPayItems

Namespace EntityManager
Module moduleDatabase
    ''' <summary>
    ''' cdDatabase is reset and reused as the open dialog by OpenPayitemDatabase; as declared these
    ''' fields hold Nothing, so they have to be assigned before any routine here shows a dialog.
    ''' </summary>
    Public odDatabase, cdDatabase As OpenFileDialog
    ''' <summary>
    ''' cdDatabaseSave drives the retry loop in SavePayitemDatabase and cdDatabaseExport picks the
    ''' target of ExportPayitemDatabase; unlike cdDatabase they are never reset, so settings not
    ''' overwritten carry over between uses.
    ''' </summary>
    Public cdDatabaseSave, cdDatabaseExport As SaveFileDialog
    Public LoadedDatabaseSHA1 As String = ""
    ''' <summary>
    ''' Pay item text mapped to a List(Of ListViewItem) holding every loaded row with that number,
    ''' with keys compared case-insensitively as Collection keys are. RecursePayitems and
    ''' ImportEntityManagerPayitemDatabase fill it. ProcessCategoryPayitems clones the rows into AEC
    ''' categories, then swaps the list for Nothing so the key still marks the number as already
    ''' loaded.
    ''' </summary>
    Private colPayItems As Collection 'As colPayItems
    ''' <summary>
    ''' EntityAttributes whose pay item started with a digit and ended with a letter, already cut
    ''' back to its leading digits by PayitemSuffix; only the text loader fills it,
    ''' ProcessCategoryPayitems matches AEC numbers against these, and ImportAECPayitemDatabase then
    ''' removes their original rows.
    ''' </summary>
    Private sufPayItems As Collection
    ''' <summary>
    ''' Pay item text mapped to the block name in list subitem 3, rebuilt by the first pass of
    ''' RemoveComputationalPayItems and read by its second pass to drop blockless rows of the same
    ''' number.
    ''' </summary>
    Private slPayItemsWithBlocks As SortedList

    ''' <summary>
    ''' Returns True only when the whole load ran without an exception. With no usable FileName the
    ''' user picks one, and cancelling returns False before anything is cleared, which also skips
    ''' the layout and cursor restore at the end. Other failures are logged, after which layout is
    ''' resumed and the first node is still selected if any exist.
    ''' </summary>
    Public Function OpenPayitemDatabase(Optional ByVal FileName As String = Nothing) As Boolean
        OpenPayitemDatabase = False
        Dim userSelected As Boolean = False
        Try
            ed_WriteMessage("Loading pay items database...")
            Dim knownDatabase As String = ""


            ' A Nothing or missing FileName falls back to PayitemDB.xml in PELTELINProjectsPath,
            ' or to the file and folder of Proj.CustomDatabasePath when one is set; a malformed
            ' custom path makes FileInfo throw, and the empty Catch keeps the defaults.
            If FileName Is Nothing OrElse Not (New System.IO.FileInfo(FileName).Exists) Then
                FileName = "PayitemDB.xml"
                knownDatabase = PELTELINProjectsPath
                If Proj.CustomDatabasePath <> "" Then
                    Try
                        Dim fi As FileInfo = New FileInfo(Proj.CustomDatabasePath)
                        FileName = Path.GetFileName(fi.FullName)
                        knownDatabase = fi.DirectoryName
                    Catch
                    End Try
                End If
                With cdDatabase
                    .Reset()
                    .Title = "Open Pay Items Database"
                    .CheckFileExists = True
                    .FileName = FileName
                    .InitialDirectory = knownDatabase
                    ' Cancel leaves the tree and list untouched because nothing has been cleared
                    ' yet.
                    If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Function
                    FileName = .FileName
                End With 'dialog
                ' userSelected doubles as the _update flag: only an interactive open removes nodes
                ' one by one, refreshes the form and repaints during RecursePayitems and
                ' ImportAECPayitems.
                userSelected = True
            End If
            ' The wait cursor and suspended list layout span the whole rebuild and are restored
            ' after the Try.
            frmMain.Cursor = Cursors.WaitCursor
            frmMain.ListViewPayitems.SuspendLayout()
            lvPayitems.Items.Clear()
            If userSelected Then
                Try
                    ' Each pass removes the first node and refreshes so the tree visibly empties.
                    ' Exit For is required because removing from Nodes while For Each enumerates
                    ' it would invalidate the enumerator, and the While restarts the scan until
                    ' the collection is empty.
                    While tvPayitems.Nodes.Count > 0
                        For Each tn As TreeNode In tvPayitems.Nodes
                            If Not tn Is Nothing Then
                                tn.Remove()
                                Exit For
                            End If
                        Next
                        tvPayitems.Refresh()
                    End While

                Catch ex As Exception
                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            End If
            ' Clear also covers the path where FileName was given, which skipped the node-by-node
            ' removal.
            tvPayitems.Nodes.Clear()
            ' Fresh autocomplete collections are filled by the loaders below and attached to the
            ' toolbar boxes afterwards, so entries from the previous database do not carry over.
            PayitemsAutoComplete = New System.Windows.Forms.AutoCompleteStringCollection
            TextFilterAutoComplete = New System.Windows.Forms.AutoCompleteStringCollection
            If userSelected Then frmMain.Refresh()
            ed_WriteMessage("Reading pay items data from " & FileName & "...")
            ' EntityManagerDatabase is given the chosen file here, and its Root is what
            ' RecursePayitems walks next.
            EntityManagerDatabase.Initialize(FileName)
            ' Recording the path makes a later SavePayitemDatabase write back to the same file
            ' without asking.
            Proj.CustomDatabasePath = FileName
            ' RecursePayitems sets AECRootFound when it meets the saved AEC branch and stops
            ' there, because ImportAECPayitems rebuilds that branch from the AEC files; resetting
            ' it first keeps a previous load from suppressing pay items in this one.
            AECRootFound = False
            colPayItems = New Collection
            ' sufPayItems is emptied but RecursePayitems never adds to it, so on this path the
            ' suffix matching in ProcessCategoryPayitems has no candidates.
            sufPayItems = New Collection
            ed_WriteMessage("Loading pay items data...")
            RecursePayitems(EntityManagerDatabase.Root, userSelected)

            ' Runs after RecursePayitems because ProcessCategoryPayitems looks up the rows just
            ' collected in colPayItems.
            ImportAECPayitems(userSelected)
            frmMain.ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
            frmMain.ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete
            Log.Info("Finished reading pay items from " & FileName & ".")
            OpenPayitemDatabase = True
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex2 As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex2.Message)
        End Try
        ' Reached after a logged exception as well as after success, so the list does not stay
        ' with layout suspended; a cancelled dialog exits before layout was ever suspended.
        frmMain.ListViewPayitems.ResumeLayout(False)


        ' An empty tree at this point means nothing usable was read, whether the file held no
        ' categories or an exception cut the load short.
        If tvPayitems.Nodes.Count <> 0 Then
            tvPayitems.SelectedNode = tvPayitems.Nodes(0)
        Else
            MsgBox("Warning: No payitems loaded from database. Try opening PayitemDB.xml or Default pay items.")
            Log.Error("No payitems loaded from database")
        End If
        frmMain.Cursor = Cursors.Default
    End Function


    ''' <summary>
    ''' Depth-first walk of a category tree. Each category becomes a node under _tn, or under the
    ''' tree root when _tn is Nothing, plus an italic header row tagged with that node. One row per
    ''' pay item follows, tagged with its EntityAttributes, and only then come the subcategories, so
    ''' list order is header, own items, then the subtree. Exceptions are logged per pay item and
    ''' per category, so one bad entry does not stop the walk.
    ''' </summary>
    Private Sub RecursePayitems(ByVal _PayitemCategory As GEOPayItems.PayitemCategory, ByVal _update As Boolean, Optional ByVal _tn As TreeNode = Nothing)
        ' A leaf category has Categories Nothing, which ends that branch of the recursion.
        If _PayitemCategory.Categories Is Nothing Then Return
        Dim _name As String
        Dim tnChild As TreeNode
        Dim lvChild As ListViewItem
        For Each _PayitemCategoryMember As GEOPayItems.PayitemCategory In _PayitemCategory.Categories
            Try
                _name = _PayitemCategoryMember.Title
                ' The saved AEC branch is not loaded: Exit For skips it and its later siblings at
                ' this level. Because AECRootFound is module state, the pay items of every
                ' category visited afterwards in this walk are skipped too, while their category
                ' nodes are still added.
                If _name = FDOTAECCategoryTitle Then
                    AECRootFound = True
                    Exit For
                End If

                If _tn Is Nothing Then
                    tnChild = tvPayitems.Nodes.Add(_PayitemCategoryMember.Title)
                Else
                    tnChild = _tn.Nodes.Add(_PayitemCategoryMember.Title)
                End If

                ' A negative ImageIndex from the file falls back to image 0.
                If _PayitemCategoryMember.ImageIndex < 0 Then
                    tnChild.ImageIndex = 0
                Else
                    tnChild.ImageIndex = _PayitemCategoryMember.ImageIndex
                End If
                ' Repaints once per category, only for an interactive open.
                If _update Then tvPayitems.Update()
                ' The node Name holds the category description while the header row's Name holds
                ' the node's FullPath, so the two are looked up by different keys.
                tnChild.Name = _PayitemCategoryMember.Description
                lvChild = New ListViewItem(tnChild.Text, tnChild.ImageIndex)
                lvChild.BackColor = BackColorNormal
                lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                lvChild.SubItems.Add(_PayitemCategoryMember.Description)
                lvChild.Name = tnChild.FullPath
                ' Header rows carry a TreeNode in Tag and pay item rows carry EntityAttributes;
                ' code that scans the list tells them apart by TryCast on Tag.
                lvChild.Tag = tnChild
                lvPayitems.Items.Add(lvChild)

                If Not _PayitemCategoryMember.PayItems Is Nothing Then
                    ' The node's Tag collection lists every pay item row shown under it, and it is
                    ' created only for categories that have a PayItems array.
                    tnChild.Tag = New Collection
                    For Each payitem As PayitemCategory.PayItem In _PayitemCategoryMember.PayItems
                        Try
                            If Not AECRootFound Then
                                ' LoadAttributes runs before Attributes is read for the subitems
                                ' below.
                                payitem.ea.LoadAttributes()
                                lvChild = New ListViewItem(payitem.ea.PayItem, payitem.ImageIndex)
                                payitem.ea.NodeOriginal = tnChild
                                lvChild.Tag = payitem.ea
                                lvChild.BackColor = BackColorNormal
                                lvChild.ForeColor = ForeColorSubdued
                                lvChild.Text = payitem.ea.PayItem.ToString()
                                lvChild.UseItemStyleForSubItems = False
                                Dim val As String = ""
                                ' Copies attributes 1 through 4 into subitems 1 through 4, with
                                ' subitem 0 being the item text, so subitem index equals attribute
                                ' index; Loop Until i > 4 makes exactly four passes. Attribute 2
                                ' also feeds the text filter autocomplete.
                                Dim i As Integer = 1
                                Do
                                    val = payitem.ea.Attributes.Item(i).Value
                                    If i = 2 Then
                                        If Not TextFilterAutoComplete.Contains(val) Then TextFilterAutoComplete.Add(val)
                                    End If
                                    lvChild.SubItems.Add(val)
                                    lvChild.SubItems.Item(i).BackColor = BackColorData
                                    lvChild.SubItems.Item(i).ForeColor = ForeColorSubdued
                                    i = i + 1
                                Loop Until i > 4
                                CType(tnChild.Tag, Collection).Add(lvChild)
                                ' The icon from SetIcon, which looks at the adhocs and compute
                                ' method, replaces the image index given by the category data.
                                lvChild.ImageIndex = SetIcon(payitem.ea)

                                lvPayitems.Items.Add(lvChild)
                                ' This back-link lets ProcessCategoryPayitems and
                                ' ImportAECPayitemDatabase reach the original row from the
                                ' attributes object.
                                CType(lvChild.Tag, EntityAttributes).ListViewItemOriginal = lvChild

                                PayitemsAutoComplete.Add(lvChild.Text)

                                Try
                                    ' Description words feed the filter autocomplete: commas
                                    ' become spaces, one round of double-space collapsing follows,
                                    ' then quotes are stripped. For example PIPE, 18" RCP becomes
                                    ' PIPE 18 RCP and adds PIPE, 18 and RCP. A run of three or
                                    ' more spaces can still yield empty words, and any failure
                                    ' here is ignored.
                                    For Each st As String In Split(Trim(payitem.ea.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", ""), " ")
                                        If Not TextFilterAutoComplete.Contains(st) Then TextFilterAutoComplete.Add(st)
                                    Next
                                Catch ex As Exception
                                End Try

                                Try
                                    ' Groups rows by pay item text, so a number that appears in
                                    ' several categories maps to one list holding all its rows,
                                    ' and ProcessCategoryPayitems later clones every row in that
                                    ' list.
                                    If Not colPayItems.Contains(lvChild.Text) Then
                                        Dim v As New List(Of ListViewItem)
                                        v.Add(lvChild)
                                        colPayItems.Add(v, lvChild.Text)
                                    Else
                                        Dim v = colPayItems.Item(lvChild.Text)
                                        If v Is Nothing Then v = New List(Of ListViewItem)
                                        CType(v, List(Of ListViewItem)).Add(lvChild)
                                    End If
                                Catch ex As Exception
                                    Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                End Try
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        Catch ex As Exception
                            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                        End Try
                    Next 'in _PayitemCategoryMember.PayItems
                End If
                ' Recurses with tnChild as the parent so subcategory nodes nest under this one.
                RecursePayitems(_PayitemCategoryMember, _update, tnChild)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Asks for the target file and leaves all the work to ExportPayitems; CheckFileExists is off
    ''' so a new file can be named.
    ''' </summary>
    Public Sub ExportPayitemDatabase()
        With cdDatabaseExport
            .CheckFileExists = False
            .Title = AppName & " - Export Pay Items to AECMerge (for FTM) Database"
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ExportPayitems(.FileName)
            End If
        End With 'cdDatabase
    End Sub


    ''' <summary>
    ''' Turns every list row whose EntityAttributes has a nonblank ComputeMethod into an AEC pay
    ''' item, enriches it from the reference items in FDOTAECDatabaseFile, and writes the items
    ''' sorted by ID. Category rows drop out because their TreeNode tag fails the TryCast. A failure
    ''' on one row is logged and that row skipped. A failure reading the reference file or writing
    ''' the output ends the export before the count is reported.
    ''' </summary>
    Public Sub ExportPayitems(ByVal filename As String)
        Dim pitemsAEC As New AECPayItems
        Dim pi As New AECPayItems
        Try


            Dim ea As EntityAttributes
            Dim pinew As AECPayItems.PayItem
            Dim pout As New SortedList
            Dim slPELTELIN As New SortedList

            ' Indexes the reference items by ID; when the reference file repeats an ID, the first
            ' entry is the one used.
            For Each apitem In AECPayItems.Read(FDOTAECDatabaseFile).Items
                If Not slPELTELIN.Contains(apitem.PayItemID.ID) Then
                    slPELTELIN.Add(apitem.PayItemID.ID, apitem)
                End If
            Next


            Dim item As Object
            For Each item In frmMain.ListViewPayitems.Items
                ' item is Object, so .tag is resolved late, at run time, to the row's Tag.
                If item.tag IsNot Nothing Then
                    Try
                        ea = TryCast(item.tag, EntityAttributes)

                        If Not ea Is Nothing AndAlso Trim(ea.ComputeMethod) <> "" Then

                            pinew = New AECPayItems.PayItem
                            With pinew
                                .ComputeMethod = ea.ComputeMethod
                                .UnitOfMeasure.units = ea.Unit
                                .PayItemID.ID = ea.PayItem
                                .PayItemDescription = ea.Description
                                .AdhocGroup = New AECPayItems.AdhocGroup
                                If ea.Adhocs IsNot Nothing Then
                                    Dim adhoc1 As String
                                    For Each ah As EntityAttributes.Adhoc In ea.Adhocs
                                        ' Keeps only adhocs whose lower-cased name occurs inside
                                        ' the compute method, leaving out qf and the unit's own
                                        ' name. For compute method SY=LENGTH*WIDTH*QF with unit
                                        ' SY, adhocs length and width are kept while sy and qf are
                                        ' not. The test is a substring match, so a name such as
                                        ' len would also pass.
                                        adhoc1 = Unquote(ah.Name).ToLower()

                                        If InStr(Trim(.ComputeMethod).ToLower(), adhoc1, CompareMethod.Text) > 0 AndAlso
                                            adhoc1 <> "qf" AndAlso
                                            adhoc1 <> Trim(.UnitOfMeasure.units).ToLower Then 'AECMerge limitation
                                            .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(Unquote(ah.Name).ToLower(),
                                                                                                    Unquote(ah.Value)))
                                        End If
                                    Next
                                End If

                                ' When the reference file knows the ID, its description and
                                ' metadata replace the local values, while the local compute
                                ' method, unit and filtered adhocs stay.
                                If slPELTELIN.Contains(.PayItemID.ID) Then
                                    Dim apitem As AECPayItems.PayItem = slPELTELIN.Item(.PayItemID.ID)
                                    .PayItemDescription = apitem.PayItemDescription
                                    .SpecBookVersion = apitem.SpecBookVersion
                                    .Rounding = apitem.Rounding
                                    .RoundUp = apitem.RoundUp
                                    .PayItemID.Type = apitem.PayItemID.Type
                                    .GroupId = apitem.GroupId
                                    .LumpSum = apitem.LumpSum
                                    .SupplementalDescriptionRequired = apitem.SupplementalDescriptionRequired
                                    .ComputeMethodDescription = apitem.ComputeMethodDescription
                                    .CompositeGroup = apitem.CompositeGroup

                                    Try

                                        ' Adds reference adhocs that are not already present by
                                        ' lower-cased name and that occur in the compute method.
                                        ' Unlike the local ones, these keep the name's original
                                        ' case and are not filtered for qf or the unit. A failure
                                        ' here only loses the reference adhocs.
                                        If apitem.AdhocGroup IsNot Nothing Then
                                            If apitem.AdhocGroup.Adhocs IsNot Nothing Then
                                                Dim _name As String = ""
                                                Dim exists As Boolean = False
                                                For Each Adhoc As GEOPayItems.PayItem.AdhocClass In apitem.AdhocGroup.Adhocs
                                                    exists = False
                                                    _name = Unquote(Adhoc.Name).ToLower()
                                                    If Not .AdhocGroup.Adhocs Is Nothing Then
                                                        For Each exAdhoc As GEOPayItems.PayItem.AdhocClass In .AdhocGroup.Adhocs
                                                            If _name = Unquote(exAdhoc.Name).ToLower() Then
                                                                exists = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                    If Not exists AndAlso InStr(Trim(.ComputeMethod).ToLower(), _name, CompareMethod.Text) > 0 Then
                                                        .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(Unquote(Adhoc.Name), Unquote(Adhoc.Value)))
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                    End Try
                                End If

                                ' When no adhoc was added at all, the item still gets a unit adhoc
                                ' valued 0 if a unit exists, plus a QF adhoc. A QuantityFactor of
                                ' 2.5 gives QF 2.5, while 1, 0.5, blank or non-numeric text gives
                                ' QF 1, because Val must exceed 1.
                                If .AdhocGroup.Adhocs Is Nothing Then
                                    If Trim(.UnitOfMeasure.units) <> "" Then
                                        .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(.UnitOfMeasure.units, "0"))
                                    End If

                                    If Val(CType(ea, EntityAttributes).QuantityFactor) > 1 Then
                                        .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass("QF", CType(ea, EntityAttributes).QuantityFactor))
                                    Else
                                        .AdhocGroup.AddAdhoc(New GEOPayItems.PayItem.AdhocClass("QF", "1"))
                                    End If
                                End If

                                ' pout is keyed by ID, so the first row met for an ID in list
                                ' order wins, and later rows with that ID, such as clones in the
                                ' AEC branch, are skipped.
                                If Not pout.Contains(pinew.PayItemID.ID) Then
                                    pout.Add(pinew.PayItemID.ID, pinew)
                                End If
                            End With
                        End If
                    Catch ex As Exception
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    End Try

                End If
            Next

            ' A SortedList enumerates in key order, so the output file lists pay items sorted by
            ' ID.
            Dim dE As IDictionaryEnumerator = pout.GetEnumerator
            While dE.MoveNext
                Dim de1 As DictionaryEntry = CType(dE.Current, System.Collections.DictionaryEntry)
                pi.AddItem(CType(de1.Value, AECPayItems.PayItem))
            End While
            pi.Write(filename)
            ' The count is of distinct IDs, not of rows visited.
            ed_WriteMessage("Exported " & pout.Count.ToString & " pay items to AECMerge (for FTM) database.")
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves favorites, rebuilds EntityManagerDatabase.Root from the current tree and writes it.
    ''' AutoSave returns early when Root reports no change, and a nonblank Filepath is written
    ''' directly with no dialog and no settings update. Otherwise an existing
    ''' Proj.CustomDatabasePath file is overwritten silently. Only when that path is unset or
    ''' missing, or its write fails, does the user get the save dialog, preceded by the explanation
    ''' when Warn is set.
    ''' </summary>
    Public Sub SavePayitemDatabase(Optional ByVal AutoSave As Boolean = False, Optional ByVal Warn As Boolean = False, Optional ByVal Filepath As String = "")
        Dim di As FileInfo
        ed_WriteMessage("Saving pay items database...")
        frmMain.SaveProjectFavorites()
        ' Root is rebuilt from the tree before the Modified check and before any write, so the
        ' tree as it stands now is what gets saved.
        EntityManagerDatabase.Initialize(tvPayitems.Nodes)
        If AutoSave AndAlso Not EntityManagerDatabase.Root.Modified() Then
            Exit Sub
        End If
        Dim FileName As String = "PayitemDB.xml"
        Dim knownDatabase As String = PELTELINProjectsPath
        ' Pending adhoc values held in Tag are committed into Value only once a save goes past the
        ' AutoSave check.
        For Each ah As EntityAttributes.Adhoc In ModifiedAdhocs
            ah.Value = ah.Tag
        Next


        Dim ds As String = ""
        Try
            ' The AEC branch is rebuilt from its own files on every load, so when it is the last
            ' top-level category its slot is set to Nothing instead of being saved. An empty or
            ' Nothing Categories array throws here, and the Catch then skips the Filepath and
            ' custom-path writes, falling through to the dialog.
            If EntityManagerDatabase.Root.Categories(EntityManagerDatabase.Root.Categories.Length - 1).Title = FDOTAECCategoryTitle Then
                EntityManagerDatabase.Root.Categories(EntityManagerDatabase.Root.Categories.Length - 1) = Nothing
            End If

            If Filepath <> "" Then
                EntityManagerDatabase.Root.Write(Filepath)
                Exit Sub
            End If
            If Proj.CustomDatabasePath <> "" Then
                di = New FileInfo(Proj.CustomDatabasePath)
                ' The custom path is reused only when the file already exists and Write returns
                ' True; otherwise its file name and folder prefill the dialog. SaveSetting stores
                ' the path in the Visual Basic application settings under AppName.
                If di.Exists AndAlso EntityManagerDatabase.Root.Write(Proj.CustomDatabasePath) Then
                    Log.Info("Saved custom database to """ & Proj.CustomDatabasePath & """.")
                    SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)
                    Exit Sub
                End If
                FileName = Path.GetFileName(di.FullName)
                knownDatabase = di.DirectoryName

            End If
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        ' Set up the dialog
        ds = "Entity Manager creates a custom database for you by first reading the following files " & vbCrLf &
"from the current PELTELIN AutoCAD Civil 3D software:" & vbCrLf & vbCrLf &
        getDefaultDatabasePaths() & vbCrLf & vbCrLf &
                (
"The pay item data is categorized, merged and then saved for your personal use." & vbCrLf &
"The default location is the Civil 3D Projects folder (System Variable - " & My.Settings.PELTELINProjectsFolder & "), " & vbCrLf &
"but you can save the database anywhere convenient." & vbCrLf & vbCrLf &
"Entity Manager remembers the location for next session.  Use ""File->Save As...""" & " to change the " & vbCrLf &
"location or use ""File->Open...""" & " to read an existing one." _
                )
        ' ShowDatabaseDialog has three states: Maybe asks once and stores the answer as Yes or No,
        ' Yes shows the explanation on every warned save, and No never shows it. Without Warn
        ' nothing is shown.
        If ShowDatabaseDialog = ShowMe.Maybe And Warn Then
            If MsgBox("Do you want to see the details?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Creating Custom Database for Entity Manager") = MsgBoxResult.Yes Then
                Application.ShowModalDialog(frmMain, _
                                            New formInstall(ds, True))
                ShowDatabaseDialog = ShowMe.Yes
            Else
                ShowDatabaseDialog = ShowMe.No
            End If
        ElseIf ShowDatabaseDialog = ShowMe.Yes And Warn Then
            Application.ShowModalDialog(frmMain, _
                                        New formInstall(ds, True))
        End If
        With cdDatabaseSave
            ' Repeats until a write succeeds, the user declines a retry, or the user confirms the
            ' cancel; answering No to the cancel question reopens the dialog.
            ' Proj.CustomDatabasePath takes the chosen name before the write, so it keeps that
            ' name even when the write fails and the user gives up.
            Do
                .FileName = FileName
                .InitialDirectory = knownDatabase
                .CheckFileExists = False
                .Title = AppName & " - Save Pay Items Database"
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Proj.CustomDatabasePath = .FileName
                    If EntityManagerDatabase.Root.Write(.FileName) Then
                        Log.Info("Saved custom database to """ & Proj.CustomDatabasePath & """.")
                        SaveSetting(AppName, "Database", "Custom", Proj.CustomDatabasePath)
                        Exit Do
                    Else
                        If MsgBox("Failed to save customized database. Try again?", MsgBoxStyle.OkCancel, AppName & " - Saving customizations") <> MsgBoxResult.Ok Then Exit Do
                    End If
                Else
                    If MsgBox("Are you sure you want to cancel saving customized database?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, AppName & " - Saving customizations") <> MsgBoxResult.No Then Exit Do
                End If
            Loop
        End With 'cdDatabase
    End Sub

    ''' <summary>
    ''' Reads the optional exceptions file named after PELTELINDatabaseFile plus .ano into
    ''' slBlockExceptions, slLayerExceptions and slBlockScaleExceptions. A missing file is only
    ''' logged. Any exception stops the reading and is logged, and the entries already added stay.
    ''' </summary>
    Public Sub GetKnownExceptions()
        ' check for known exceptions list
        Try
            Dim fileName As String = PELTELINDatabaseFile & ".ano"
            Dim fi As New FileInfo(fileName)
            If fi.Exists Then
                Dim ds As String = "Reading GEOPAK known exceptions lists from """ & fileName & """."
                Log.Info(ds)
                Dim kexc = KnownExceptions.Read(fileName)
                Dim pitemException As myStringPair
                Dim i As Integer
                For i = 0 To kexc.Items.Count - 1
                    ' Items and ItemsElementName are parallel arrays: the name at index i says
                    ' which kind Items(i) is, so each Case casts to the matching type.
                    Select Case kexc.ItemsElementName(i)
                        Case ItemsChoiceType.Blocks
                            Dim kblocks As KnownExceptionsBlocks = kexc.Items(i)
                            For Each kexcblocks In kblocks.Exceptions
                                ' Block and layer entries store a pair of the match value and its
                                ' replacement under the entry name, while scale entries store only
                                ' the value.
                                pitemException = New myStringPair(kexcblocks.Value, kexcblocks.Replace)
                                slBlockExceptions.Add(kexcblocks.Name, pitemException)
                            Next
                        Case ItemsChoiceType.Layers
                            Dim klayers As KnownExceptionsLayers = kexc.Items(i)
                            For Each kexclayers In klayers.Exceptions
                                pitemException = New myStringPair(kexclayers.Value, kexclayers.Replace)
                                slLayerExceptions.Add(kexclayers.Name, pitemException)
                            Next
                        Case ItemsChoiceType.AnnotatonScales
                            Dim kscales As KnownExceptionsAnnotatonScales = kexc.Items(i)
                            For Each kexcscales In kscales.Exceptions
                                slBlockScaleExceptions.Add(kexcscales.Name, kexcscales.Value)
                            Next
                    End Select
                Next
            Else
                ' the file read has failed (exceptions file)
                Dim ds As String = "GEOPAK exceptions lists file not read/found - """ & fileName & """."
                Log.Info(ds)
            End If

        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds everything from the default text database and the AEC files, then saves the result.
    ''' _update adds editor messages and repaints for an interactive run.
    ''' </summary>
    Public Sub ImportPayitemDatabases(ByVal _update As Boolean)
        Try
            frmMain.Cursor = Cursors.Default
            If _update Then
                ed_WriteMessage("")
            End If
            ed_WriteMessage("Loading DEFAULT pay items database...")
            Dim _filename = PELTELINDatabaseFile
            Dim _msg As String = "Importing default pay items from """ & _filename & """."
            Log.Info(_msg)
            If _update Then
                ed_WriteMessage(_msg)
                frmMain.Refresh()
            End If
            ' Replaces the tree, the list, the autocomplete collections, colPayItems and
            ' sufPayItems; ImportAECPayitems has to follow because it reads those collections.
            ImportEntityManagerPayitemDatabase(_filename, _update)

            frmMain.ToolStripTextBoxSearch.AutoCompleteCustomSource = PayitemsAutoComplete
            frmMain.ToolStripTextBoxFilter.AutoCompleteCustomSource = TextFilterAutoComplete
            Log.Info("Imported default pay items from """ & _filename & """.")
            _filename = FDOTAECDatabaseFile
            ImportAECPayitems(_update)
            ' Saving with Warn set and no path shows the save dialog, preceded by the explanation
            ' according to ShowDatabaseDialog, unless an existing custom database file is
            ' overwritten directly.
            SavePayitemDatabase(False, True)
        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ & ex.Message & """.")
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        frmMain.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Loads the AEC pay items into pitemsAEC, reordered by PayItemsSort, and the categorization
    ''' rules into AECCategories, then builds the AEC branch from both. If either read throws, the
    ''' error is reported and the branch is not built.
    ''' </summary>
    Public Sub ImportAECPayitems(ByVal _update As Boolean)
        Try
            Dim _filename = FDOTAECDatabaseFile
            Dim _msg As String = "Loading AEC Merge pay items from " & Path.GetFileName(_filename) & " database..."
            Log.Info(_msg)
            If _update Then
                ed_WriteMessage(_msg)
                frmMain.Refresh()
            End If

            pitemsAEC = New AECPayItems
            pitemsAEC = AECPayItems.Read(_filename)
            Log.Info("Imported default pay items from """ & _filename & """.")
            ' Sorting by ID gives each category its items in ascending number order, since
            ' ProcessCategoryPayitems adds them in pitemsAEC order.
            pitemsAEC = PayItemsSort(pitemsAEC)

            _filename = FDOTAECCategoriesFile
            AECCategories = New iAECCategories
            AECCategories = iAECCategories.Read(_filename)
            Log.Info("Imported default pay items " & FDOTAECCategoryTitle & " from """ & _filename & """.")
            ImportAECPayitemDatabase()
            Log.Info("Pay item databases import completed.")
        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ & ex.Message & """.")
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)

        End Try
        frmMain.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns a copy of pitems ordered by pay item ID, keeping duplicates by giving them unique
    ''' keys. The first copy uses the plain ID and later copies append a counter starting at 1001,
    ''' so three items with ID 0101 1 get the keys 0101 1, 0101 11001 and 0101 11002. The items keep
    ''' their real IDs; the keys only decide order. On failure the input is returned unchanged.
    ''' </summary>
    Private Function PayItemsSort(ByVal pitems As AECPayItems) As AECPayItems
        Try
            Dim slpitems As New SortedList
            Dim suffix As Integer = 1000
            For Each pitem In pitems.Items
                If (Not slpitems.Contains(pitem.PayItemID.ID)) Then
                    'no add to list
                    suffix = 1000
                    slpitems.Add(pitem.PayItemID.ID, pitem)
                Else
                    'yes just add with a suffix to make unique
                    suffix = suffix + 1
                    Do While slpitems.Contains(pitem.PayItemID.ID + suffix.ToString)
                        suffix = suffix + 1
                    Loop
                    slpitems.Add(pitem.PayItemID.ID + suffix.ToString, pitem)
                End If
            Next
            Dim NewPayItems As New AECPayItems
            Dim IDictEnum As IDictionaryEnumerator = slpitems.GetEnumerator
            While IDictEnum.MoveNext
                Dim item As DictionaryEntry = CType(IDictEnum.Current, System.Collections.DictionaryEntry)
                NewPayItems.AddItem(CType(item.Value, AECPayItems.PayItem))
            End While
            Return NewPayItems
        Catch ex As Exception
            ed_WriteMessage("Error: The reason is """ & ex.Message & """.")
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' Reached only after an exception, returning the unsorted input.
        Return pitems
    End Function

    ''' <summary>
    ''' Parses the default text database. A line whose second character is a colon begins with a
    ''' one-digit level. Level 1 is a top category. A higher level without = is a subcategory under
    ''' the last node of the level above. A higher level of the form item=number starts a pay item,
    ''' whose key=value lines up to the next level line are its attributes. Afterwards, categories
    ''' with no pay items anywhere beneath them are purged from both views. A Nothing or missing
    ''' file name exits before anything is cleared.
    ''' </summary>
    Private Sub ImportEntityManagerPayitemDatabase(ByVal FileName As String, ByVal _update As Boolean)
        Dim slComputeMethods As New SortedList
        Try
            If FileName Is Nothing Then
                ed_WriteMessage("Could not open attributes database, file name not specified.")
                Log.Error("Could not open attributes database, file name not specified.")
                Exit Sub
            End If
            If Not (New System.IO.FileInfo(FileName).Exists) Then
                ed_WriteMessage("Could not load attributes database, not found " & FileName & ".")
                Log.Error("Could not load attributes database, not found " & FileName)
                Exit Sub
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            ed_WriteMessage("Error. The reason is """ & ex.Message & """.")
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' From here the views are cleared and rebuilt; an exception while parsing is logged and
        ' ends the read, keeping what was added so far, and the purge still runs.
        frmMain.Cursor = Cursors.WaitCursor
        Log.Info("Loading application treeview and listview controls.")
        lvPayitems.SuspendLayout()
        If _update Then
            Try
                While tvPayitems.Nodes.Count > 0
                    For Each tn As TreeNode In tvPayitems.Nodes
                        If Not tn Is Nothing Then
                            tn.Remove()
                            Exit For
                        End If
                    Next
                    tvPayitems.Refresh()
                End While
            Catch ex As Exception
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End If
        ' Clearing here also covers a non-interactive load, which skipped the node-by-node
        ' removal.
        Try
            tvPayitems.Nodes.Clear()
            lvPayitems.Items.Clear()
            Using sr As New StreamReader(FileName)
                Dim tnChild As New TreeNode
                ' tnLevels(n) holds the last node created at level n, and a level n line attaches
                ' under tnLevels(n - 1); for 1:Drainage, 2:Pipes, 2:Inlets, both Pipes and Inlets
                ' nest under Drainage. ReDim Preserve grows the array to level + 1 as deeper
                ' levels appear.
                Dim tnLevels(0) As TreeNode
                Dim sLine As String = ""
                Dim sParts() As String
                Dim level As Integer = 1
                Dim sValue, sKey As String
                Dim lvChild As ListViewItem
                Dim ea As EntityAttributes
                Dim cmo As ComputeMethodObject
                Dim sUnit As String
                Dim unitExists As Boolean
                Dim sNormalized, sMethod As String
                Dim unitDelims As Char()
                ' The autocomplete collections and both pay item collections start empty for this
                ' file; colPayItems and sufPayItems are filled below and read by
                ' ImportAECPayitems.
                PayitemsAutoComplete = New System.Windows.Forms.AutoCompleteStringCollection
                TextFilterAutoComplete = New System.Windows.Forms.AutoCompleteStringCollection
                colPayItems = New Collection
                sufPayItems = New Collection
                ' The OrElse keeps the loop alive after the stream ends when the last item read
                ' returned #EOD#, because ReadLine is still holding the level line that ended that
                ' item and hands it back on the next call.
                While sr.Peek() <> -1 OrElse sLine = "#EOD#"
                    sLine = ReadLine(sr)
                    ' Only lines with a single-digit level and a colon in position 2 are
                    ' structural; anything else reaching this point is skipped.
                    If InStr(sLine, ":") = 2 Then
                        sParts = Split(sLine, ":")
                        ' A value containing one colon is rejoined: 3:Ratio:Fixed splits into 3,
                        ' Ratio and Fixed and is rebuilt as Ratio:Fixed, while pieces after a
                        ' second colon in the value are dropped.
                        If sParts.Length > 2 Then
                            sParts(1) = sParts(1) & ":" & sParts(2)
                        End If
                        level = CInt(sParts(0))
                        sValue = sParts(1).Trim()
                        If level = 1 Then
                            tnChild = tvPayitems.Nodes.Add(sValue)
                            tnChild.ImageIndex = 0
                            tnChild.Name = tnChild.FullPath
                            If level > tnLevels.Count - 1 Then
                                ReDim Preserve tnLevels(level + 1)
                            End If
                            tnChild.Tag = New Collection
                            tnLevels(level) = tnChild
                            lvChild = New ListViewItem(tnChild.Text, tnChild.ImageIndex)
                            lvChild.SubItems.Add(tnChild.FullPath)
                            lvChild.Name = tnChild.FullPath
                            lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                            lvChild.BackColor = BackColorNormal
                            lvChild.Tag = tnChild
                            lvPayitems.Items.Add(lvChild)
                        ElseIf sParts.Count > 1 Then
                            sParts = Split(sValue, "=")
                            If sParts.Count > 1 Then
                                sKey = Trim(sParts(0))
                                sValue = Trim(sParts(1))
                                ' An item line starts a new pay item with a fresh EntityAttributes
                                ' and ComputeMethodObject, and the text after = is its number.
                                If sKey.ToLower = "item" Then
                                    ea = New EntityAttributes(True)
                                    cmo = New ComputeMethodObject
                                    ea.PayItem = sValue
                                    lvChild = New ListViewItem(ea.PayItem)
                                    ' Reads attribute lines with Item set, so ReadLine answers
                                    ' #EOD# at the next level line and keeps that line for the
                                    ' outer loop; lines without = are ignored.
                                    While sr.Peek() <> -1
                                        sLine = ReadLine(sr, True)
                                        If sLine = "#EOD#" Then Exit While
                                        sParts = Split(sLine, "=")
                                        If sParts.Count > 1 Then
                                            sKey = Trim(sParts(0))
                                            sValue = sParts(1)
                                            Select Case sKey.ToLower
                                                Case "description"
                                                    CleanupPayitemDescription(sValue)
                                                Case "attribute"
                                                    ' For a pay item whose number is not numeric once
                                                    ' spaces are removed, an attribute value that
                                                    ' normalizes to more than four characters replaces
                                                    ' the number and sets compute method type 3; the
                                                    ' attribute is still imported below like any other.
                                                    If Not IsNumeric(ea.PayItem.Replace(" ", "")) Then
                                                        sNormalized = Trim(PayitemNormalize.NormalizePayItem.Normalize(RemoveNonCodeLetters(sValue)))
                                                        If sNormalized <> "" And sNormalized.Length > 4 Then
                                                            ea.PayItem = sNormalized
                                                            ea.ComputeMethodType = "3"
                                                        End If
                                                    End If
                                                ' A compute method value has the form
                                                ' method,formula. The leading number selects the
                                                ' ComputeMethodEnum member, 0 for Standard through 3
                                                ' for Adhoc, and a non-numeric method leaves
                                                ' Standard. The unit is the whole formula when it
                                                ' has two characters, otherwise the text before the
                                                ' first colon or equals sign, upper-cased by the
                                                ' Unit property. A value with no comma makes the
                                                ' second Split index fail, which ends the whole file
                                                ' read at the outer Catch.
                                                Case "computemethod"
                                                    cmo.Flag = True
                                                    sMethod = sValue.Split(","c)(0)
                                                    If isNumber(sMethod) Then
                                                        cmo.Method = CInt(Val(sMethod))
                                                    End If
                                                    ea.ImportAttribute("ComputeMethodType", CStr(cmo.Method))
                                                    cmo.FormulaIn = sValue.Split(","c)(1)
                                                    unitDelims = ":="
                                                    If cmo.FormulaIn.Length = 2 Then
                                                        cmo.Unit = cmo.FormulaIn
                                                    Else
                                                        cmo.Unit = cmo.FormulaIn.Split(unitDelims)(0)
                                                    End If
                                                    ' An Equation line that itself contains a second =,
                                                    ' such as ComputeMethod=2,SY=Length*Lift, keeps the
                                                    ' text after it as the formula, lower-cased with
                                                    ' lift renamed, giving SY=length*thickness. Every
                                                    ' other case goes through TranslateComputeMethod
                                                    ' with square brackets turned into parentheses.
                                                    If cmo.Method = ComputeMethodEnum.Equation Then
                                                        If sParts.Length = 3 Then
                                                            cmo.FormulaOut = cmo.Unit & "=" & sParts(2).ToLower().Replace("lift", "thickness")
                                                        Else
                                                            cmo.FormulaOut = GEOPayItems.TranslateComputeMethod(cmo.FormulaIn).Replace("[", "(").Replace("]", ")")
                                                        End If
                                                    Else
                                                        cmo.FormulaOut = GEOPayItems.TranslateComputeMethod(cmo.FormulaIn).Replace("[", "(").Replace("]", ")")
                                                    End If
                                                    ' sValue becomes the translated formula, so that is
                                                    ' what ImportAttribute stores as the compute method.
                                                    ' The first item with a nonblank formula for a given
                                                    ' number records its ComputeMethodObject in
                                                    ' slComputeMethods for later items that share the
                                                    ' number.
                                                    sValue = Trim(cmo.FormulaOut)
                                                    If sValue <> "" AndAlso Not slComputeMethods.Contains(ea.PayItem) Then
                                                        slComputeMethods.Add(ea.PayItem, cmo)
                                                    End If
                                                Case "placement"
                                                    ' Only the first comma-separated part of a placement
                                                    ' is kept, and it also feeds the filter
                                                    ' autocomplete.
                                                    sValue = Trim(Split(sParts(1), ",")(0))
                                                    If Not TextFilterAutoComplete.Contains(sValue) Then TextFilterAutoComplete.Add(sValue)
                                                Case Else
                                                    ' Values that themselves contain = were split apart,
                                                    ' so the pieces are rejoined and the full value is
                                                    ' imported.
                                                    If sParts.Count > 2 Then
                                                        For i As Integer = 2 To sParts.Count - 1
                                                            sValue = sValue & "=" & sParts(i)
                                                        Next
                                                    End If
                                            End Select
                                            ' Every attribute line, including those handled above,
                                            ' is imported here with its possibly rewritten value.
                                            ea.ImportAttribute(sKey, Trim(sValue))
                                        End If
                                    End While
                                    ' An item without its own compute method line borrows the
                                    ' object recorded for an earlier item with the same number;
                                    ' that object has Flag set, so the adhoc and formula steps
                                    ' below run for it as well.
                                    If Not cmo.Flag AndAlso slComputeMethods.Contains(ea.PayItem) Then
                                        cmo = CType(slComputeMethods.Item(ea.PayItem), ComputeMethodObject)
                                        ea.ComputeMethodType = cmo.Method
                                    End If
                                    If cmo.Flag Then
                                        ' Adds placeholder adhocs for names in the formula that
                                        ' the item does not define yet.
                                        AddMissingAdhocs(ea, cmo)
                                    End If
                                    ' An Adhoc method whose formula came out empty gets one built
                                    ' from the item's adhocs by AddMissingFormula.
                                    If cmo.FormulaOut = "" AndAlso cmo.Flag AndAlso cmo.Method = ComputeMethodEnum.Adhoc Then
                                        AddMissingFormula(ea)
                                    End If
                                    ' The unit comes from the compute method, or from the item's
                                    ' Unit attribute when the formula gave none; with no unit at
                                    ' all, the unit adhoc, formula wrapping and second adhoc pass
                                    ' are skipped.
                                    sUnit = Trim(cmo.Unit).ToUpper
                                    unitExists = False
                                    If sUnit = "" Then
                                        sUnit = Trim(ea.Unit).ToUpper
                                    End If
                                    If sUnit <> "" Then
                                        ' A unit adhoc already exists when an adhoc is named after
                                        ' the unit, or is named after the pay item and has the
                                        ' unit as its value; otherwise a type 5 adhoc, the type
                                        ' isUnitsAdhoc looks for, is added for the unit.
                                        If Not ea.Adhocs Is Nothing Then
                                            For Each ah As EntityAttributes.Adhoc In ea.Adhocs
                                                If Not ah Is Nothing Then
                                                    If Trim(Unquote(ah.Name)).ToUpper = sUnit Then
                                                        unitExists = True
                                                        Exit For
                                                    End If
                                                    If Trim(Unquote(ah.Name)) = ea.PayItem AndAlso Trim(Unquote(ah.Value)).ToUpper = sUnit Then
                                                        unitExists = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        If Not unitExists Then
                                            ea.AddAdhocs(New EntityAttributes.Adhoc(sUnit, 5, "1", "0", True))
                                        End If
                                        ' Wraps the formula so an entered unit quantity wins over
                                        ' the computed one, with both scaled by QF: unit SY with
                                        ' base formula LENGTH*WIDTH/9 gives
                                        ' SY=IF(SY>0,SY*QF,(LENGTH*WIDTH/9)*QF).
                                        If Trim(cmo.BaseFormula) <> "" Then
                                            ea.ComputeMethod = cmo.Unit & "=IF(" & cmo.Unit & ">0," & cmo.Unit & "*QF,(" & cmo.BaseFormula & ")*QF)"
                                        End If
                                        ' A second adhoc pass over the final compute method, which
                                        ' skips if and qf, covers names in whatever ComputeMethod
                                        ' now holds.
                                        AddMissingAdhocs(ea, ea.ComputeMethod)
                                    End If
                                    ' NodeOriginal is the category node created last before the
                                    ' item line, the one the item appears under.
                                    ea.NodeOriginal = tnChild
                                    lvChild.Tag = ea
                                    lvChild.SubItems.Clear()
                                    lvChild.ForeColor = ForeColorSubdued
                                    lvChild.BackColor = BackColorNormal
                                    lvChild.Text = ea.PayItem.ToString()
                                    lvChild.UseItemStyleForSubItems = False
                                    ' Attributes 1 to 4 fill subitems 1 to 4 as in
                                    ' RecursePayitems, so both loaders give the same column
                                    ' layout.
                                    For k As Integer = 1 To 4
                                        lvChild.SubItems.Add(ea.Attributes.Item(k).Value)
                                        lvChild.SubItems.Item(k).BackColor = BackColorData
                                        lvChild.SubItems.Item(k).ForeColor = ForeColorSubdued
                                    Next
                                    lvChild.ImageIndex = SetIcon(ea)
                                    lvPayitems.Items.Add(lvChild)
                                    CType(lvChild.Tag, EntityAttributes).ListViewItemOriginal = lvChild
                                    CType(tnChild.Tag, Collection).Add(lvChild)

                                    Try
                                        For Each st As String In Split(Trim(ea.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", ""), " ")
                                            If Not TextFilterAutoComplete.Contains(st) Then TextFilterAutoComplete.Add(st)
                                        Next
                                    Catch ex As Exception
                                    End Try

                                    ' A number such as 2101A is cut back to 2101 and kept in
                                    ' sufPayItems instead of colPayItems or the pay item
                                    ' autocomplete, while the row still shows the original text;
                                    ' ProcessCategoryPayitems later matches it against full AEC
                                    ' numbers.
                                    If Not PayitemSuffix(ea) Then
                                        PayitemsAutoComplete.Add(lvChild.Text)
                                        Try
                                            If Not colPayItems.Contains(lvChild.Text) Then
                                                Dim v As New List(Of ListViewItem)
                                                v.Add(lvChild)
                                                colPayItems.Add(v, lvChild.Text)
                                            Else
                                                Dim v = colPayItems.Item(lvChild.Text)
                                                If v Is Nothing Then v = New List(Of ListViewItem)
                                                CType(v, List(Of ListViewItem)).Add(lvChild)
                                            End If
                                        Catch ex As Exception
                                            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                        End Try
                                    End If
                                End If
                            Else
                                ' A subcategory is attached under the last node of the level
                                ' above; a level whose parent level has no node yet throws and
                                ' ends the read at the outer Catch.
                                tnChild = tnLevels(level - 1).Nodes.Add(sParts(0))
                                tnChild.ImageIndex = 0
                                If level > tnLevels.Count - 1 Then
                                    ReDim Preserve tnLevels(level + 1)
                                End If
                                tnChild.Name = tnChild.FullPath
                                tnChild.Tag = New Collection
                                tnLevels(level) = tnChild
                                lvChild = New ListViewItem(tnChild.Text, tnChild.ImageIndex)
                                lvChild.BackColor = BackColorNormal
                                lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                                lvChild.SubItems.Add(tnChild.FullPath)
                                lvChild.Name = tnChild.FullPath
                                lvChild.Tag = tnChild
                                lvPayitems.Items.Add(lvChild)
                            End If
                        End If
                    End If
                End While
            End Using
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' Checkboxes are switched on only so Checked can mark nodes. RecurseTreeIdentify checks
        ' every node with pay item rows plus all its ancestors, and getTreeNodesPurgeList collects
        ' the rest. Their header rows then leave the list and the nodes leave the tree, so only
        ' categories with items somewhere below them remain.
        tvPayitems.CheckBoxes = True
        rNodes = New List(Of TreeNode)
        RecurseTreeIdentify(tvPayitems.Nodes)
        getTreeNodesPurgeList(tvPayitems.Nodes)
        Try
            For Each lvItem As ListViewItem In lvPayitems.Items
                Dim tnTag As TreeNode = TryCast(lvItem.Tag, TreeNode)
                ' Only header rows carry a TreeNode; a pay item row's tag fails the TryCast and
                ' the row stays.
                If tnTag IsNot Nothing AndAlso Not tnTag.Checked Then
                    lvItem.Remove()
                End If
            Next
            For Each tnPurge As TreeNode In rNodes
                tnPurge.Remove()
            Next
            tvPayitems.CheckBoxes = False
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        lvPayitems.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Parsed pieces of one computemethod line. Flag is set once such a line is read and gates the
    ''' adhoc and formula completion steps, and Method stays Standard when the line's method is not
    ''' numeric.
    ''' </summary>
    Private Class ComputeMethodObject
        Private _flag As Boolean = False
        Private _method As ComputeMethodEnum = ComputeMethodEnum.Standard
        Private _unit As String = ""
        Private _formulaIn As String = ""
        Private _formulaOut As String = ""

        Public Property Flag() As Boolean
            Get
                Return _flag
            End Get
            Set(ByVal value As Boolean)
                _flag = value
            End Set
        End Property

        Public Property Method() As ComputeMethodEnum
            Get
                Return _method
            End Get
            Set(ByVal value As ComputeMethodEnum)
                _method = value
            End Set
        End Property

        ''' <summary>
        ''' Unit is stored as given but always read upper-cased.
        ''' </summary>
        Public Property Unit() As String
            Get
                Return _unit.ToUpper
            End Get
            Set(ByVal value As String)
                _unit = value
            End Set
        End Property

        Public Property FormulaOut() As String
            Get
                Return _formulaOut
            End Get
            Set(ByVal value As String)
                _formulaOut = value
            End Set
        End Property

        Public Property FormulaIn() As String
            Get
                Return _formulaIn
            End Get
            Set(ByVal value As String)
                _formulaIn = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the text after the first = of FormulaOut up to any second =, so SY=LENGTH*WIDTH
        ''' gives LENGTH*WIDTH. A formula without = gives an empty string, which stops the IF
        ''' wrapping.
        ''' </summary>
        Public ReadOnly Property BaseFormula() As String
            Get
                If InStr(_formulaOut, "=", CompareMethod.Text) > 0 Then
                    Return Split(_formulaOut, "=", , CompareMethod.Text)(1)
                Else
                    Return ""
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Member order matters: the number in a compute method line is converted straight to this
    ''' enum, so 0 to 3 map to Standard, Criteria, Equation and Adhoc.
    ''' </summary>
    Public Enum ComputeMethodEnum
        Standard
        Criteria
        Equation
        Adhoc
    End Enum

    ''' <summary>
    ''' Thins the loaded rows, those before the first row titled FDOTAECCategoryTitle, in two passes
    ''' over rows whose text is numeric once spaces are removed. The first records each number's
    ''' block from subitem 3 and deletes a row when the next row repeats it: same text, description
    ''' starting with this one, same subitem 2, and this row's block blank or equal. The second
    ''' deletes rows with a blank subitem 4, and blockless rows of a number that has a block
    ''' elsewhere. Deletion goes through frmMain.DeleteListItem.
    ''' </summary>
    Private Sub RemoveComputationalPayItems()
        slPayItemsWithBlocks = New SortedList
        Dim blocktext As String = ""
        Try
            For Each lvItem As ListViewItem In lvPayitems.Items
                ' Check for AECMerge Items
                If lvItem.Text = FDOTAECCategoryTitle Then 'AECCategory
                    Exit For
                End If

                ' 0101 1 counts as numeric, as 01011, while 2101A and category titles do not.
                If IsNumeric(Trim(lvItem.Text).Replace(" ", "")) Then
                    blocktext = Trim(lvItem.SubItems(3).Text)
                    If blocktext <> "" Then
                        If Not slPayItemsWithBlocks.Contains(lvItem.Text) Then
                            slPayItemsWithBlocks.Add(lvItem.Text, blocktext)
                        End If
                    End If

                    ' lvItem or lviChild(Equation) - Checking for ComputeMethod
                    Dim chldIdx As Integer = lvItem.Index + 1 '+ 1 for Computation in next listviewitem
                    If chldIdx < lvPayitems.Items.Count Then ' may be less if we are at end of listviewitems
                        Dim lviChild As ListViewItem = lvPayitems.Items(chldIdx)
                        ' InStr with an empty search string returns 1, so a row with a blank
                        ' description matches any following description.
                        If lviChild.Text = lvItem.Text AndAlso
                        InStr(lviChild.SubItems.Item(1).Text, lvItem.SubItems.Item(1).Text, CompareMethod.Text) = 1 AndAlso
                        lviChild.SubItems.Item(2).Text = lvItem.SubItems.Item(2).Text AndAlso
                        (Trim(lvItem.SubItems.Item(3).Text) = "" Or lviChild.SubItems.Item(3).Text = lvItem.SubItems.Item(3).Text) Then
                            frmMain.DeleteListItem(lvItem)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

        Try
            For Each lvItem As ListViewItem In lvPayitems.Items
                ' Remove if it has no quantity, or no block while another instance has one
                If lvItem.Text = FDOTAECCategoryTitle Then
                    Exit For
                End If
                If IsNumeric(Trim(lvItem.Text).Replace(" ", "")) Then
                    If Trim(lvItem.SubItems.Item(4).Text) = "" Then
                        frmMain.DeleteListItem(lvItem)
                    Else
                        If Trim(lvItem.SubItems.Item(3).Text) = "" AndAlso slPayItemsWithBlocks.Contains(lvItem.Text) Then
                            frmMain.DeleteListItem(lvItem)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' When the number starts with a digit and ends with a letter, rewrites ea.PayItem to its
    ''' characters before the first letter, adds ea to sufPayItems and returns True: 0101 1A becomes
    ''' 0101 1 and 2101AB becomes 2101. Anything else returns False and leaves ea unchanged. An
    ''' empty number throws on the index, is logged and returns False.
    ''' </summary>
    Private Function PayitemSuffix(ByVal ea As EntityAttributes) As Boolean
        Try
            If Char.IsDigit(ea.PayItem(0)) AndAlso Char.IsLetter(ea.PayItem(Len(ea.PayItem) - 1)) Then
                ' Modify PayItem number and with Letter Prefix before add to list
                Dim preLetter As String = ""
                For Each chr As Char In ea.PayItem
                    If Char.IsLetter(chr) Then Exit For
                    preLetter = preLetter & chr
                Next
                If preLetter <> "" Then
                    ea.PayItem = preLetter
                    sufPayItems.Add(ea)
                    Return True
                End If
            End If
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Nodes queued for removal by getTreeNodesPurgeList, reset before each purge in
    ''' ImportEntityManagerPayitemDatabase.
    ''' </summary>
    Private rNodes As List(Of TreeNode)


    ''' <summary>
    ''' Post-order: children are visited and queued before their parent, so each unchecked subtree
    ''' is listed from the bottom up.
    ''' </summary>
    Private Sub getTreeNodesPurgeList(ByVal tnodes As TreeNodeCollection)
        Try
            For Each tn As TreeNode In tnodes

                getTreeNodesPurgeList(tn.Nodes)
                If Not tn.Checked Then rNodes.Add(tn)
            Next
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Marks every ancestor up to the root as checked, so the parents of a populated category
    ''' survive the purge.
    ''' </summary>
    Private Sub CheckParent(ByVal cNode As TreeNode)
        While cNode.Parent IsNot Nothing
            cNode.Parent.Checked = True
            cNode = cNode.Parent
        End While
    End Sub

    ''' <summary>
    ''' Post-order walk that checks each node whose Tag collection holds at least one row; nodes
    ''' whose Tag is not a Collection are left as they are.
    ''' </summary>
    Private Sub RecurseTreeIdentify(ByVal tnodes As TreeNodeCollection)
        Try
            For Each tn As TreeNode In tnodes
                RecurseTreeIdentify(tn.Nodes)

                Dim tncol As Collection = TryCast(tn.Tag, Collection)
                If tncol IsNot Nothing AndAlso tncol.Count > 0 Then
                    tn.Checked = True
                    CheckParent(tn)
                End If
            Next
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a compute method from adhocs named after the pay item: a type 3 one supplies the left
    ''' side and a type 5 one the unit, in either order. With adhocs 2101 of type 3 valued LENGTH
    ''' and 2101 of type 5 valued LF, the result is LENGTH=LF, passed through Unquote. Without both,
    ''' ComputeMethod is left as is.
    ''' </summary>
    Private Sub AddMissingFormula(ByVal ea As EntityAttributes)
        Try
            If Not ea.Adhocs Is Nothing Then
                Dim AdhocName As String = ""
                Dim sUnit As String = ""
                For Each ah In ea.Adhocs
                    If ah.Name = ea.PayItem Then
                        Select Case ah.Type
                            Case 3
                                AdhocName = ah.Value
                            Case 5
                                sUnit = ah.Value
                            Case Else
                        End Select
                    End If
                    ' Tested after every adhoc, so the scan ends as soon as both parts are known.
                    If sUnit <> "" AndAlso AdhocName <> "" Then
                        ea.ComputeMethod = Unquote(AdhocName & "=" & sUnit)
                        Exit Sub
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a hidden, locked adhoc valued 1 for each name after the first = of ComputeMethod that
    ''' the item lacks, returning True if any was added. Tokens come from splitting on * / - + ( ) [
    ''' ] , and &gt;, ignoring if, qf, numbers and names containing element_. A name exists if a
    ''' type 2 or 5 adhoc has it as name, or a type 3 adhoc has it as value or a value containing
    ''' the unit plus a colon. For SY=IF(SY&gt;0,SY*QF,(LENGTH*WIDTH/9)*QF) the candidates are sy,
    ''' length and width.
    ''' </summary>
    Private Function AddMissingAdhocs(ByVal ea As EntityAttributes, ByVal ComputeMethod As String) As Boolean
        Dim rslt As Boolean = False
        Try
            If InStr(ComputeMethod, "=", CompareMethod.Text) > 0 Then
                Dim delimChars As Char() = New Char() {"*", "/", "-", "+", "(", ")", "[", "]", ",", ">"}
                Dim exists As Boolean = False
                Dim adhoc As EntityAttributes.Adhoc
                ' Split on = takes only the text between the first and second equals signs.
                For Each sonewpart As String In ComputeMethod.Split("=")(1).Split(delimChars, System.StringSplitOptions.RemoveEmptyEntries)
                    sonewpart = Trim(sonewpart).ToLower
                    If sonewpart <> "if" AndAlso sonewpart <> "qf" AndAlso
                        InStr(sonewpart, "element_", CompareMethod.Text) < 1 AndAlso Not IsNumeric(sonewpart) Then
                        exists = False
                        If Not ea.Adhocs Is Nothing Then
                            For Each adhoc In ea.Adhocs
                                If Not adhoc Is Nothing Then
                                    Select Case adhoc.Type
                                        Case 2, 5
                                            If Unquote(adhoc.Name).ToLower = sonewpart Then
                                                exists = True
                                                Exit For
                                            End If
                                        Case 3
                                            If Unquote(adhoc.Value).ToLower = sonewpart Then
                                                exists = True
                                                Exit For
                                            ElseIf InStr(adhoc.Value, ea.Unit & ":", CompareMethod.Text) > 0 Then
                                                exists = True
                                                Exit For
                                            End If
                                        Case Else
                                    End Select
                                End If
                            Next
                        End If

                        If Not exists Then
                            adhoc = New EntityAttributes.Adhoc
                            adhoc.Name = Quote(sonewpart)
                            adhoc.Type = EntityAttributes.Adhoc.getAHType(adhoc.Name)
                            adhoc.Locked = "1"
                            adhoc.Value = "1"
                            adhoc.Hidden = True
                            rslt = True
                            ea.AddAdhocs(adhoc)
                        End If
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return rslt
    End Function
    ''' <summary>
    ''' Variant driven by the parsed ComputeMethodObject. It splits only on * / - + ( ) [ ], does
    ''' not skip if or qf, and does not set Hidden on the adhocs it adds. Missing names are counted
    ''' in order so that each can take a value matched to its position.
    ''' </summary>
    Private Sub AddMissingAdhocs(ByVal ea As EntityAttributes, ByVal cmo As ComputeMethodObject)
        Try
            If InStr(cmo.FormulaOut, "=", CompareMethod.Text) > 0 Then
                Dim delimChars As Char() = New Char() {"*", "/", "-", "+", "(", ")", "[", "]"}
                Dim exists As Boolean = False
                Dim Adhoc As EntityAttributes.Adhoc
                Dim aCounter As Integer = 0
                For Each sonewpart As String In cmo.FormulaOut.Split("=")(1).Split(delimChars, System.StringSplitOptions.RemoveEmptyEntries)
                    sonewpart = Trim(sonewpart).ToLower
                    If InStr(sonewpart, "element_", CompareMethod.Text) < 1 AndAlso Not IsNumeric(sonewpart) Then
                        exists = False
                        If Not ea.Adhocs Is Nothing Then
                            For Each Adhoc In ea.Adhocs
                                If Not Adhoc Is Nothing Then
                                    Select Case Adhoc.Type
                                        Case 2, 5
                                            If Unquote(Adhoc.Name).ToLower = sonewpart Then
                                                exists = True
                                                Exit For
                                            End If
                                        Case 3
                                            If Unquote(Adhoc.Value).ToLower = sonewpart Then
                                                exists = True
                                                Exit For
                                            End If
                                        Case Else
                                    End Select
                                End If
                            Next
                        End If

                        If Not exists Then
                            aCounter = aCounter + 1
                            Adhoc = New EntityAttributes.Adhoc
                            Adhoc.Name = Quote(sonewpart)
                            Adhoc.Type = EntityAttributes.Adhoc.getAHType(Adhoc.Name)
                            Adhoc.Locked = "1"
                            Adhoc.Value = "1"
                            ' For a Standard method the nth missing name takes piece n of
                            ' FormulaIn split on colons, with piece 0 being where the unit came
                            ' from: FormulaIn A:B:C gives the first missing name B and the second
                            ' C, and a missing piece leaves the value at 1.
                            If cmo.Method = ComputeMethodEnum.Standard Then
                                Try
                                    Adhoc.Value = cmo.FormulaIn.Split(":")(aCounter)
                                Catch
                                End Try
                                Adhoc.Locked = "1"
                            Else
                                ' Other methods give a few known names defaults: weight 110,
                                ' thickness and volume 1, and any other name keeps 1.
                                Select Case sonewpart
                                    Case "weight"
                                        Adhoc.Value = "110"
                                    Case "thickness"
                                        Adhoc.Value = "1"
                                    Case "volume"
                                        Adhoc.Value = "1"
                                End Select
                            End If
                            ea.AddAdhocs(Adhoc)
                        End If
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Appends the AEC branch as the last top-level node with its header row, files every AEC item
    ''' into the leaf categories of AECCategories by number range, and puts whatever remains under
    ''' Uncategorized. Found on each item makes the first matching category in walk order its only
    ''' home. Afterwards the original rows of suffix items are removed, and
    ''' RemoveComputationalPayItems thins the loaded rows. frmMain.UpdateTreeNodes then refreshes
    ''' the queued nodes, even when an exception cut the build short.
    ''' </summary>
    Private Sub ImportAECPayitemDatabase()
        lvPayitems.SuspendLayout()
        ' A new NodesNeedUpdating list means only nodes touched by this import are refreshed at
        ' the end.
        frmMain.NodesNeedUpdating = New List(Of TreeNode)
        Try
            Dim tnRoot, tnGroup As TreeNode
            Dim lvChild As ListViewItem
            ' Added after every loaded category, so the AEC branch is the last top-level node,
            ' which is how SavePayitemDatabase finds and drops it.
            tnRoot = tvPayitems.Nodes.Add(FDOTAECCategoryTitle)
            tnRoot.ImageIndex = 0
            tnRoot.Name = FDOTAECCategoryTitle

            lvChild = New ListViewItem(tnRoot.Text, tnRoot.ImageIndex)
            lvChild.SubItems.Add(tnRoot.FullPath)
            lvChild.Name = tnRoot.FullPath
            lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvChild.BackColor = BackColorNormal
            lvChild.Tag = tnRoot
            lvPayitems.Items.Add(lvChild)

            ' slAECPayitems indexes the items by ID; a repeated ID, which PayItemsSort keeps,
            ' makes Add throw and is only logged as a warning, so the first one stays.
            slAECPayitems = New SortedList

            For Each pitem In pitemsAEC.Items
                Try
                    slAECPayitems.Add(pitem.PayItemID.ID, pitem)
                Catch ex As Exception
                    Log.Warn("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                End Try
            Next

            '<category Title="FILTER All - Common Payitems">

            For Each c In AECCategories.Items
                ' Only entries of the categories type hold categories; other entries in Items are
                ' ignored.
                If c.GetType() Is GetType(payItemCategorizationRulesCategories) Then
                    For Each cat In CType(c, payItemCategorizationRulesCategories).category
                        tnGroup = tnRoot.Nodes.Add(cat.title)

                        tnGroup.ImageIndex = 0
                        tnGroup.Name = cat.description
                        tnGroup.Tag = New Collection
                        lvChild = New ListViewItem(tnGroup.Text, tnGroup.ImageIndex)
                        lvChild.SubItems.Add(cat.description)
                        lvChild.Name = tnGroup.FullPath
                        lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
                        lvChild.BackColor = BackColorNormal
                        lvChild.Tag = tnGroup
                        lvPayitems.Items.Add(lvChild)
                        ' Only leaf categories receive pay items; a category with children
                        ' recurses instead, and its own start and end are not used.
                        If Not cat.category1 Is Nothing Then
                            RecurseSubCategories(cat, tnGroup)
                        Else
                            ProcessCategoryPayitems(tnGroup, cat.start, cat.end)
                        End If
                    Next 'is cat As category
                End If 'is category
            Next 'Not Categories C
            ' Create Other nodes for uncategorized pay items.
            tnGroup = tnRoot.Nodes.Add("Uncategorized")
            tnGroup.ImageIndex = 0
            tnGroup.Name = "Uncategorized"
            tnGroup.Tag = New Collection
            lvChild = New ListViewItem(tnGroup.Text, tnGroup.ImageIndex)
            lvChild.BackColor = BackColorNormal
            lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvChild.SubItems.Add("Uncategorized")
            lvChild.Name = tnGroup.FullPath
            lvChild.Tag = tnGroup
            lvPayitems.Items.Add(lvChild)
            ' 0000 to 9999 takes every item not yet placed, including those whose number parsed as
            ' 0.
            ProcessCategoryPayitems(tnGroup, "0000", "9999")
            ' ProcessCategoryPayitems has inserted numbered copies of these rows, so the cut-back
            ' originals leave the list and their nodes are queued for refreshing without
            ' duplicates.
            For Each ea As EntityAttributes In sufPayItems

                ea.ListViewItemOriginal.Remove()
                If Not frmMain.NodesNeedUpdating.Contains(ea.NodeOriginal) Then
                    frmMain.NodesNeedUpdating.Add(ea.NodeOriginal)
                End If

            Next

            RemoveComputationalPayItems()
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        frmMain.UpdateTreeNodes(frmMain.NodesNeedUpdating)

        lvPayitems.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Same per-category step as the top-level loop, one level deeper: a header row and node for
    ''' each child, recursion while category1 has children, and pay items at the leaves.
    ''' </summary>
    Private Sub RecurseSubCategories(ByVal cat As category, ByVal tn As TreeNode)
        Dim tnGroup As TreeNode

        Dim lvChild As ListViewItem

        '<category Title="FILTER ALD - Aerial Detail">
        For Each catSub In cat.category1

            tnGroup = tn.Nodes.Add(catSub.title)
            tnGroup.ImageIndex = 0

            tnGroup.Name = catSub.description
            tnGroup.Tag = New Collection

            lvChild = New ListViewItem(tnGroup.Text, tnGroup.ImageIndex)
            lvChild.SubItems.Add(catSub.description)
            lvChild.Name = tnGroup.FullPath
            lvChild.Font = New Font(lvPayitems.Font, FontStyle.Italic)
            lvChild.BackColor = BackColorNormal
            lvChild.Tag = tnGroup
            lvPayitems.Items.Add(lvChild)

            If Not catSub.category1 Is Nothing Then
                RecurseSubCategories(catSub, tnGroup)
            Else
                ProcessCategoryPayitems(tnGroup, catSub.start, catSub.end)
            End If
        Next 'catSub In cat.category1 
    End Sub

    ''' <summary>
    ''' Adds to tn every AEC item not yet placed whose leading number lies in start..end; an empty
    ''' end means start alone. The position p of the first space, or the length when there is none,
    ''' decides the leading number. A p of 4 or more takes the first four characters and a p of 2 or
    ''' 3 the first p - 1, so 0101 1 gives 101 and 12 34 gives 12. Unparsable or non-positive IDs
    ''' count as 0. A blank or non-numeric start or end throws before the loop, ending the branch
    ''' build in the caller.
    ''' </summary>
    Private Sub ProcessCategoryPayitems(ByVal tn As TreeNode, ByVal start As String, ByVal [end] As String)
        If [end] = "" Then [end] = start
        Dim iend As Integer = CInt([end])
        Dim i As Integer = CInt(start)
        Dim iPayItemNumber As Integer = 0
        Dim tnChild As ListViewItem
        Dim tnChildNew As ListViewItem
        Dim Coll As New Collection 'As colPayItems
        Dim List As List(Of ListViewItem)
        Dim iStringPoint As Integer = 0
        For Each aitem In pitemsAEC.Items
            Dim _found As Boolean = False
            If Not aitem.Found Then
                ' reject any other but peltelin payitems
                iPayItemNumber = 0
                Try

                    ' Val stops at the first non-numeric character, so an ID starting with a
                    ' letter gives 0 and skips the parsing.
                    If Val(Trim(CStr(aitem.PayItemID.ID)).Replace(" ", "")) > 0 Then
                        Dim pid As String = aitem.PayItemID.ID
                        iStringPoint = InStr(pid, " ", CompareMethod.Text)

                        If iStringPoint = 0 Then
                            iStringPoint = Len(pid)
                        End If

                        If 1 < iStringPoint And iStringPoint < 4 Then
                            iPayItemNumber = CInt(CStr(pid).Substring(0, iStringPoint - 1))
                        ElseIf iStringPoint >= 4 Then
                            iPayItemNumber = CInt(CStr(pid).Substring(0, 4))
                        Else
                            iPayItemNumber = 0
                        End If
                    End If

                Catch
                    iPayItemNumber = 0
                End Try
                ' Three outcomes follow: the number was loaded, so its rows are cloned here; it
                ' extends a suffix item, so a numbered pair is made; or neither, so a new AEC-only
                ' row is added.
                If iPayItemNumber >= i And iPayItemNumber <= iend Then
                    Try
                        aitem.Found = True
                        Dim eaBlock As EntityAttributes ' suffix pay items
                        Dim eaSuffix As EntityAttributes ' suffix pay items
                        Dim eaNumber As EntityAttributes ' suffix pay items
                        ' Single dimension pay item with adhoc vars
                        If colPayItems.Contains(aitem.PayItemID.ID) Then
                            ' For a loaded number, each row in its colPayItems list is cloned into
                            ' this category and linked both ways through NodeAlternate,
                            ' ListViewItemOriginal and ListViewItemAlternate, and original and
                            ' clone switch to ForeColorNormal. The list is then replaced by
                            ' Nothing, so a repeated ID still counts as found here but adds no
                            ' second set of clones.
                            _found = True 'skip adding this one
                            If Not colPayItems.Item(aitem.PayItemID.ID) Is Nothing Then
                                Try
                                    List = CType(colPayItems.Item(aitem.PayItemID.ID), List(Of ListViewItem))
                                    For Each pitem In List
                                        tnChild = pitem
                                        tnChildNew = CType(tnChild.Clone(), ListViewItem)
                                        tnChildNew.Font =
                                            New Font("Segoe UI", 9.0!, GraphicsUnit.Point)
                                        lvPayitems.Items.Add(tnChildNew)
                                        CType(tnChildNew.Tag, EntityAttributes).NodeAlternate = tn
                                        CType(tnChildNew.Tag, EntityAttributes).ListViewItemOriginal = tnChild
                                        CType(tnChild.Tag, EntityAttributes).ListViewItemAlternate = tnChildNew
                                        tnChildNew.ForeColor = ForeColorNormal
                                        tnChildNew.UseItemStyleForSubItems = False
                                        For k As Integer = 1 To 4
                                            tnChildNew.SubItems.Item(k).BackColor = BackColorData
                                            tnChildNew.SubItems.Item(k).ForeColor = ForeColorNormal
                                        Next
                                        tnChild.ForeColor = ForeColorNormal
                                        tnChild.UseItemStyleForSubItems = False
                                        For k As Integer = 1 To 4
                                            tnChild.SubItems.Item(k).BackColor = BackColorData
                                            tnChild.SubItems.Item(k).ForeColor = ForeColorNormal
                                        Next

                                        CType(tn.Tag, Collection).Add(tnChildNew)
                                    Next
                                    colPayItems.Remove(aitem.PayItemID.ID)
                                    colPayItems.Add(Nothing, aitem.PayItemID.ID)
                                Catch ex As Exception
                                End Try
                            End If

                            eaBlock = New EntityAttributes(True)
                            If eaBlock.Adhocs Is Nothing Then
                                If Not aitem.AdhocGroup Is Nothing Then
                                    If Not aitem.AdhocGroup.Adhocs Is Nothing Then
                                        Try
                                            For Each adhoc In aitem.AdhocGroup.Adhocs
                                                eaBlock.AddAdhocs(New EntityAttributes.Adhoc(adhoc.Name,
                                                                                             EntityAttributes.Adhoc.getAHType(adhoc.Name),
                                                                                             "1",
                                                                                             adhoc.Value,
                                                                                             (aitem.UnitOfMeasure.units.ToLower = adhoc.Name.ToLower Or "qf" = adhoc.Name.ToLower)))
                                            Next
                                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                        Catch ex As Exception
                                            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                        End Try
                                    End If
                                End If

                            End If
                        ElseIf isNumber(aitem.PayItemID.ID) AndAlso Len(aitem.PayItemID.ID) > 3 Then
                            ' A numeric ID longer than three characters is compared with the
                            ' number of each suffix item after dropping one, two and then three
                            ' trailing characters and normalizing. Every match inserts a numbered
                            ' copy at the suffix row's position and appends a second copy to this
                            ' category. Both copies carry a merged description, cloned attributes
                            ' and links to each other.
                            Dim payitemId As String = aitem.PayItemID.ID
                            For cnt As Integer = 1 To 3
                                payitemId = Left(payitemId, Len(payitemId) - 1)
                                For Each ea1 As Object In sufPayItems
                                    eaSuffix = TryCast(ea1, EntityAttributes)
                                    If Not eaSuffix Is Nothing AndAlso eaSuffix.PayItem = PayitemNormalize.NormalizePayItem.Normalize(payitemId) Then
                                        _found = True
                                        ' MergeDescriptions combines the suffix item's description
                                        ' with the cleaned AEC description, and both copies get
                                        ' the result.
                                        Dim _desc As String = MergeDescriptions(eaSuffix.Description,
                                                                            CleanupPayitemDescription(aitem.PayItemDescription))
                                        eaNumber = eaSuffix.Clone()
                                        eaBlock = eaSuffix.Clone()
                                        eaNumber.PayItem = aitem.PayItemID.ID
                                        eaBlock.PayItem = aitem.PayItemID.ID

                                        eaNumber.ImportAttribute("description", _desc)
                                        eaBlock.ImportAttribute("description", _desc)
                                        tnChild = CType(eaSuffix.ListViewItemOriginal.Clone(), ListViewItem)
                                        tnChild.Text = aitem.PayItemID.ID
                                        tnChild.SubItems.Item(1).Text = eaNumber.Description()
                                        ' add item
                                        lvPayitems.Items.Insert(eaSuffix.ListViewItemOriginal.Index, tnChild)
                                        ' The numbered copy was inserted at the original row's
                                        ' index, so it sits directly above that row; the original
                                        ' itself is removed later by ImportAECPayitemDatabase.
                                        tnChild.Tag = eaNumber
                                        tnChild.Font = New Font("Segoe UI", 9.0!, GraphicsUnit.Point)
                                        tnChildNew = CType(eaSuffix.ListViewItemOriginal.Clone(), ListViewItem)
                                        tnChildNew.Text = aitem.PayItemID.ID
                                        tnChildNew.SubItems.Item(1).Text = eaBlock.Description()
                                        tnChildNew.Font =
                                            New Font("Segoe UI", 9.0!, GraphicsUnit.Point)
                                        lvPayitems.Items.Add(tnChildNew)
                                        tnChildNew.Tag = eaBlock

                                        ' The numbered copy keeps the suffix item's original
                                        ' category node, while the appended copy records this
                                        ' category as its alternate node.
                                        CType(tnChild.Tag, EntityAttributes).NodeOriginal = CType(eaSuffix.ListViewItemOriginal.Tag, EntityAttributes).NodeOriginal
                                        CType(tnChild.Tag, EntityAttributes).ListViewItemOriginal = tnChild
                                        CType(tnChild.Tag, EntityAttributes).ListViewItemAlternate = tnChildNew
                                        CType(tnChildNew.Tag, EntityAttributes).NodeAlternate = tn
                                        CType(tnChildNew.Tag, EntityAttributes).ListViewItemOriginal = tnChild
                                        CType(tnChildNew.Tag, EntityAttributes).ListViewItemAlternate = tnChildNew

                                        tnChild.ImageIndex = SetIcon(eaNumber)
                                        tnChildNew.ImageIndex = SetIcon(eaBlock)

                                        Dim _textcolor As System.Drawing.Color = ForeColorNormal
                                        tnChild.ForeColor = _textcolor
                                        tnChild.UseItemStyleForSubItems = False
                                        For k As Integer = 1 To 4
                                            tnChild.SubItems.Item(k).BackColor = BackColorData
                                            tnChild.SubItems.Item(k).ForeColor = _textcolor
                                        Next
                                        tnChildNew.ForeColor = _textcolor
                                        tnChildNew.UseItemStyleForSubItems = False
                                        For k As Integer = 1 To 4
                                            tnChildNew.SubItems.Item(k).BackColor = BackColorData
                                            tnChildNew.SubItems.Item(k).ForeColor = _textcolor
                                        Next

                                        'Add into Treeview Collection
                                        CType(tn.Tag, Collection).Add(tnChildNew) 'tree collection -- for Filtering Tree Collection 

                                        ' The numbered copy is also listed in the suffix item's
                                        ' original category node, so it shows there as well.
                                        CType(CType(tnChild.Tag, EntityAttributes).NodeOriginal.Tag, Collection).Add(tnChild) 'tree collection -- for Filtering Tree Collection 

                                    End If

                                Next
                            Next
                        End If
                        ' Unmatched items get a fresh EntityAttributes built from the AEC
                        ' description and compute method, shown subdued in this category only,
                        ' with their own autocomplete entries.
                        If Not _found Then
                            Dim ea2 As New EntityAttributes(True)
                            ea2.ImportAttribute("description", CleanupPayitemDescription(aitem.PayItemDescription))
                            ea2.ImportAttribute("computemethod", Trim(aitem.ComputeMethod))
                            tnChild = New ListViewItem(aitem.PayItemID.ID, SetIcon(ea2))
                            ea2.PayItem = aitem.PayItemID.ID
                            ea2.NodeOriginal = tn 'get node
                            tnChild.Tag = ea2

                            Dim _textcolor As System.Drawing.Color = ForeColorSubdued
                            tnChild.ForeColor = _textcolor
                            tnChild.BackColor = BackColorNormal
                            If Not ea2 Is Nothing Then
                                tnChild.Text = ea2.PayItem.ToString()
                                tnChild.UseItemStyleForSubItems = False
                                For ii As Integer = 1 To 4
                                    tnChild.SubItems.Add(ea2.Attributes.Item(ii).Value)
                                    tnChild.SubItems.Item(ii).BackColor = BackColorData
                                    tnChild.SubItems.Item(ii).ForeColor = _textcolor
                                Next
                            End If

                            CType(tn.Tag, Collection).Add(tnChild) 'tree collection -- for Filtering Tree Collection 
                            lvPayitems.Items.Add(tnChild)
                            CType(tnChild.Tag, EntityAttributes).ListViewItemOriginal = tnChild

                            PayitemsAutoComplete.Add(tnChild.Text)

                            Try
                                For Each st As String In Split(Trim(ea2.Description).Replace(",", " ").Replace("  ", " ").Replace("""", "").Replace("'", ""), " ")
                                    If Not TextFilterAutoComplete.Contains(st) Then TextFilterAutoComplete.Add(st)
                                Next
                            Catch ex As Exception
                            End Try
                        End If
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
                    Catch ex As Exception
                        Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)

                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' A unit adhoc is type 5, named after ea.Unit and locked with 1; SetIcon ignores such adhocs.
    ''' </summary>
    Private Function isUnitsAdhoc(ByVal ah As EntityAttributes.Adhoc, ByVal ea As EntityAttributes) As Boolean
        If Unquote(ah.Name) = ea.Unit AndAlso ah.Type = 5 AndAlso
            Unquote(ah.Locked) = "1" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Any adhoc other than the unit adhoc counts as adhoc data, and the icon then depends also on
    ''' whether ComputeMethod is blank. A Nothing Adhocs collection, or an exception while scanning,
    ''' is treated as having no adhocs.
    ''' </summary>
    Public Function SetIcon(ByVal ea As EntityAttributes) As ImageIcons
        Try
            If Not ea.Adhocs Is Nothing Then
                For Each ah As EntityAttributes.Adhoc In ea.Adhocs
                    If Not isUnitsAdhoc(ah, ea) Then
                        Return SetIcon(True, ea.ComputeMethod)
                    End If
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        Return SetIcon(False, ea.ComputeMethod)
    End Function
    ''' <summary>
    ''' Four icons from two flags: adhoc plus compute method gives AdhocCompute, adhoc alone
    ''' AdhocOnly, compute method alone ComputeMethodOnly, and neither Display; a compute method of
    ''' only spaces counts as blank.
    ''' </summary>
    Private Function SetIcon(ByVal adhoc As Boolean, ByVal compute As String) As ImageIcons

        Dim cm As Boolean = False
        If Trim(compute).Length > 0 Then cm = True

        If adhoc And cm Then
            Return ImageIcons.AdhocCompute
        ElseIf adhoc Then
            Return ImageIcons.AdhocOnly
        ElseIf cm Then
            Return ImageIcons.ComputeMethodOnly
        Else
            Return ImageIcons.Display
        End If
    End Function
    ''' <summary>
    ''' Line reader with one line of pushback, kept in Static variables that persist across calls
    ''' and across files. With Item set, a line whose second character is a colon is held back and
    ''' #EOD# returned, and the next call hands the held line back unchanged. Callers check Peek
    ''' first, since StreamReader.ReadLine returns Nothing at end of stream and Trim on it would
    ''' throw.
    ''' </summary>
    Private Function ReadLine(ByRef sr As StreamReader, Optional ByVal Item As Boolean = False) As String
        Static sItem As String = ""
        Static bItem As Boolean = False
        If bItem Then
            bItem = False
            Return sItem
        Else
            sItem = sr.ReadLine.Trim()
            sItem = Compress(sItem)
            If InStr(sItem, ":") = 2 And Item Then
                bItem = True
                Return "#EOD#"
            Else
                Return sItem
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads PELTELINIntellAssemblyTargetsFile into the shared IntellAssemblyTargets.Instance.
    ''' </summary>
    Public Sub ImportIntellAssemblyTargets()
        IntellAssemblyTargets.Instance.Read(PELTELINIntellAssemblyTargetsFile)
    End Sub

End Module
End Namespace
