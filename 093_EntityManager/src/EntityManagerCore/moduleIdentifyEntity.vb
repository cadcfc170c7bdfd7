' Finds pay items in the Entity Manager's pay item tree and list, and registers AutoCAD
' right-click menus that launch the pay item commands. Tree nodes carry ListViewItems in their
' Tag. FindByItemData matches an entity's pay item, description, layer and block against those
' items. FindByItemID and the two search subs match typed text instead, stepping through repeated
' hits with the module-level Count and FoundCount, and every search walks the tree depth-first and
' selects its hit. InstallAutoCADContextMenus builds a default menu and an entity object menu
' once, and RemoveAutoCADContextMenus detaches and unregisters them so they can be built again.
Option Compare Text
Option Explicit On
Option Infer Off


Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

Imports EntityManagerCore.moduleUtilities
Imports EntityManagerCore.moduleMain
Imports EntityManagerCore.Main
Imports System.Windows.Forms
Imports MenuItem = Autodesk.AutoCAD.Windows.MenuItem

Namespace EntityManagerCore
Module moduleIdentifyEntity

    ''' <summary>
    ''' Stays Nothing until AddDefaultContextMenu registers the menu, and is set back to Nothing on
    ''' removal; that check is what stops a second registration.
    ''' </summary>
    Public idContextMenu As ContextMenuExtension = Nothing
    ''' <summary>
    ''' Kept in fields so RemoveAutoCADContextMenus can detach the Click handlers attached to them.
    ''' </summary>
    Public miShowEntityXDataInfo, miAppendEntityXDataInfo, miReplaceEntityXDataInfo, miARegionEntityXDataInfo As MenuItem
    Public miRemoveEntityXDataInfo, miEditEntityXDataInfo, miMatchProperties As MenuItem
    ''' <summary>
    ''' Each title below is both a menu label and the key eventHandlerPayItemsMenuItemClick compares
    ''' against, so titles must stay distinct; under Option Compare Text that comparison ignores
    ''' case.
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
    ''' Object menu counterpart of idContextMenu, with the same rule that Nothing means not
    ''' registered.
    ''' </summary>
    Public idObjContextMenu As ContextMenuExtension
    Public idObjmiContextMenu As MenuItem
    Public miObjShowEntityXDataInfo, miObjAppendEntityXDataInfo, miObjReplaceEntityXDataInfo As MenuItem
    Public miObjRemoveEntityXDataInfo, miObjEditEntityXDataInfo, miObjMatchProperties As MenuItem

    ''' <summary>
    ''' Number of matching pay items passed over in the current text search; FindByItemID does not
    ''' clear it on entry, so it relies on being 0 after the last hit or after the reset in
    ''' SearchItemsTextNextOccurence.
    ''' </summary>
    Private FoundCount As Integer = 0
    ''' <summary>
    ''' Tree node and list item of the latest pay item name hit in FindByItemData, which its Finally
    ''' block selects.
    ''' </summary>
    Private FoundTN As TreeNode = Nothing
    Private FoundLVI As ListViewItem = Nothing
    ''' <summary>
    ''' How many matches the next occurrence search skips; SearchItemsTextNext sets it to 0 and
    ''' reaching the end sets it to -1, so the following step wraps to the first match.
    ''' </summary>
    Private Count As Integer = -1

    ''' <summary>
    ''' Returns the first ASCII string after the AeccUiQTOEntityPayItemData app name, trimmed, or an
    ''' empty string when there is none. The app name compare ignores case under Option Compare
    ''' Text, and once the name is seen the flag is never cleared, so the string taken is the first
    ''' one anywhere after it in the buffer.
    ''' </summary>
    Public Function getPayitemFromAeccUiQTOEntityPayItemData(_resultBuffer As ResultBuffer) As String
        Dim bGroupFound As Boolean = False
        Dim rbEnum As ResultBufferEnumerator = _resultBuffer.GetEnumerator()
        Dim rb As TypedValue

        While rbEnum.MoveNext()
            rb = rbEnum.Current()
            If rb.TypeCode = DxfCode.ExtendedDataRegAppName Then

                If rb.Value = "AeccUiQTOEntityPayItemData" Then bGroupFound = True
            End If
            If rb.TypeCode = DxfCode.ExtendedDataAsciiString And bGroupFound = True Then
                getPayitemFromAeccUiQTOEntityPayItemData = Trim(rb.Value)
                Exit Function
            End If
        End While
        getPayitemFromAeccUiQTOEntityPayItemData = ""
    End Function

    ''' <summary>
    ''' Convenience overload that discards whether only the pay item name matched.
    ''' </summary>
    Public Function FindByItemData(ea As EntityAttributes, Optional ByPayItemNameOnly As Boolean = False) As Boolean
        Dim MatchesPayItemOnly As Boolean = False
        Return FindByItemData(ea, ByPayItemNameOnly, MatchesPayItemOnly)
    End Function

    ''' <summary>
    ''' Selects the list entry matching the entity, first requiring pay item, description, layer and
    ''' block to match (skipped when ByPayItemNameOnly), then the pay item name alone.
    ''' MatchesPayItemOnly comes back True only when the second pass gave the hit. Example: an
    ''' entity whose layer differs from every entry still finds the entry with its pay item name,
    ''' with MatchesPayItemOnly True.
    ''' </summary>
    Public Function FindByItemData(ea As EntityAttributes, ByPayItemNameOnly As Boolean, ByRef MatchesPayItemOnly As Boolean) As Boolean

            ' Results are shown in lvPayitems, so the filtered list is swapped out for it.
            If Not lvPayitems.Visible Then
                lvPayitems.Visible = True
                lvFilteredPayitems.Visible = False
            End If
            ' Cleared so the Finally block can tell whether this call found anything.
            FoundTN = Nothing
            FoundLVI = Nothing
        Try
            MatchesPayItemOnly = False
            lvPayitems.SelectedItems.Clear()
            'first exact match of all ListviewItem properties
            '     id-> pay item name, description block name, layer name, cell name 
            If Not ByPayItemNameOnly Then
                For Each tn As TreeNode In tvPayitems.Nodes
                    If ItemDataFound(ea, tn, False) Then Return True
                    If RecurseDataTreeNodes(ea, tn, False) Then Return True
                Next
            End If
            'no exact itemdata found match only the pay item name
            MatchesPayItemOnly = True
            ' MatchesPayItemOnly is set before this pass so any Return inside it reports a
            ' name-only hit; the first entry in tree order whose name matches wins.
            For Each tn As TreeNode In tvPayitems.Nodes
                If ItemDataFound(ea, tn, True) Then Return True
                If RecurseDataTreeNodes(ea, tn, True) Then Return True
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Finally
            ' Finally also runs on each Return above, so selection happens here in one place; with
            ' no hit the selected pay item is cleared.
            If FoundTN IsNot Nothing AndAlso FoundLVI IsNot Nothing Then
                SelectNodeAndListItem(FoundTN, FoundLVI)
            Else
                SelectedPayitem = Nothing
            End If
        End Try
        ' Reached only when neither pass matched or an exception was logged.
        MatchesPayItemOnly = False
        Return False
    End Function

    ''' <summary>
    ''' Depth-first walk: each child is tested, then its own subtree, before the next sibling, and
    ''' the first hit ends the walk.
    ''' </summary>
    Private Function RecurseDataTreeNodes(ea As EntityAttributes, ptn As TreeNode, byPayitemOnly As Boolean) As Boolean

        For Each tn As TreeNode In ptn.Nodes
            If ItemDataFound(ea, tn, byPayitemOnly) Then Return True
            If RecurseDataTreeNodes(ea, tn, byPayitemOnly) Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Compares each ListViewItem in the node's Tag, trimmed and case-insensitive under Option
    ''' Compare Text, in the order pay item text, subitem 1 description, subitem 2 layer, subitem 3
    ''' block. Any pay item hit is recorded in FoundTN and FoundLVI even if later fields differ, so
    ''' a failed full pass can leave a partial hit recorded; True needs all four equal, or only the
    ''' pay item when byPayitemOnly.
    ''' </summary>
    Private Function ItemDataFound(ea As EntityAttributes, tn As TreeNode, byPayitemOnly As Boolean) As Boolean 
            If tn.Tag IsNot Nothing Then
            Try
                Dim delimitedpayitem As String = Trim(ea.PayItem)
                Dim delimitedDesc As String = Trim(ea.Description)
                Dim delimitedLayer As String = Trim(ea.Layer)
                Dim delimitedBlock As String = Trim(ea.Block)
                ' Tag is late bound here; an exception, such as from a missing subitem, is logged
                ' and ends the check of this node with False.
                For Each lvi As ListViewItem In tn.Tag
                    If delimitedpayitem = Trim(lvi.Text) Then
                        FoundTN = tn
                        FoundLVI = lvi
                        If byPayitemOnly Then Return True
                        If delimitedDesc = Trim(lvi.SubItems(1).Text) Then
                            FoundTN = tn
                            FoundLVI = lvi
                            If delimitedLayer = Trim(lvi.SubItems(2).Text) Then
                                FoundTN = tn
                                FoundLVI = lvi
                                If delimitedBlock = Trim(lvi.SubItems(3).Text) Then
                                    FoundTN = tn
                                    FoundLVI = lvi
                                    Return True
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            End If
            Return False

    End Function
   'not mandatory search only by id (start of payitem name
    'search items recursively
    Public Function FindByItemID(id As String, Optional WildCard As Boolean = False, Optional Count As Integer = 0) As Boolean

        ' Searches for a pay item whose name equals id, or contains it when WildCard, ignoring
        ' case, and selects the match after skipping Count earlier ones; the Count parameter hides
        ' the module-level field of the same name.
        If Not lvPayitems.Visible Then
            lvPayitems.Visible = True
            lvFilteredPayitems.Visible = False
        End If
        ' A blank id matches nothing and leaves the selection untouched.
        If Trim(id) = "" Then Return False
        Try
            lvPayitems.SelectedItems.Clear()
            For Each tn As TreeNode In tvPayitems.Nodes
                ' id is lowercased once here because ItemIDFound compares it with lowercased item
                ' text.
                If ItemIDFound(id.ToLower, tn, WildCard, Count) Then Return True
                If RecurseIDTreeNodes(id.ToLower, tn, WildCard, Count) Then Return True
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same depth-first order as RecurseDataTreeNodes, so occurrence numbers follow tree order.
    ''' </summary>
    Private Function RecurseIDTreeNodes(id As String, ptn As TreeNode, WildCard As Boolean, Count As Integer) As Boolean

        For Each tn As TreeNode In ptn.Nodes
            If ItemIDFound(id, tn, WildCard, Count) Then Return True
            If RecurseIDTreeNodes(id, tn, WildCard, Count) Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Each matching item raises FoundCount; the first match whose count exceeds Count is selected
    ''' and resets FoundCount to 0. Example with Count 2: the first and second matches are passed
    ''' over and the third is selected. An item matches exactly or, only when not exact, by
    ''' substring, so no item counts twice.
    ''' </summary>
    Private Function ItemIDFound(id As String, tn As TreeNode, WildCard As Boolean, Count As Integer) As Boolean

        If tn.Tag IsNot Nothing Then
            Try
                For Each lvi As ListViewItem In tn.Tag
                    If Trim(lvi.Text).ToLower = id Then
                        FoundCount += 1
                        If FoundCount = 0 Or FoundCount > Count Then
                            FoundCount = 0
                            SelectNodeAndListItem(tn, lvi)
                            Return True
                        End If
                    ElseIf WildCard Then
                        ' InStr with CompareMethod.Text finds id anywhere in the untrimmed text,
                        ' ignoring case.
                        If InStr(lvi.Text, id, CompareMethod.Text) > 0 Then
                            FoundCount += 1
                            If FoundCount = 0 Or FoundCount > Count Then
                                FoundCount = 0
                                SelectNodeAndListItem(tn, lvi)
                                Return True
                            End If
                        End If
                    End If

                Next
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
        End If
        Return False

    End Function

    ''' <summary>
    ''' EnsureVisible expands and scrolls the tree to the node before selecting it; the list item is
    ''' then selected, scrolled into view and focused. Earlier list selections are not cleared here,
    ''' which is why callers clear SelectedItems first.
    ''' </summary>
    Private Sub SelectNodeAndListItem(tn As TreeNode, l As ListViewItem)
        tn.EnsureVisible()
        tvPayitems.SelectedNode = tn
        l.Selected = True
        l.EnsureVisible()
        lvPayitems.FocusedItem = l
    End Sub

    ''' <summary>
    ''' Starts a new text search from the toolbar box, selecting the first pay item whose name
    ''' contains the text. Count is reset so a following next occurrence step moves to the second
    ''' match.
    ''' </summary>
    Public Sub SearchItemsTextNext()
        If Not lvPayitems.Visible Then
            lvPayitems.Visible = True
            lvFilteredPayitems.Visible = False
        End If
        Dim s As String = Trim(frmMain.ToolStripTextBoxSearch.Text)
        Count = 0
        ' The prompt text shown in an empty box is not search text, so focus returns to the box
        ' instead.
        If s = UCEntityManager.SearchTextPrompt Or s = "" Then
            frmMain.ToolStripTextBoxSearch.Focus()
            Return
        End If
        If Not FindByItemID(Trim(s), True) Then
            Beep()
            ed_WriteMessage("No match found.")
            Return
        End If
    End Sub

    ''' <summary>
    ''' Steps to the next match of the toolbar text when NextItem, otherwise back to the first.
    ''' Example: after a first hit Count is 0, and the next step sets 1 and selects the second
    ''' match. When no match is left Count becomes -1, so the following step raises it to 0 and
    ''' wraps to the first match.
    ''' </summary>
    Public Sub SearchItemsTextNextOccurence(NextItem As Boolean)

        If Not lvPayitems.Visible Then
            lvPayitems.Visible = True
            lvFilteredPayitems.Visible = False
        End If
        Dim s As String = Trim(frmMain.ToolStripTextBoxSearch.Text)
        If s = UCEntityManager.SearchTextPrompt Or s = "" Then
            frmMain.ToolStripTextBoxSearch.Focus()
            Return
        End If
        If NextItem Then
            Count += 1
        Else
            Count = 0
        End If
        If Not FindByItemID(Trim(s), True, Count) Then
            ' A Count above 0 reports the end of the list; otherwise it reports that nothing
            ' matched.
            If Count > 0 Then
                ed_WriteMessage("End of pay items.")
            Else
                ed_WriteMessage("No match found.")
            End If
            Beep()
            ' FoundCount is cleared because the failed pass left it at the number of matches seen.
            Count = -1
            FoundCount = 0
        End If

    End Sub

    ''' <summary>
    ''' Each Add method registers its menu only once, so calling this again adds no duplicates.
    ''' </summary>
    Public Sub InstallAutoCADContextMenus()
        AddObjectContextMenu()
        AddDefaultContextMenu()
    End Sub
    ''' <summary>
    ''' Builds the menu offered through AutoCAD's default context menu extension, with every item
    ''' routed to one click handler.
    ''' </summary>
    Public Sub AddDefaultContextMenu()
        Try
            If idContextMenu Is Nothing Then

                idContextMenu = New ContextMenuExtension
                idContextMenu.Title = MAIN_CONTEXTMENU_TITLE

                With idContextMenu

                    miShowEntityXDataInfo = New MenuItem(SHOW_ENTITY_XDATA_TITLE, My.Resources.id16x16)
                    AddHandler miShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miShowEntityXDataInfo)

                    ' A blank MenuItem separates the show item from the editing items.
                    .MenuItems.Add(New MenuItem(""))
                    miAppendEntityXDataInfo = New MenuItem(APPEND_ENTITY_XDATA_TITLE, My.Resources.AssignPayitems1)
                    AddHandler miAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miAppendEntityXDataInfo)

                    miReplaceEntityXDataInfo = New MenuItem(REPLACE_ENTITY_XDATA_TITLE, My.Resources.ReplacePayitems1)
                    AddHandler miReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
                    .MenuItems.Add(miReplaceEntityXDataInfo)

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

                ' Registration happens only inside the Nothing check, so the menu is added once
                ' until RemoveAutoCADContextMenus clears the field.
                Autodesk.AutoCAD.ApplicationServices.Application.AddDefaultContextMenuExtension(idContextMenu)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the menu AutoCAD offers for selected entities; it has the same items as the default
    ''' menu except the region fill item, and its blank entry comes last.
    ''' </summary>
    Public Sub AddObjectContextMenu()
        Try
            If idObjContextMenu Is Nothing Then

                idObjContextMenu = New ContextMenuExtension

                idObjContextMenu.Title = MAIN_CONTEXTMENU_TITLE

                With idObjContextMenu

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

                    .MenuItems.Add(New MenuItem(""))

                End With
                ' Registered against the RX class of Entity; removal must pass the same class and
                ' menu object.
                Autodesk.AutoCAD.ApplicationServices.Application.AddObjectContextMenuExtension(RXObject.GetClass(GetType(Entity)), idObjContextMenu)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Dispatches on the clicked item's text against the title constants, so default and object
    ''' items with the same title act the same. Append and replace call the main form's toolbar
    ''' handlers directly; the others send a command name whose trailing space ends it as Enter
    ''' would on the command line.
    ''' </summary>
    Private Sub eventHandlerPayItemsMenuItemClick(sender As Object, e As System.EventArgs)

        Dim mi As MenuItem = TryCast(sender, MenuItem)
        ' Ignores senders that are not AutoCAD menu items.
        If mi Is Nothing Then Exit Sub
        Dim cmd As String = mi.Text

        If cmd = SHOW_ENTITY_XDATA_TITLE Then

            SendStringToExecute("PELTELIN_EMX_IdentifyEntity ", True, False, False)

        ElseIf cmd = APPEND_ENTITY_XDATA_TITLE Then

            frmMain.ToolStripButtonAppendsPayitems_Click(sender, e)

        ElseIf cmd = REPLACE_ENTITY_XDATA_TITLE Then

            frmMain.ToolStripButtonReplacePayitems_Click(sender, e)

        ElseIf cmd = REGION_ENTITY_XDATA_TITLE Then

            SendStringToExecute("PELTELIN_EMX_Fill_Region ", True, False, False)

        ElseIf cmd = REMOVE_ENTITY_XDATA_TITLE Then

            SendStringToExecute("PELTELIN_EMX_RemovesAllPayitemData ", True, False, False)

        ElseIf cmd = EDIT_ENTITY_XDATA_TITLE Then

            SendStringToExecute("PELTELIN_EMX_EditEntityData ", True, False, False)

        ElseIf cmd = MATCH_PROPERTIES_TITLE Then

            SendStringToExecute("PELTELIN_EMX_MatchProperties ", True, False, False)

        End If

    End Sub

    ''' <summary>
    ''' Detaches every handler that was attached, then unregisters each menu and sets its field to
    ''' Nothing so the Add methods can build it afresh. The null checks let this run before
    ''' installation or more than once.
    ''' </summary>
    Public Sub RemoveAutoCADContextMenus()
        Try
            If miObjShowEntityXDataInfo IsNot Nothing Then RemoveHandler miObjShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjAppendEntityXDataInfo IsNot Nothing Then RemoveHandler miObjAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjReplaceEntityXDataInfo IsNot Nothing Then RemoveHandler miObjReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjRemoveEntityXDataInfo IsNot Nothing Then RemoveHandler miObjRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjEditEntityXDataInfo IsNot Nothing Then RemoveHandler miObjEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miObjMatchProperties IsNot Nothing Then RemoveHandler miObjMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If idObjContextMenu IsNot Nothing Then
                Autodesk.AutoCAD.ApplicationServices.Application.RemoveObjectContextMenuExtension(RXObject.GetClass(GetType(Entity)), idObjContextMenu)
                idObjContextMenu = Nothing
            End If
            If miShowEntityXDataInfo IsNot Nothing Then RemoveHandler miShowEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miAppendEntityXDataInfo IsNot Nothing Then RemoveHandler miAppendEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miReplaceEntityXDataInfo IsNot Nothing Then RemoveHandler miReplaceEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miARegionEntityXDataInfo IsNot Nothing Then RemoveHandler miARegionEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miRemoveEntityXDataInfo IsNot Nothing Then RemoveHandler miRemoveEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miEditEntityXDataInfo IsNot Nothing Then RemoveHandler miEditEntityXDataInfo.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If miMatchProperties IsNot Nothing Then RemoveHandler miMatchProperties.Click, AddressOf eventHandlerPayItemsMenuItemClick
            If idContextMenu IsNot Nothing Then
                Autodesk.AutoCAD.ApplicationServices.Application.RemoveDefaultContextMenuExtension(idContextMenu)
                idContextMenu = Nothing
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " & Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

End Module
End Namespace
