' Handles the entity manager control's menu and text-box events for pay items: launching the Place
' Block Group and Pavement Marking tools, queuing editor commands, exporting rows to a text file,
' editing, duplicating and deleting list rows, and opening or saving the pay item database. The
' external tools are loaded by reflection from assemblies under the directory named by an
' environment variable, and they receive a pay item id that LoadPayItem builds from the row's
' EntityAttributes tag. Both tool handlers read the shared selectedLVIs slots and set
' isCurrentPayItemLayername before isPayItemLayerSet checks the layer, stopping when that check
' fails. Row edits collect the tree nodes they touch and finish with UpdateTreeNodes, which
' rebuilds each node's Collection of rows from ListViewPayitems. Handlers that wrap their work in
' Try log exceptions through Main.Log instead of rethrowing them.
Option Compare Text
Imports System.IO
Imports System.Reflection

Namespace EntityManagerCore
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

#Region "Block Group"
    ''' <summary>
    ''' Builds Blocks lists for up to three selected pay items, then opens the Place Block Group
    ''' tool for the first one. SendCancel_Command(2) runs before the Try, so any failure there is
    ''' not logged by this handler.
    ''' </summary>
    Private Sub ToolStripMenuItemPlaceBlockGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPlaceBlockGroup.Click
        'import place block group dll and open the form with the payitem
        SendCancel_Command(2)
        Try
            Dim lv As System.Windows.Forms.ListView = getVisiblePayitemListview()
            ' Each array has three slots, indexed by the loop counter i rather than by the
            ' selectedLVIs slot, so slot 0 always holds the first item processed.
            Dim oBlocks(2) As DrawBlockGroupToolCore.DataObject.Blocks
            Dim oPayitem(2) As PayItemDatabaseCore.Payitem
            Dim sBlockName(2) As String
            Dim depth As Integer
            Dim BlockGroupFilePath As String
            Dim SelectedPayItem As String

            If lv.SelectedItems.Count > 0 Then

                cObjectName = EM.ExternalProcessing.ToString

                'get projects history and get last three of each of type
                depth = lv.SelectedItems.Count - 1
                ' Depth is capped at 2 because these arrays and selectedLVIs are read only at
                ' indexes 0 to 2; selecting five rows gives depth 4, which is capped to 2.
                If depth > 2 Then depth = 2

                Dim i As Integer = 0
                Dim startindex As Integer = 0

                ' startindex is chosen so that the loop always ends at selectedLVIs slot 2. One
                ' selection reads slot 2 only, two read slots 1 and 2, and three or more read
                ' slots 0, 1 and 2.
                Select Case depth
                    Case 0
                        'one payitem
                        selectedLVIs(2) = lv.SelectedItems.Item(0)
                        startindex = 2
                    Case 1
                        startindex = 1
                    Case 2
                        startindex = 0
                End Select

                'this code supports more than one payitem if this feature is needed.
                For index As Integer = startindex To startindex + depth
                    'get payitems
                    oPayitem(i) = LoadPayItem(selectedLVIs(index).Tag)
                    Dim SelectedPayItemLayer As String
                    SelectedPayItemLayer = DirectCast(selectedLVIs(index).Tag, EntityAttributes).Layer
                    ' isPayItemLayerSet receives only a flag, so the layer it checks comes through
                    ' isCurrentPayItemLayername. A False result leaves the whole handler, which
                    ' means no tool opens and any later selections are skipped.
                    isCurrentPayItemLayername = SelectedPayItemLayer
                    If isPayItemLayerSet(False) = False Then
                        Return
                    End If
                    'Create Block group

                    If (selectedLVIs(index).SubItems.Count > 3) Then

                        Dim BlockGroupName As String
                        BlockGroupName = Trim(selectedLVIs(index).SubItems(3).Text)

                        ' A blank trimmed name skips block building and leaves sBlockName(i) and
                        ' oBlocks(i) as Nothing.
                        If BlockGroupName <> "" Then
                            sBlockName(i) = BlockGroupName
                            'dont forget that contained blocks can also have multiple nodes
                            'with same entity.
                            'Save attributes
                            Dim ea As EntityAttributes = TryCast(selectedLVIs(index).Tag, EntityAttributes)
                            If ea IsNot Nothing Then
                                ' BlockGroupFilePath first points at the selected row's own
                                ' library and is then overwritten by each member row that has a
                                ' library.
                                BlockGroupFilePath = IO.Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)
                                piAdhocsSetParms(ea)'adhocs
                                ' The node's Tag holds the Collection that UpdateTreeNodes
                                ' rebuilds, listing the ListViewItems that belong to this node. A
                                ' Tag of any other type skips block building.
                                Dim nodeCol = TryCast(ea.NodeOriginal.Tag, Collection)
                                If nodeCol IsNot Nothing Then
                                    oBlocks(i) = New DrawBlockGroupToolCore.DataObject.Blocks()
                                    ' The VB Collection is 1-based, so the loop runs from 1 to
                                    ' Count.
                                    For cIndex As Integer = 1 To nodeCol.Count
                                        Dim LvItem As System.Windows.Forms.ListViewItem = nodeCol.Item(cIndex)
                                        ' Column 0 supplies the block id and column 1 the
                                        ' description; both values are trimmed.
                                        Dim StrBlockId As String = Trim(LvItem.SubItems(0).Text)
                                        Dim StrDescription As String = Trim(LvItem.SubItems(1).Text)
                                        ' ea is reused for each member row, so after this loop it
                                        ' no longer refers to the selected group row.
                                        ea = TryCast(LvItem.Tag, EntityAttributes)
                                        If ea IsNot Nothing Then
                                            ' Only member rows that name both a block and a
                                            ' library become Block entries; any other row is
                                            ' skipped without a message.
                                            If ea.Block <> "" Then
                                                If ea.BlockLibrary <> "" Then
                                                    BlockGroupFilePath = IO.Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)
                                                    'Save information
                                                    Dim oBlock = New DrawBlockGroupToolCore.DataObject.Block
                                                    oBlock.PayItem = LoadPayItem(ea)

                                                    Dim dScale As Double = getBlockScale(ea.BlockScale)
                                                    oBlock.BlockName = ea.Block
                                                    If Trim(ea.Block) = "" Then
                                                        oBlock.BlockName = BlockGroupName
                                                    Else
                                                        oBlock.BlockName = ea.Block
                                                    End If
                                                    If Trim(ea.BlockLibrary) = "" Then
                                                        oBlock.BlockLibraryFilePath = BlockGroupFilePath
                                                    Else
                                                        oBlock.BlockLibraryFilePath = IO.Path.Combine(PELTELINBlockLibraryPath, ea.BlockLibrary)
                                                    End If
                                                    ' getBlockScale returning 0 is treated as no scale,
                                                    ' and 1.0 keeps the block at its drawn size. A scale
                                                    ' of 2.5 gives Scale3d(2.5, 2.5, 2.5), so all three
                                                    ' axes are always scaled equally.
                                                    If dScale = 0 Then
                                                        'i.e. scalefrom factor not defined
                                                        dScale = 1.0
                                                    End If
                                                    'we need to add the scale to it
                                                    'this is a scalefrom factor adjustment.
                                                    oBlock.BlockScale = New Autodesk.AutoCAD.Geometry.Scale3d(dScale, dScale, dScale)
                                                    oBlock.BlockLayer = ea.Layer
                                                    ' The XData comes from the row's full pay item data,
                                                    ' read by LoadSinglePayitemDataX and converted by
                                                    ' PayitemDataToResultBuffer.
                                                    oBlock.BlockXData = PayitemDataToResultBuffer(LoadSinglePayitemDataX(LvItem.Tag))
                                                    oBlock.BlockDescription = StrDescription
                                                    oBlock.BlockId = StrBlockId
                                                    ' The icon is looked up from the resolved block name
                                                    ' and library path, so both must be assigned before
                                                    ' this line.
                                                    oBlock.BlockPreviewIcon = getIconImage(oBlock.BlockName, oBlock.BlockLibraryFilePath)
                                                    oBlocks(i).Add(oBlock)
                                                End If
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        End If
                    End If
                    ' i advances on every pass, including passes for skipped rows, so it stays
                    ' equal to index minus startindex.
                    i = i + 1
                Next
            End If
            StandAloneRegAppTableRecord()
            ' Only the first pay item's id is handed on. With an empty selection, oPayitem(0)
            ' stays Nothing and this read raises an exception that the Catch logs.
            SelectedPayItem = oPayitem(0).Attributes.Id

            OpenPBG(SelectedPayItem)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Points the external tool at the pay item and merge databases, then opens its main form for
    ''' the given pay item id through reflection. Exceptions from loading or invoking propagate to
    ''' the caller, and Invoke wraps any exception thrown inside the target in a
    ''' TargetInvocationException.
    ''' </summary>
    Private Sub OpenPBG(ByVal payitem As String)


        ' The environment variable gives the install root. If the variable is missing the result
        ' is Nothing, which concatenates as an empty string.
        Dim PELTELINLocalPath As String = System.Environment.GetEnvironmentVariable("PELTELIN2025.C3D.LOCAL")

        Dim sPayItemDBPath As String = "C:\Projects\PayitemDB.xml"
        Dim AECMergeDatabaseLocation = "C:\PELTELIN2025.C3D\Data\Pay Item Data\AECMERGE.XML"

        ' Both database locations are configured before the main form is loaded, each through its
        ' own reflected call.
        ConfigurePayItemDatabaseLocation(sPayItemDBPath)
        ConfigureAECMergeDatabaseLocation(AECMergeDatabaseLocation)

        'Define the wrapped dw_PayItemDatabase assembly class
        Dim asmLoadDLL As Assembly
        Dim asmLoadClass As Type
        Dim asmLoadMainFrm As Type
        Dim asmLoadMethod As System.Reflection.MethodInfo
        Dim asmMethodParams As System.Reflection.ParameterInfo()
        Dim objLoadTheClass As Object
        Dim objResults As Object

        ' The root is joined by plain concatenation, so its value must end with a path separator
        ' for this path to resolve.
        asmLoadDLL = Assembly.LoadFrom(PELTELINLocalPath & "APPS\PlaceBlockGroup\PlaceBlockGroupCore.dll")
        asmLoadClass = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        asmLoadMainFrm = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        'load main form method
        asmLoadMethod = asmLoadMainFrm.GetMethod("LoadMainPlaceBlockGroupWithPayItem")
        asmMethodParams = asmLoadMethod.GetParameters()
        ' Activator.CreateInstance needs a public parameterless constructor. Each of the three
        ' reflected calls in this region creates its own separate instance.
        objLoadTheClass = Activator.CreateInstance(asmLoadMainFrm) 'load class above in variable
        objResults = asmLoadMethod.Invoke(objLoadTheClass, New Object() {payitem}) 'assign method invoke to object
    End Sub

    ''' <summary>
    ''' Loads the same assembly and invokes ConfigurePayItemDatabaseLocation on a new
    ''' ApplicationStartup instance. Assembly.LoadFrom returns the already loaded assembly when
    ''' given a path it has loaded before, so repeated calls do not load new copies. The parameter
    ''' has no declared type, so the value reaches Invoke as Object and must match the target
    ''' method's parameter type.
    ''' </summary>
    Private Sub ConfigurePayItemDatabaseLocation(ByVal payItemDatabaseLocation)

        Dim PELTELINLocalPath As String = System.Environment.GetEnvironmentVariable("PELTELIN2025.C3D.LOCAL")

        Dim asmLoadDLL As Assembly
        Dim asmLoadClass As Type
        Dim asmLoadMainFrm As Type
        Dim asmLoadMethod As System.Reflection.MethodInfo
        Dim asmMethodParams As System.Reflection.ParameterInfo()
        Dim objLoadTheClass As Object
        Dim objResults As Object

        asmLoadDLL = Assembly.LoadFrom(PELTELINLocalPath & "APPS\PlaceBlockGroup\PlaceBlockGroupCore.dll")
        asmLoadClass = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        asmLoadMainFrm = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        'load main form method
        asmLoadMethod = asmLoadMainFrm.GetMethod("ConfigurePayItemDatabaseLocation")
        asmMethodParams = asmLoadMethod.GetParameters()
        objLoadTheClass = Activator.CreateInstance(asmLoadMainFrm) 'load class above in variable
        objResults = asmLoadMethod.Invoke(objLoadTheClass, New Object() {payItemDatabaseLocation}) 'assign method invoke to object
    End Sub

    ''' <summary>
    ''' Follows the same reflection sequence as ConfigurePayItemDatabaseLocation but invokes
    ''' ConfigureAECMergeDatabaseLocation with the given path, again passed as an untyped Object.
    ''' </summary>
    Private Sub ConfigureAECMergeDatabaseLocation(ByVal aecMergeDatabaseLocation)

        Dim PELTELINLocalPath As String = System.Environment.GetEnvironmentVariable("PELTELIN2025.C3D.LOCAL")

        Dim asmLoadDLL As Assembly
        Dim asmLoadClass As Type
        Dim asmLoadMainFrm As Type
        Dim asmLoadMethod As System.Reflection.MethodInfo
        Dim asmMethodParams As System.Reflection.ParameterInfo()
        Dim objLoadTheClass As Object
        Dim objResults As Object

        asmLoadDLL = Assembly.LoadFrom(PELTELINLocalPath & "APPS\PlaceBlockGroup\PlaceBlockGroupCore.dll")
        asmLoadClass = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        asmLoadMainFrm = asmLoadDLL.GetType("PlaceBlockGroupCore.ApplicationStartup")
        'load main form method
        asmLoadMethod = asmLoadMainFrm.GetMethod("ConfigureAECMergeDatabaseLocation")
        asmMethodParams = asmLoadMethod.GetParameters()
        objLoadTheClass = Activator.CreateInstance(asmLoadMainFrm) 'load class above in variable
        objResults = asmLoadMethod.Invoke(objLoadTheClass, New Object() {aecMergeDatabaseLocation}) 'assign method invoke to object
    End Sub
#End Region

#Region "Pavement Marking Tool"
    ''' <summary>
    ''' Opens the Pavement Marking tool for a marking pay item. When two or more rows are selected,
    ''' a pay pattern row is also read for its layer check.
    ''' </summary>
    Private Sub ToolStripMenuItemPavementMarkingTool_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemPavementMarkingTool.Click
        SendCancel_Command(2)
        Try
            Dim lv As System.Windows.Forms.ListView = getVisiblePayitemListview()
            Dim oAtt = New List(Of EntityAttributes)
            Dim SelectedPavMarkLv As ListViewItem
            Dim SelectedPayPatternLv As ListViewItem
            ' With two or more rows, slot 1 is treated as the marking and slot 2 as the pattern.
            ' With one row, slot 2 is the marking and no pattern is used.
            If lv.SelectedItems.Count > 1 Then
                SelectedPavMarkLv = selectedLVIs(1)
                SelectedPayPatternLv = selectedLVIs(2)
            Else
                SelectedPavMarkLv = selectedLVIs(2)
                SelectedPayPatternLv = Nothing
            End If

            Dim SelectedPayItemLayer As String
            ' The pattern's layer is checked first and the marking's second, so
            ' isCurrentPayItemLayername ends up holding the marking layer. If either check fails,
            ' the handler returns before anything is opened.
            If lv.SelectedItems.Count > 1 Then
                SelectedPayItemLayer = DirectCast(SelectedPayPatternLv.Tag, EntityAttributes).Layer
                isCurrentPayItemLayername = SelectedPayItemLayer
                If isPayItemLayerSet(False) = False Then
                    Return
                End If
            End If
            SelectedPayItemLayer = DirectCast(SelectedPavMarkLv.Tag, EntityAttributes).Layer
            isCurrentPayItemLayername = SelectedPayItemLayer
            If isPayItemLayerSet(False) = False Then
                Return
            End If

            cObjectName = EM.ExternalProcessing.ToString

            ' Only the marking's attributes go into the list passed to piAdhocsSetParms, even when
            ' a pattern is selected.
            oAtt.Add(SelectedPavMarkLv.Tag)

            ' This guard keeps the tool from opening when the list view has no selection.
            If lv.SelectedItems.Count >= 1 Then
                piAdhocsSetParms(oAtt)

                ' The tool receives only the marking pay item's id, converted to a string.
                Dim oPayitem = LoadPayItem(SelectedPavMarkLv.Tag)
                Dim SelectedPayItem As String = oPayitem.Attributes.Id.ToString

                OpenPMT(SelectedPayItem)

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Because this method is Shared, it touches no instance state. Unlike OpenPBG, it configures
    ''' no database locations first, and its path adds its own leading separator.
    ''' </summary>
    Private Shared Sub OpenPMT(ByVal payitem As String)


        Dim PELTELINLocalPath As String = System.Environment.GetEnvironmentVariable("PELTELIN2025.C3D.LOCAL")

        'Define the wrapped dw_PayItemDatabase assembly class
        Dim asmLoadDLL As Assembly
        Dim asmLoadClass As Type
        Dim asmLoadMainFrm As Type
        Dim asmLoadMethod As System.Reflection.MethodInfo
        Dim asmMethodParams As System.Reflection.ParameterInfo()
        Dim objLoadTheClass As Object
        Dim objResults As Object


        asmLoadDLL = Assembly.LoadFrom(PELTELINLocalPath & "\APPS\PavementMarking\PavementMarkingToolsCore.dll")
        asmLoadClass = asmLoadDLL.GetType("PavementMarkingToolsCore.ApplicationStartup")
        asmLoadMainFrm = asmLoadDLL.GetType("PavementMarkingToolsCore.ApplicationStartup")
        'load main form method
        asmLoadMethod = asmLoadMainFrm.GetMethod("LoadMainPavementMarkingToolWithPayItem")
        asmMethodParams = asmLoadMethod.GetParameters()
        objLoadTheClass = Activator.CreateInstance(asmLoadMainFrm) 'load class above in variable
        objResults = asmLoadMethod.Invoke(objLoadTheClass, New Object() {payitem}) 'assign method invoke to object
    End Sub

#End Region
#Region "PayItem functions"
    ''' <summary>
    ''' Copies an EntityAttributes into a new PayItemDatabaseCore.Payitem. The result feeds the
    ''' Block entries and the id handed to the external tools.
    ''' </summary>
    Private Function LoadPayItem(ByVal ea As EntityAttributes) As PayItemDatabaseCore.Payitem

        Dim payitem = New PayItemDatabaseCore.Payitem
        payitem.Attributes = New PayItemDatabaseCore.EntityAttributes

        payitem.Attributes.Id = ea.PayItem
        payitem.Attributes.Description = ea.Description
        payitem.Attributes.ComputeMethod = ea.ComputeMethod
        payitem.Attributes.Layer = ea.Layer
        payitem.Attributes.Block = ea.Block
        payitem.Attributes.BlockLibrary = ea.BlockLibrary
        payitem.Attributes.BlockScale = ea.BlockScale

        ' CategoryPath stays unset when the attributes have no tree node. Otherwise it is the
        ' node's FullPath, meaning the node texts from the root joined by the TreeView's
        ' PathSeparator.
        If ea.NodeOriginal IsNot Nothing Then
            payitem.Attributes.CategoryPath = ea.NodeOriginal.FullPath
        End If

        'saves alignment name
        payitem.Attributes.AlignmentName = frmMain.ComboBoxAlignmentSelection.Text

        Dim i As Integer = 0

        ' Adhocs 
        If ea.Adhocs IsNot Nothing Then
            Dim aAdhocs(ea.Adhocs.Length - 1) As PayItemDatabaseCore.Adhoc
            For Each Adhoc In ea.Adhocs
                aAdhocs(i) = New PayItemDatabaseCore.Adhoc
                With aAdhocs(i)
                    .Locked = Adhoc.Locked
                    .Name = Adhoc.Name
                    .sType = Adhoc.sType
                    .Value = Adhoc.Value
                End With
                i = i + 1
            Next
            payitem.Attributes.Adhocs = aAdhocs
        End If

        Return payitem
    End Function

#End Region

#Region "Assign pay item"
    Private Sub ToolStripMenuItemAssignPayitem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemAssignPayitem.Click

        ' The trailing space acts as Enter on the AutoCAD command line, so the queued command runs
        ' instead of waiting at the prompt.
        SendStringToExecute("PELTELIN_EMX_AppendsPayitems ", True, False, False)
    End Sub
#End Region
#Region "Assign pay item to area"

    Private Sub ToolStripMenuItemAssignPayitemToArea_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemAssignPayitemToArea.Click
        ' The command may run without a selected pay item only when drawing with checked pay items
        ' is enabled. VB And evaluates both sides, but here that only reads two values.
        If SelectedPayitem Is Nothing And frmMain.CheckBoxDrawWithCheckedPayItems.Checked = False Then
            Beep()
            ed_WriteMessage("No pay item selected.")
            Return
        End If
        ' The flag is set before the command is queued, so it is already in place when the command
        ' runs.
        ShowSelectedPayitemsWarningFlag = True

        SendStringToExecute("PELTELIN_EMX_Fill_Region ", True, False, False)
    End Sub

#End Region

#Region "ToolStripMenuItemRemovePayItemFromEntities event"
    Private Sub ToolStripMenuItemRemovePayItemFromEntities_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemRemovePayItemFromEntities.Click
        Dim lv As ListView = getVisiblePayitemListview()
        ' The check looks only at the selection in the list view that is currently visible.
        If lv.SelectedItems.Count = 0 Then
            Beep()
            ed_WriteMessage("No pay item selected.")
            Return
        End If
        SendStringToExecute("PELTELIN_EMX_RemovePayItems ", True, False, False)
    End Sub
#End Region

#Region "ToolStripMenu Export event"
    ''' <summary>
    ''' Writes one line per row of the filtered list, with fields separated by a comma and a space.
    ''' The field order is pay item, description, compute method type, compute method, layer, block,
    ''' block scale and library.
    ''' </summary>
    Private Sub ToolStripMenuItemExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemExport.Click
        Try
            With SaveFileDialogExportCSV
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim fi As New FileInfo(.FileName)
                    Using objWriter As New StreamWriter(fi.FullName)
                        For Each lvi As ListViewItem In ListViewFilteredPayitems.Items
                            Dim ea As EntityAttributes = TryCast(lvi.Tag, EntityAttributes)
                            ' Commas in the two free-text fields become semicolons so they do not
                            ' add columns; a description of "Pipe, 18 in" is written as "Pipe; 18
                            ' in". A row whose Tag is not EntityAttributes raises an exception
                            ' that ends the export, and the Using block still closes the file.
                            objWriter.WriteLine(ea.PayItem + ", " + ea.Description.Replace(",", ";") + ", " + ea.ComputeMethodType.ToString + ", " + ea.ComputeMethod.Replace(",", ";") + ", " + ea.Layer + ", " + ea.Block + ", " + ea.BlockScale + ", " + ea.BlockLibrary)
                        Next
                    End Using
                    ' The count reports every row in the filtered list.
                    ed_WriteMessage(ListViewFilteredPayitems.Items.Count.ToString + " written to " + fi.FullName + ".")
                End If
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try
    End Sub
#End Region

#Region "ToolStripMenu Popup"

    ''' <summary>
    ''' Edits the row under the context menu. The list view is picked from the menu's SourceControl,
    ''' falling back to CurrentListView when the menu was not opened over a control.
    ''' </summary>
    Private Sub ToolStripMenuItemEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemEdit.Click

        Dim selectedMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim containMenuStrip As ContextMenuStrip = DirectCast(selectedMenuItem.Owner, ContextMenuStrip)
        Dim currentLV As ListView
        If containMenuStrip.SourceControl Is Nothing Then
            currentLV = CurrentListView
        Else
            ' Any source control other than ListViewPayitems is treated as the filtered list.
            If containMenuStrip.SourceControl Is ListViewPayitems Then
                currentLV = ListViewPayitems
            Else
                currentLV = ListViewFilteredPayitems
            End If
        End If
        Try
            Dim lvi As ListViewItem = currentLV.FocusedItem
            ' The selection is reduced to the focused row so that EditPayItem works on exactly
            ' that item. With no focused row, lvi is Nothing and the resulting exception is
            ' logged.
            currentLV.SelectedItems.Clear()
            lvi.Selected = True
            EditPayItem(lvi)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Duplicates each selected row directly below itself in ListViewPayitems, then rebuilds the
    ''' tree nodes those rows belong to.
    ''' </summary>
    Private Sub ToolStripMenuItemInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemInsert.Click

        ' add node to list if not already in it
        Dim ListOfNodes = New List(Of TreeNode)
        Try
            ' With no selection, the focused row is selected so that there is something to
            ' duplicate.
            If ListViewPayitems.SelectedItems.Count = 0 Then
                ListViewPayitems.FocusedItem.Selected = True
            End If

            For Each SourceLVI As ListViewItem In ListViewPayitems.SelectedItems
                Dim Index As Integer = SourceLVI.Index
                ' Clone copies the Tag reference, so the new row at first shares the source's
                ' EntityAttributes. Replacing that Tag with a clone gives the copy its own
                ' attributes.
                Dim NewLVI As ListViewItem = ListViewPayitems.Items.Insert(Index + 1, SourceLVI.Clone())
                Dim NewEntityAttributes = CType(NewLVI.Tag, EntityAttributes).Clone
                ' NodeOriginal is taken from the source so the copy joins the same tree node when
                ' UpdateTreeNodes rebuilds it.
                NewEntityAttributes.NodeOriginal = CType(SourceLVI.Tag, EntityAttributes).NodeOriginal
                NewLVI.Tag = NewEntityAttributes
                ' ListOfNodes holds each node once, so a node shared by several duplicated rows is
                ' rebuilt only once.
                If Not ListOfNodes.Contains(NewEntityAttributes.NodeOriginal) Then
                    ListOfNodes.Add(NewEntityAttributes.NodeOriginal)
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try

        ' This call runs after the Try, so nodes gathered before a failure are still rebuilt.
        UpdateTreeNodes(ListOfNodes)
    End Sub

    ''' <summary>
    ''' Removes a row, recording the affected tree nodes in NodesNeedUpdating. The caller must
    ''' create NodesNeedUpdating first and call UpdateTreeNodes afterwards, as
    ''' ToolStripMenuItemDelete_Click does.
    ''' </summary>
    Public Sub DeleteListItem(ByVal lvi As ListViewItem)
        Try
            ' When an alternate exists, both linked rows are removed rather than lvi itself, and
            ' both of their nodes are recorded.
            If CType(lvi.Tag, EntityAttributes).ListViewItemAlternate IsNot Nothing Then
                Dim lviOriginal = CType(lvi.Tag, EntityAttributes).ListViewItemOriginal
                Dim lviAlternate = CType(lvi.Tag, EntityAttributes).ListViewItemAlternate
                Dim NodeOriginal = CType(lvi.Tag, EntityAttributes).NodeOriginal
                Dim NodeAlternate = CType(lvi.Tag, EntityAttributes).NodeAlternate
                If Not NodesNeedUpdating.Contains(NodeOriginal) Then
                    NodesNeedUpdating.Add(NodeOriginal)
                End If
                If Not NodesNeedUpdating.Contains(NodeAlternate) Then
                    NodesNeedUpdating.Add(NodeAlternate)
                End If
                lviOriginal.Remove()
                lviAlternate.Remove()
            Else
                Dim NodeOriginal = CType(lvi.Tag, EntityAttributes).NodeOriginal
                If Not NodesNeedUpdating.Contains(NodeOriginal) Then
                    NodesNeedUpdating.Add(NodeOriginal)
                End If
                lvi.Remove()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try
    End Sub

    Private Sub ToolStripMenuItemDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMenuItemDelete.Click
        If ListViewPayitems.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        ' A fresh list is created for each delete, so nodes from earlier deletes are not rebuilt
        ' again.
        NodesNeedUpdating = New List(Of System.Windows.Forms.TreeNode)
        ' delete item from original and alternate listview
        For Each lvi In ListViewPayitems.SelectedItems
            DeleteListItem(CType(lvi, ListViewItem))
        Next
        ' Rebuilding once after all removals keeps each node's Collection in step with the rows
        ' that remain.
        UpdateTreeNodes(NodesNeedUpdating) ' update all nodes in list
    End Sub

    ''' <summary>
    ''' Rebuilds each node's Collection Tag from the current rows of ListViewPayitems; this is the
    ''' Collection the Place Block Group handler reads. Nothing entries are skipped, and each node's
    ''' Tag must be a Collection.
    ''' </summary>
    Public Sub UpdateTreeNodes(ByVal nodes As List(Of System.Windows.Forms.TreeNode))
        ' Only AutoCAD runtime exceptions are swallowed at this level; any other exception reaches
        ' the caller.
        Try
            For Each node In nodes
                If node IsNot Nothing Then
                    CType(node.Tag, Collection).Clear()
                    ' The flag starts False for each node and becomes True for the rest of the
                    ' scan once it reaches the row whose text equals FDOTAECCategoryTitle. Under
                    ' Option Compare Text, that match ignores case.
                    Dim bAllowNonOriginatingLvi As Boolean = False
                    For Each lvi As ListViewItem In ListViewPayitems.Items
                        If lvi.Text = FDOTAECCategoryTitle Then
                            bAllowNonOriginatingLvi = True
                        End If
                        ' Errors on a single row, such as a Nothing Tag, are swallowed so the scan
                        ' continues with the next row.
                        Try : If lvi.Tag.GetType.Equals(GetType(EntityAttributes)) Then
                                ' Before the title row, items join the node that holds their
                                ' NodeOriginal. From that row on, items with an alternate join the
                                ' node that holds their NodeAlternate instead, so such a row is
                                ' added only to NodeAlternate's collection.
                                If Not bAllowNonOriginatingLvi Then
                                    If CType(lvi.Tag, EntityAttributes).NodeOriginal.Equals(node) Then
                                        CType(node.Tag, Collection).Add(lvi)
                                    End If
                                Else
                                    If CType(lvi.Tag, EntityAttributes).ListViewItemAlternate Is Nothing Then
                                        If CType(lvi.Tag, EntityAttributes).NodeOriginal.Equals(node) Then
                                            CType(node.Tag, Collection).Add(lvi)
                                        End If
                                    Else
                                        If CType(lvi.Tag, EntityAttributes).NodeAlternate.Equals(node) Then
                                            CType(node.Tag, Collection).Add(lvi)
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Next
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub

    Private Sub ToolStripMenuItemSetLayerOnly_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemSetLayerOnly.Click
        ' isPayItemLayerSet is called with True here but with False from the tool handlers; only
        ' its result is reported.
        If True = isPayItemLayerSet(True) Then
            ed_WriteMessage("Layer IS valid or accepted by user for current file.")
        Else
            ed_WriteMessage("Layer NOT accepted for current file or NOT found in the CombinedLayers template.")
        End If
    End Sub

    Private Sub ToolStripMenuItemSelectedPayItemsListActive_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItemSelectedPayItemsListActive.Click
        TabControl1.SelectedTab = TabPageSelected
    End Sub

#End Region

#Region "TextBox and ToolStripMenu"
    Private Sub ToolStripMain_MouseEnter(sender As System.Object, e As System.EventArgs) Handles ToolStripMain.MouseEnter

    End Sub
    Private Sub TextBoxDatabasePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxDatabasePath.Click
        ' Clicking the path box acts like the Open menu item. That handler does not use its sender
        ' or arguments, so placeholder values are passed.
        ToolStripMenuItemOpenPayitemDatabase_Click(New Object, New EventArgs)
    End Sub

    Private Sub TextBoxDatabasePath_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxDatabasePath.MouseEnter
        ' Highlights the box on hover; MouseLeave restores the default control background.
        TextBoxDatabasePath.BackColor = ButtonHighlight
    End Sub

    Private Sub TextBoxDatabasePath_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxDatabasePath.MouseLeave
        TextBoxDatabasePath.BackColor = Control.DefaultBackColor
    End Sub

    Private Sub ToolStripMenuItemOpenPayitemDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemOpenPayitemDatabase.Click
        ' Passing False keeps whatever custom path OpenPayitemDatabase leaves instead of restoring
        ' the earlier one. Nothing is passed through as the file name.
        OpenPayitemDatabaseLoad(Nothing, False)
    End Sub

    Private Sub ToolStripMenuItemSavePayitemDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemSavePayitemDatabase.Click
        SavePayitemDatabase(False, False, "")
    End Sub

    Private Sub ToolStripMenuItemSaveAsPayitemDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemSaveAsPayitemDatabase.Click
        ' Clearing the stored custom path is the only step that differs from Save.
        Proj.CustomDatabasePath = ""
        SavePayitemDatabase(False, False, "")
    End Sub

    Private Sub ToolStripMenuItemExportPayitems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemExportPayitems.Click
        ExportPayitemDatabase()
    End Sub

    Private Sub ToolStripMenuItemImportDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemImportDefault.Click
        ' The cursor reset follows the Try, so it also runs after a logged AutoCAD exception.
        frmMain.Cursor = Cursors.WaitCursor
        Try
            Proj.CustomDatabasePath = ""
            ImportPayitemDatabases(True)
            LoadFavoritesMenu()

            ed_WriteMessage("Loading finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
        End Try
        frmMain.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Opens a pay item database and refreshes block autocomplete, the category tree and the
    ''' favorites menu. By default it also restores the custom database path that was set before the
    ''' open.
    ''' </summary>
    Public Sub OpenPayitemDatabaseLoad(ByVal fname As String, Optional ByVal SaveCurrentPath As Boolean = True)
        ' The path is read before OpenPayitemDatabase runs so that the earlier value can be put
        ' back below.
        Dim CustomDBPath As String = Proj.CustomDatabasePath
        ' A False result returns before the wait cursor is shown, so nothing is refreshed and the
        ' stored path is not restored.
        If OpenPayitemDatabase(fname) = False Then
            Return
        End If

        frmMain.Cursor = Cursors.WaitCursor

        Try
            LoadBlocksAutoComplete()
            ed_WriteMessage("Initializing pay items categories.")
            frmMain.Refresh()
            ' since the database is decentralized initialize needs to be called again.
            EntityManagerDatabase.Initialize(TreeViewPayitems.Nodes)
            LoadFavoritesMenu()
            ed_WriteMessage("Loading finished.")
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " Reason: " + ex.Message)
            ed_WriteMessage("Initializing pay items categories failed: " + ex.Message)
        End Try
        If SaveCurrentPath = True Then
            'We need to save the current path, if custom was loaded
            'otherwise if a non custom was loaded then the custom path 
            'will remain to the custom path before the non custom load.
            Proj.CustomDatabasePath = CustomDBPath
        End If
        frmMain.Cursor = Cursors.Default

    End Sub

#End Region
End Class
End Namespace
