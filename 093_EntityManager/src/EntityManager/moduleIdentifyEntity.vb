' Locates pay items in the palette's tree and list views, and installs AutoCAD right-click menus
' that launch pay-item commands. Each tree node's Tag holds a collection of ListViewItem objects.
' The search functions walk the nodes depth-first, root by root, test each node's items, and on a
' hit expand, select and focus both the node and the item through SelectNodeAndListItem.
' FindByItemData matches an entity's attributes column by column, while FindByItemID matches item
' text and skips a given number of earlier hits, which lets SearchItemsTextNextOccurence step
' through results. Option Compare Text makes string comparisons with = and Select Case
' case-insensitive.
Option Compare Text

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows

Namespace EntityManager
Module moduleIdentifyEntity

    Public idContextMenu As ContextMenuExtension 'Displayed in free space ( if not in Object Selection mode )
    ''' <summary>
    ''' Each default-menu item is kept in a field so RemoveAutoCADContextMenus can detach its Click
    ''' handler.
    ''' </summary>
    Public miShowEntityXDataInfo As MenuItem
    Public miAppendEntityXDataInfo As MenuItem
    Public miReplaceEntityXDataInfo As MenuItem
    Public miARegionEntityXDataInfo As MenuItem
    Public miRemoveEntityXDataInfo As MenuItem
    Public miEditEntityXDataInfo As MenuItem
    Public miMatchProperties As MenuItem
    ''' <summary>
    ''' Registered for the Entity runtime class by AddObjectContextMenu. It is Nothing whenever it
    ''' is not installed, which is the condition that allows it to be built again.
    ''' </summary>
    Public idObjContextMenu As ContextMenuExtension
    Public idObjmiContextMenu As MenuItem 'Displayed when an object is selected first
    Public miObjShowEntityXDataInfo As MenuItem
    Public miObjAppendEntityXDataInfo As MenuItem
    Public miObjReplaceEntityXDataInfo As MenuItem
    Public miObjRemoveEntityXDataInfo As MenuItem
    Public miObjEditEntityXDataInfo As MenuItem
    Public miObjMatchProperties As MenuItem
    ''' <summary>
    ''' These titles are both the menu captions and the keys that eventHandlerPayItemsMenuItemClick
    ''' dispatches on, so they must stay distinct from one another.
    ''' </summary>
    Public Const MAIN_CONTEXTMENU_TITLE As String = "PELTELIN Entity Manager"
    Public Const SHOW_ENTITY_XDATA_TITLE As String = "Show pay item data"
    Public Const APPEND_ENTITY_XDATA_TITLE As String = "Append pay items"
    Public Const REPLACE_ENTITY_XDATA_TITLE As String = "Replace pay items"
    Public Const REGION_ENTITY_XDATA_TITLE As String = "Fill region and attach pay items"
    Public Const REMOVE_ENTITY_XDATA_TITLE As String = "Remove pay item data"
    Public Const EDIT_ENTITY_XDATA_TITLE As String = "Edit pay items"
    Public Const MATCH_PROPERTIES_TITLE As String = "Match Properties"

    ''' <summary>
    ''' Reads the buffer in order: once a 1001 entry naming AeccUiQTOEntityPayItemData is seen, the
    ''' first 1000 string after it is returned, trimmed. Returns an empty string when that name is
    ''' absent or no string follows it.
    ''' </summary>
    Function getPayitemFromAeccUiQTOEntityPayItemData(_resultBuffer As ResultBuffer) As String

        Dim payItemFound As String
        Dim tvXDatatypeCode As Boolean = False

        For Each tv As TypedValue In _resultBuffer
            '1001 is the registered application name
            If tv.TypeCode = 1001 AndAlso tv.Value = "AeccUiQTOEntityPayItemData" Then
                tvXDatatypeCode = True
            End If
            '1000 is an extended data string
            If tv.TypeCode = 1000 And tvXDatatypeCode Then
                payItemFound = Trim(CStr(tv.Value))
                Return payItemFound
            End If
        Next
        Return ""

    End Function

    ''' <summary>
    ''' Runs the same two-pass search, but because a literal is passed for MatchesPayItemOnly, the
    ''' caller cannot tell which pass matched.
    ''' </summary>
    Public Function FindByItemData(ea As EntityAttributes, _
                                   Optional ByPayItemNameOnly As Boolean = False) As Boolean

        Return FindByItemData(ea, ByPayItemNameOnly, False)

    End Function

    ''' <summary>
    ''' Searches the whole tree in up to two passes and returns on the first hit. The first pass
    ''' needs pay item, description, layer and block or linetype to match and is skipped when
    ''' ByPayItemNameOnly is True; the second needs only the pay item. For example, an entity
    ''' A1/Curb/L1 against a list item A1/Curb/L2 fails the first pass at the layer test, then
    ''' succeeds in the second with MatchesPayItemOnly True.
    ''' </summary>
    Public Function FindByItemData(ea As EntityAttributes, _
                                   ByPayItemNameOnly As Boolean, _
                                   ByRef MatchesPayItemOnly As Boolean) As Boolean
        'To speed this along, look for any matching item name, and then 
        'look for the remaining pay item data.
        'Find matching item
        If moduleMain.lvPayitems.Visible = False Then
            ' The searches read and select within lvPayitems, so the unfiltered list is shown and
            ' the filtered one hidden before searching.
            moduleMain.lvPayitems.Visible = True
            moduleMain.lvFilteredPayitems.Visible = False
        End If
        ' Cleared so the Finally block sees only what this call recorded; ItemDataFound writes
        ' these fields as a side effect.
        FoundTN = Nothing
        FoundLVI = Nothing
        Try
            MatchesPayItemOnly = False
            'clears the current selection before searching
            moduleMain.lvPayitems.SelectedItems.Clear()

            'FIRST ... we want to search all pay items that match (key: payitem, description, layer, blockname/linetype)
            If ByPayItemNameOnly = False Then
                For Each tn As TreeNode In moduleMain.tvPayitems.Nodes
                    If ItemDataFound(ea, tn, False) Then
                        Return True
                    Else
                        If RecurseDataTreeNodes(ea, tn, False) Then
                            Return True
                        End If
                    End If
                Next
            End If

            ' Set before the second pass so that a Return from it reports a pay-item-only match.
            MatchesPayItemOnly = True
            'SECOND ... we will search for just the pay item number
            For Each tn As TreeNode In moduleMain.tvPayitems.Nodes
                If ItemDataFound(ea, tn, True) Then
                    Return True
                Else
                    If RecurseDataTreeNodes(ea, tn, True) Then
                        Return True
                    End If
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Finally
            ' Runs on every exit, including the Return True paths and caught exceptions. A partial
            ' first-pass match always means the second pass finds a pay-item hit, which overwrites
            ' these fields. With no hit at all, SelectedPayitem is cleared.
            If FoundTN IsNot Nothing AndAlso FoundLVI IsNot Nothing Then
                SelectNodeAndListItem(FoundTN, FoundLVI)
            Else
                moduleMain.SelectedPayitem = Nothing
            End If

        End Try
        ' Reached only when neither pass matched or an exception was caught, so the flag never
        ' claims a pay-item-only match on failure.
        MatchesPayItemOnly = False
        Return False

    End Function

    ''' <summary>
    ''' Pre-order walk of ptn's descendants: each child's own items are tested before its subtree,
    ''' and the walk stops at the first hit.
    ''' </summary>
    Private Function RecurseDataTreeNodes(ea As EntityAttributes, ptn As TreeNode, byPayitemOnly As Boolean) As Boolean
        For Each tn As TreeNode In ptn.Nodes
            If ItemDataFound(ea, tn, byPayitemOnly) = True Then
                Return True
            Else
                If RecurseDataTreeNodes(ea, tn, byPayitemOnly) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Nodes without a Tag never match. Each item's Text and SubItems 1 to 3 are compared, trimmed
    ''' and ignoring case, with the entity's pay item, description, layer and block or linetype, in
    ''' that order. FoundTN and FoundLVI are set as soon as the pay item matches, so they can point
    ''' at a partial match even when this returns False.
    ''' </summary>
    Private Function ItemDataFound(ea As EntityAttributes, tn As TreeNode, byPayitemOnly As Boolean) As Boolean
        If tn.Tag IsNot Nothing Then
            Try
                Dim payitem As String = Trim(ea.PayItem)
                Dim itemdesc As String = Trim(ea.Description)
                Dim itemlayer As String = Trim(ea.Layer)
                Dim itemBlkLinetype As String = Trim(ea.Block)

                For Each l As ListViewItem In tn.Tag
                    If payitem = Trim(l.Text) Then
                        FoundTN = tn
                        FoundLVI = l
                        ' In pay-item-only mode, the first item with the same pay item wins
                        ' whatever the other columns hold.
                        If byPayitemOnly = True Then
                            Return True
                        Else
                            If itemdesc = Trim(l.SubItems(1).Text) Then
                                FoundTN = tn
                                FoundLVI = l
                                If itemlayer = Trim(l.SubItems(2).Text) Then
                                    FoundTN = tn
                                    FoundLVI = l
                                    If itemBlkLinetype = Trim(l.SubItems(3).Text) Then
                                        FoundTN = tn
                                        FoundLVI = l
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                ' A failure while reading the tag or an item is logged, and this node reports no
                ' match without checking its remaining items.
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Hits counted so far by FindByItemID. It persists between calls and returns to 0 when a hit
    ''' is selected or when SearchItemsTextNextOccurence meets a miss.
    ''' </summary>
    Private FoundCount As Integer = 0
    ''' <summary>
    ''' Last node and item recorded by ItemDataFound; FindByItemData selects them in its Finally
    ''' block.
    ''' </summary>
    Private FoundTN As TreeNode = Nothing
    Private FoundLVI As ListViewItem = Nothing

    ''' <summary>
    ''' Finds item in treeview and listview.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="WildCard"></param>
    ''' <param name="Count"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindByItemID(id As String, _
                                 Optional WildCard As Boolean = False, _
                                 Optional Count As Integer = 0) As Boolean
        ' Walks the tree in the same pre-order as FindByItemData. It selects the first item whose
        ' text equals id, or, with WildCard, contains it, once Count earlier hits have been passed
        ' over. A blank id returns False without touching the view. Both tests ignore case: id is
        ' lowercased here and compared with lowercased item text.
        If moduleMain.lvPayitems.Visible = False Then
            moduleMain.lvPayitems.Visible = True
            moduleMain.lvFilteredPayitems.Visible = False
        End If
        If Trim(id) <> "" Then
            Try
                'clears the current selection before searching
                moduleMain.lvPayitems.SelectedItems.Clear()
                For Each tn As TreeNode In moduleMain.tvPayitems.Nodes
                    If ItemIDFound(id.ToLower, tn, WildCard, Count) Then
                        Return True
                    Else
                        If RecurseIDTreeNodes(id.ToLower, tn, WildCard, Count) Then
                            Return True
                        End If
                    End If
                Next

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same walk as RecurseDataTreeNodes, applied to ItemIDFound. FoundCount keeps growing across
    ''' nodes, so Count counts hits over the whole tree.
    ''' </summary>
    Private Function RecurseIDTreeNodes(id As String, ptn As TreeNode, WildCard As Boolean, Count As Integer) As Boolean
        For Each tn As TreeNode In ptn.Nodes
            If ItemIDFound(id, tn, WildCard, Count) = True Then
                Return True
            Else
                If RecurseIDTreeNodes(id, tn, WildCard, Count) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Each matching item raises FoundCount, and a hit is taken only once FoundCount exceeds Count.
    ''' For example, with items A1, A10, B1, id a1, WildCard True and Count 1: A1 matches exactly,
    ''' makes FoundCount 1 and is skipped; A10 contains a1, makes FoundCount 2 and is selected. The
    ''' exact test comes first, so an item is counted only once.
    ''' </summary>
    Private Function ItemIDFound(id As String, tn As TreeNode, WildCard As Boolean, Count As Integer) As Boolean
        If tn.Tag IsNot Nothing Then
            Try
                For Each l As ListViewItem In tn.Tag
                    If Trim(l.Text).ToLower = id Then
                        FoundCount += 1
                        ' FoundCount is reset before selecting so the next search counts from
                        ' zero.
                        If FoundCount = 0 Or FoundCount > Count Then
                            FoundCount = 0
                            SelectNodeAndListItem(tn, l)
                            Return True
                        Else
                            Continue For
                        End If

                    ElseIf WildCard = True AndAlso InStr(l.Text, id, CompareMethod.Text) > 0 Then
                        FoundCount += 1
                        If FoundCount = 0 Or FoundCount > Count Then
                            FoundCount = 0
                            SelectNodeAndListItem(tn, l)
                            Return True
                        End If
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Expands the tree down to tn and selects it, then selects, scrolls to and focuses the list
    ''' item, so both views show the hit.
    ''' </summary>
    Private Sub SelectNodeAndListItem(tn As TreeNode, l As ListViewItem)
        tn.EnsureVisible()
        moduleMain.tvPayitems.SelectedNode = tn
        l.Selected = True
        l.EnsureVisible()
        moduleMain.lvPayitems.FocusedItem = l
    End Sub

    ''' <summary>
    ''' Number of matches for SearchItemsTextNextOccurence to skip. It starts at -1 so the first
    ''' forward request becomes 0 and selects the first match.
    ''' </summary>
    Private Count As Integer = -1

    ''' <summary>
    ''' Restarts the text search at the first match. Count is reset even when the box holds only the
    ''' prompt or nothing; in that case focus returns to the box and no search runs.
    ''' </summary>
    Public Sub SearchItemsTextNext()

        If moduleMain.lvPayitems.Visible = False Then
            moduleMain.lvPayitems.Visible = True
            moduleMain.lvFilteredPayitems.Visible = False
        End If
        Dim textitem As String = Trim(moduleMain.frmMain.ToolStripTextBoxSearch.Text)
        Count = 0
        If textitem = UCEntityManager.SearchTextPrompt Or textitem = "" Then
            moduleMain.frmMain.ToolStripTextBoxSearch.Focus()
            Exit Sub
        End If


        ' Wildcard search with nothing skipped, so the first item whose text contains the entry is
        ' selected.
        If Not FindByItemID(Trim(textitem), True, 0) Then
            Beep()
            moduleUtilities.ed_WriteMessage("No match found.")
        End If

    End Sub

    ''' <summary>
    ''' A True call raises Count by one, so FindByItemID, which rescans from the top, skips one more
    ''' match than before; False restarts at the first match. For example, after three matches have
    ''' been shown, Count is 2. The next call tries 3, misses and reports the end, then the call
    ''' after selects the first match again.
    ''' </summary>
    Public Sub SearchItemsTextNextOccurence(NextItem As Boolean)

        If moduleMain.lvPayitems.Visible = False Then
            moduleMain.lvPayitems.Visible = True
            moduleMain.lvFilteredPayitems.Visible = False
        End If
        Dim textitem As String = Trim(moduleMain.frmMain.ToolStripTextBoxSearch.Text)
        If textitem = UCEntityManager.SearchTextPrompt Or textitem = "" Then
            moduleMain.frmMain.ToolStripTextBoxSearch.Focus()
            Exit Sub
        End If
        If NextItem = True Then
            Count += 1
        Else
            Count = 0
        End If


        If Not FindByItemID(Trim(textitem), True, Count) Then
            ' "End of pay items." is shown only when at least one match was passed over. A miss
            ' at Count 0 reports "No match found."
            If Count > 0 Then
                moduleUtilities.ed_WriteMessage("End of pay items.")
            Else
                moduleUtilities.ed_WriteMessage("No match found.")
            End If

            Beep()
            ' Resetting to -1 and clearing the hits counted during the failed walk makes the next
            ' forward call wrap to the first match.
            Count = -1
            FoundCount = 0
        End If

    End Sub

    ''' <summary>
    ''' Each Add method skips building when its extension already exists, so calling this again adds
    ''' no second copy.
    ''' </summary>
    Public Sub InstallAutoCADContextMenus()
        AddObjectContextMenu()
        AddDefaultContextMenu()
    End Sub

    Public Sub AddDefaultContextMenu()

        Try

            ' Built and registered only while the field is Nothing; RemoveAutoCADContextMenus sets
            ' it back to allow a rebuild.
            If idContextMenu Is Nothing Then
                idContextMenu = New ContextMenuExtension
                With idContextMenu
                    .Title = MAIN_CONTEXTMENU_TITLE

                    miShowEntityXDataInfo = New MenuItem(SHOW_ENTITY_XDATA_TITLE, My.Resources.id16x16)
                    AddHandler miShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miShowEntityXDataInfo)

                    ' An item with empty text serves as a separator below the show item.
                    .MenuItems.Add(New MenuItem(""))
                    miAppendEntityXDataInfo = New MenuItem(APPEND_ENTITY_XDATA_TITLE, My.Resources.AssignPayitems1)
                    AddHandler miAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miAppendEntityXDataInfo)

                    miReplaceEntityXDataInfo = New MenuItem(REPLACE_ENTITY_XDATA_TITLE, My.Resources.ReplacePayitems1)
                    AddHandler miReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miReplaceEntityXDataInfo)

                    ' Region filling appears only in this menu, not in the object-selection menu.
                    miARegionEntityXDataInfo = New MenuItem(REGION_ENTITY_XDATA_TITLE, My.Resources.AssignArea1)
                    AddHandler miARegionEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miARegionEntityXDataInfo)

                    miRemoveEntityXDataInfo = New MenuItem(REMOVE_ENTITY_XDATA_TITLE, My.Resources.RemovePayitems1)
                    AddHandler miRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miRemoveEntityXDataInfo)

                    miEditEntityXDataInfo = New MenuItem(EDIT_ENTITY_XDATA_TITLE, My.Resources.EditPayitems1)
                    AddHandler miEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miEditEntityXDataInfo)

                    miMatchProperties = New MenuItem(MATCH_PROPERTIES_TITLE, My.Resources.MatchProp1)
                    AddHandler miMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miMatchProperties)

                End With
                Application.AddDefaultContextMenuExtension(idContextMenu)

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the menu for selected objects, with the same titles and shared handler as the default
    ''' menu minus region filling. It registers the menu against the Entity runtime class and is
    ''' guarded by idObjContextMenu being Nothing.
    ''' </summary>
    Public Sub AddObjectContextMenu()


        Try


            If idObjContextMenu Is Nothing Then

                idObjContextMenu = New ContextMenuExtension
                With idObjContextMenu
                    .Title = MAIN_CONTEXTMENU_TITLE

                    miObjShowEntityXDataInfo = New MenuItem(SHOW_ENTITY_XDATA_TITLE, My.Resources.id16x16)
                    AddHandler miObjShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjShowEntityXDataInfo)

                    miObjAppendEntityXDataInfo = New MenuItem(APPEND_ENTITY_XDATA_TITLE, My.Resources.AssignPayitems1)
                    AddHandler miObjAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjAppendEntityXDataInfo)

                    miObjReplaceEntityXDataInfo = New MenuItem(REPLACE_ENTITY_XDATA_TITLE, My.Resources.ReplacePayitems1)
                    AddHandler miObjReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjReplaceEntityXDataInfo)

                    miObjRemoveEntityXDataInfo = New MenuItem(REMOVE_ENTITY_XDATA_TITLE, My.Resources.RemovePayitems1)
                    AddHandler miObjRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjRemoveEntityXDataInfo)

                    miObjEditEntityXDataInfo = New MenuItem(EDIT_ENTITY_XDATA_TITLE, My.Resources.EditPayitems1)
                    AddHandler miObjEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjEditEntityXDataInfo)

                    miObjMatchProperties = New MenuItem(MATCH_PROPERTIES_TITLE, My.Resources.MatchProp1)
                    AddHandler miObjMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miObjMatchProperties)

                    ' A trailing empty-text item closes the group as a separator.
                    .MenuItems.Add(New MenuItem(""))
                End With
                Application.AddObjectContextMenuExtension(RXObject.GetClass(GetType(Entity)), idObjContextMenu)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Shared Click handler for every item in both menus, dispatching on the caption. Append and
    ''' Replace call the form's toolbar handlers directly, passing the menu item as sender. The
    ''' others queue a command string whose trailing space ends the command input, as Enter would.
    ''' </summary>
    Private Sub eventHandlerPayItemsMenuItemClick(sender As Object, e As EventArgs)
        Dim menuitem As MenuItem = TryCast(sender, MenuItem)
        If menuitem IsNot Nothing Then
            Select Case menuitem.Text
                Case SHOW_ENTITY_XDATA_TITLE
                    moduleUtilities.SendStringToExecute("PELTELIN_EMX_IdentifyEntity ", True, False, False)
                Case APPEND_ENTITY_XDATA_TITLE
                    moduleMain.frmMain.ToolStripButtonAppendsPayitems_Click(sender, e)
                Case REPLACE_ENTITY_XDATA_TITLE
                    moduleMain.frmMain.ToolStripButtonReplacePayitems_Click(sender, e)
                Case REGION_ENTITY_XDATA_TITLE
                    moduleUtilities.SendStringToExecute("PELTELIN_EMX_Fill_Region ", True, False, False)
                Case REMOVE_ENTITY_XDATA_TITLE
                    moduleUtilities.SendStringToExecute("PELTELIN_EMX_RemovesAllPayitemData ", True, False, False)
                Case EDIT_ENTITY_XDATA_TITLE
                    moduleUtilities.SendStringToExecute("PELTELIN_EMX_EditEntityData ", True, False, False)
                Case MATCH_PROPERTIES_TITLE
                    moduleUtilities.SendStringToExecute("PELTELIN_EMX_MatchProperties ", True, False, False)
            End Select
        End If

    End Sub


    ''' <summary>
    ''' Detaches the item handlers, then unregisters each extension, object menu first, mirroring
    ''' installation. The null checks let this run before install or twice in a row. Extension
    ''' fields return to Nothing so the Add methods can build fresh menus later.
    ''' </summary>
    Public Sub RemoveAutoCADContextMenus()

        Try

            'Remove subscriptions to the MenuItems
            If miObjShowEntityXDataInfo IsNot Nothing Then RemoveHandler miObjShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjAppendEntityXDataInfo IsNot Nothing Then RemoveHandler miObjAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjReplaceEntityXDataInfo IsNot Nothing Then RemoveHandler miObjReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjRemoveEntityXDataInfo IsNot Nothing Then RemoveHandler miObjRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjEditEntityXDataInfo IsNot Nothing Then RemoveHandler miObjEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjMatchProperties IsNot Nothing Then RemoveHandler miObjMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick

            'Remove the context menu
            If Not idObjContextMenu Is Nothing Then
                Application.RemoveObjectContextMenuExtension(RXObject.GetClass(GetType(Entity)), idObjContextMenu)
                idObjContextMenu = Nothing
            End If

            'Remove subscriptions to the MenuItems
            If miShowEntityXDataInfo IsNot Nothing Then RemoveHandler miShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miAppendEntityXDataInfo IsNot Nothing Then RemoveHandler miAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miReplaceEntityXDataInfo IsNot Nothing Then RemoveHandler miReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miARegionEntityXDataInfo IsNot Nothing Then RemoveHandler miARegionEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miRemoveEntityXDataInfo IsNot Nothing Then RemoveHandler miRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miEditEntityXDataInfo IsNot Nothing Then RemoveHandler miEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miMatchProperties IsNot Nothing Then RemoveHandler miMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick


            'Remove the context menu
            If Not idContextMenu Is Nothing Then
                Application.RemoveDefaultContextMenuExtension(idContextMenu)
                idContextMenu = Nothing
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

End Module
End Namespace
