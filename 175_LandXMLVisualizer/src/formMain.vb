' Main window of the LandXML viewer. It loads a file chosen by the user into three graphics planes
' (plan, profile, section) and their tree views. Tree nodes carry a DictionaryEntry tag whose Key
' is one integer draw-object index or a space-separated list of them, and the handlers turn that
' key into calls on the matching plane to hide, show, zoom to or center on objects.
' CurrentTreeview is set when the context menu opens and is read by its menu items. Profile clicks
' and section-profile selection set CurrentProfileElementData, which profile selection and section
' elevation later read.
Imports LandXMLVisualizer.moduleMain
Imports LandXMLVisualizer.moduleStyles

Public Class formMain

    ''' <summary>
    ''' Tree view whose context menu was opened last; the Hide/Show, Center On, Zoom To and Show
    ''' Points handlers act on its selected node, so ContextMenuStripTreeView_Opening must assign it
    ''' before any of them run.
    ''' </summary>
    Dim CurrentTreeview As TreeView = TreeViewPlan
    ''' <summary>
    ''' Image indexes used as visibility icons on tree nodes: 0 marks a shown element and Off (2) a
    ''' hidden one, while nodes with an index above 2 have no Hide/Show menu and are skipped by
    ''' ShowHidePlanElement.
    ''' </summary>
    Private Enum Element As Integer
        [On] = 1
        Off = 2
    End Enum

    Private Sub formMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Publishes this instance through frmMain; TreeViewProfiles_MouseClick and the pen style
        ' form's owner both go through that reference.
        frmMain = Me

        ' The XSLT transform tab is taken out at startup, so the user never sees it.
        Me.TabControlMain.TabPages.Remove(TabPageXSLTTransform)
        Me.ListViewComponentData.Items.Clear()
        CreateTempFolder()
        InitLog()
        LoadPenStyles()

    End Sub

    Private Sub formMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Pen styles are saved before the log is closed, so shutdown mirrors the startup order in
        ' reverse.
        SavePenStyles()
        CloseLog()
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click

        OpenFile()

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Shows the open dialog and, only on OK, clears every view before loading; a cancelled dialog
    ''' leaves the current file untouched.
    ''' </summary>
    Private Sub OpenFile()

        With OpenFileDialogLandXMLFile

            If .ShowDialog = DialogResult.OK Then

                ' All three planes, all three trees and ptMgr are cleared first, so objects and
                ' indexes from the previous file are not mixed with the new one.
                Me.GraphicsPlanePlanView.ClearAll()
                Me.GraphicsPlaneProfileView.ClearAll()
                Me.GraphicsPlaneSectionView.ClearAll()
                Me.TreeViewPlan.Nodes.Clear()
                Me.TreeViewProfiles.Nodes.Clear()
                Me.TreeViewSections.Nodes.Clear()
                ptMgr.ClearAll()

                Me.Text = My.Application.Info.Title & " - " & IO.Path.GetFileName(.FileName)

                Me.ToolStripStatusLabel1.Text = "Loading - " & .FileName
                ' Refresh and DoEvents let the "Loading" status text paint before LoadLandXMLFile
                ' blocks the UI thread.
                Me.Refresh()
                Application.DoEvents()

                LoadLandXMLFile(.FileName)
                WriteLog("Loaded file " & .FileName, True)

                Me.ToolStripStatusLabel1.Text = "Ready"


            End If
        End With
    End Sub

    Private Sub ReadmeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadmeToolStripMenuItem.Click
        Dim browser As New formBrowser
        browser.ShowDialog(Me)
    End Sub
    Private Sub LogFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogFileToolStripMenuItem.Click
        moduleMain.OpenLogFile()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim aboutBox As New AboutBox
        aboutBox.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Decides whether the tree context menu opens and which items it shows, based on the selected
    ''' node of the tree it was opened on.
    ''' </summary>
    Private Sub ContextMenuStripTreeView_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStripTreeView.Opening

        Dim menu As ContextMenuStrip
        menu = DirectCast(sender, ContextMenuStrip)
        Me.CurrentTreeview = menu.SourceControl

        ' The menu is cancelled when nothing is selected, for example after a click on empty tree
        ' space cleared the selection.
        If Me.CurrentTreeview.SelectedNode Is Nothing Then
            e.Cancel = True
            Exit Sub
        ElseIf Me.CurrentTreeview.Nodes.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If

        Dim ImgIndex As Integer
        ImgIndex = Me.CurrentTreeview.SelectedNode.ImageIndex

        ' Image index 0 means shown, so the item offers "Hide"; 1 or 2 offer "Show"; anything
        ' above 2 is not a visibility node, so no menu opens.
        If ImgIndex > 2 Then
            e.Cancel = True
            Exit Sub
        ElseIf ImgIndex = 0 Then 'on
            Me.ToolStripMenuItemHideShow.Text = "Hide"
        Else
            Me.ToolStripMenuItemHideShow.Text = "Show"
        End If

        'reset 
        Me.ToolStripMenuItemCenterOn.Visible = False
        ' Every optional item starts hidden on each opening; the checks below only switch items
        ' on.
        Me.ToolStripSeparatorZoom.Visible = False
        Me.ToolStripMenuItemZoomTo.Visible = False
        Me.ToolStripMenuItemSeperatorShowPoints.Visible = False
        Me.ToolStripMenuItemShowPoints.Visible = False

        If Me.CurrentTreeview Is Me.TreeViewPlan Then

            Try
                If Me.CurrentTreeview.SelectedNode.Tag IsNot Nothing Then

                    ' A tag that is not a DictionaryEntry, or an empty CurrentObjects list, throws
                    ' here; the Catch below swallows it, and the menu then opens with only
                    ' Hide/Show.
                    Dim oEntry As DictionaryEntry = CType(Me.CurrentTreeview.SelectedNode.Tag, DictionaryEntry)
                    Dim oData = oEntry.Value
                    If oData IsNot Nothing Then
                        ' When the entry carries data, its type chooses the item: PipeInfo gets
                        ' Zoom To, StructInfo gets Center On.
                        If oData.GetType Is GetType(PipeInfo) Then
                            Me.ToolStripMenuItemZoomTo.Visible = True
                            Me.ToolStripSeparatorZoom.Visible = True
                        ElseIf oData.GetType Is GetType(StructInfo) Then
                            Me.ToolStripMenuItemCenterOn.Visible = True
                            Me.ToolStripSeparatorZoom.Visible = True
                        End If
                    Else
                        ' Without data, the first object that TreeViewPlan_AfterSelect put in
                        ' CurrentObjects decides: area and line geometry gets Zoom To, point
                        ' geometry gets Center On, matched by Styles name text.
                        If Me.GraphicsPlanePlanView.CurrentObjects IsNot Nothing Then
                            With Me.GraphicsPlanePlanView.CurrentObjects(0)
                                Select Case .GeomType
                                    Case Styles.Face.ToString, _
                                          Styles.Parcel.ToString, _
                                          Styles.Alignment.ToString, _
                                          Styles.PlanFeature.ToString

                                        Me.ToolStripMenuItemZoomTo.Visible = True
                                        Me.ToolStripSeparatorZoom.Visible = True

                                    Case Styles.Point.ToString, _
                                           Styles.CgPoint.ToString, _
                                            Styles.XPoint.ToString
                                        Me.ToolStripMenuItemCenterOn.Visible = True
                                        Me.ToolStripSeparatorZoom.Visible = True
                                End Select

                            End With
                        End If
                    End If
                End If

                ' A node titled "chain" (any case) that has children also gets the Show Points
                ' item.
                If StrComp(Me.CurrentTreeview.SelectedNode.Text, "chain", CompareMethod.Text) = 0 Then
                    If Me.CurrentTreeview.SelectedNode.Nodes.Count > 0 Then
                        Me.ToolStripMenuItemShowPoints.Visible = True
                        Me.ToolStripMenuItemSeperatorShowPoints.Visible = True
                    End If
                End If

            Catch ex As Exception

            End Try
        ElseIf Me.CurrentTreeview Is Me.TreeViewProfiles Then
            ' Profile nodes always offer Zoom To; nodes in the sections tree only ever get
            ' Hide/Show.
            Me.ToolStripSeparatorZoom.Visible = True
            Me.ToolStripMenuItemZoomTo.Visible = True
        End If

    End Sub
    Private Sub ToolStripMenuItemHideShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemHideShow.Click

        Dim iImage As Integer
        ' The current image index is read once and passed down the whole subtree, so every child
        ' gets the same new state as the clicked node. Hiding a shown parent hides all children,
        ' including any that were already hidden.
        iImage = Me.CurrentTreeview.SelectedNode.ImageIndex
        If Me.CurrentTreeview Is Me.TreeViewPlan Then
            Me.ShowHidePlanElement(Me.CurrentTreeview.SelectedNode, iImage)
            Me.GraphicsPlanePlanView.RedrawAll()
        ElseIf Me.CurrentTreeview Is Me.TreeViewProfiles Then
            Me.ShowHideProfileElement(Me.CurrentTreeview.SelectedNode, iImage)
            Me.GraphicsPlaneProfileView.RedrawAll()
        End If

    End Sub
    ''' <summary>
    ''' Sets a profile node and all its descendants shown or hidden: an iImage of 0 hides, any other
    ''' value shows. Only the first index in each node's key is toggled on the profile plane.
    ''' </summary>
    Private Sub ShowHideProfileElement(ByVal treeNode As TreeNode, ByVal iImage As Integer)
        Try
            Dim i As Integer
            If iImage = 0 Then
                treeNode.ImageIndex = Element.Off
                treeNode.SelectedImageIndex = Element.Off

                ' An untagged node converts to an empty DictionaryEntry whose Key is Nothing, so
                ' its icon changes but no draw object is touched.
                Dim oEntry As System.Collections.DictionaryEntry = CType(treeNode.Tag, System.Collections.DictionaryEntry)
                If oEntry.Key IsNot Nothing Then
                    ' Only the leading number is used; a key of "12 13" toggles object 12 alone.
                    Dim sDataKey As Integer = CType(CType(treeNode.Tag, System.Collections.DictionaryEntry).Key.ToString.Split(" ")(0), Integer)
                    ' HideDesignElements runs before every keyed hide, including each one reached
                    ' through recursion.
                    Me.GraphicsPlaneProfileView.HideDesignElements()
                    Me.GraphicsPlaneProfileView.SetDrawObjVisible(sDataKey, False)
                End If

            Else
                treeNode.ImageIndex = 0
                treeNode.SelectedImageIndex = 0

                Dim oEntry As System.Collections.DictionaryEntry = CType(treeNode.Tag, System.Collections.DictionaryEntry)
                If oEntry.Key IsNot Nothing Then
                    Dim sDataKey As Integer = CType(CType(treeNode.Tag, System.Collections.DictionaryEntry).Key.ToString.Split(" ")(0), Integer)
                    Me.GraphicsPlaneProfileView.SetDrawObjVisible(sDataKey, True)
                End If

            End If


            If treeNode.Nodes.Count > 0 Then
                Dim cNode As TreeNode
                For i = 0 To treeNode.Nodes.Count - 1
                    cNode = treeNode.Nodes.Item(i)
                    ' Recursion passes the same iImage, so the whole subtree ends up in one state;
                    ' an exception is logged and stops the rest of that subtree.
                    ShowHideProfileElement(cNode, iImage)
                Next
            End If

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Plan-view counterpart of ShowHideProfileElement, but it toggles every index in the key and
    ''' skips a node with image index above 2 together with its whole subtree.
    ''' </summary>
    Private Sub ShowHidePlanElement(ByVal treeNode As TreeNode, ByVal iImage As Integer)
        Try
            If treeNode.ImageIndex > 2 Then Exit Sub
            Dim bShow As Boolean
            If iImage = 0 Then
                bShow = False
                treeNode.ImageIndex = Element.Off
                treeNode.SelectedImageIndex = Element.Off
            Else
                bShow = True
                treeNode.ImageIndex = 0
                treeNode.SelectedImageIndex = 0
            End If

            Dim oEntry As System.Collections.DictionaryEntry = CType(treeNode.Tag, System.Collections.DictionaryEntry)

            Dim sDataKey As String
            ' An untagged node gives a Nothing key; Trim turns it into an empty string, so the
            ' loop below is skipped.
            sDataKey = Trim(CStr(oEntry.Key))

            If sDataKey <> "" Then
                Dim s, sNumbers() As String
                ' A key "4 7 9" toggles objects 4, 7 and 9. An empty piece from doubled spaces
                ' fails Convert.ToInt32, which is logged, and that node's children are then not
                ' processed.
                sNumbers = sDataKey.Split(New [Char]() {" "c})
                For Each s In sNumbers
                    Me.GraphicsPlanePlanView.SetDrawObjVisible(Convert.ToInt32(s), bShow)
                Next
            End If

            Dim i As Integer
            If treeNode.Nodes.Count > 0 Then
                Dim cNode As TreeNode
                For i = 0 To treeNode.Nodes.Count - 1
                    cNode = treeNode.Nodes.Item(i)
                    Me.ShowHidePlanElement(cNode, iImage)
                Next
            End If

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Centers the plan view on the bounding box of the object named by the node's key. The key
    ''' must be a single integer; otherwise conversion throws and the click does nothing.
    ''' </summary>
    Private Sub CenterOnToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemCenterOn.Click
        Try

            Dim tNode As TreeNode
            tNode = Me.CurrentTreeview.SelectedNode

            If tNode.Tag IsNot Nothing Then

                'At least one info has to be attached on the node
                Dim oEntry As DictionaryEntry = CType(tNode.Tag, DictionaryEntry)

                If oEntry.Key IsNot Nothing Then

                    Dim oEntry2 As DictionaryEntry = CType(tNode.Tag, DictionaryEntry)
                    Dim iDataKey As Integer = Convert.ToInt32(oEntry2.Key)

                    Dim cExtents As New CoorExtents(Me.GraphicsPlanePlanView.getObjectRange(iDataKey))

                    Dim dCenX As Double
                    Dim dCenY As Double
                    ' Treats ExtentsX/Y as the far corner: origin 10 and extents 30 give a center
                    ' of 10 + (30 - 10) / 2 = 20.
                    dCenX = cExtents.OriginX + (cExtents.ExtentsX - cExtents.OriginX) / 2.0
                    dCenY = cExtents.OriginY + (cExtents.ExtentsY - cExtents.OriginY) / 2.0
                    Me.GraphicsPlanePlanView.CenterOnPoint(dCenX, dCenY)

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Zooms the plan or profile plane to the objects of the selected node, or, for an untagged
    ''' parent, to those of all its descendants.
    ''' </summary>
    Private Sub ZoomToToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemZoomTo.Click

        Dim tNode As TreeNode
        tNode = Me.CurrentTreeview.SelectedNode
        Dim indexes As String
        indexes = ""

        If tNode.Tag IsNot Nothing AndAlso CType(tNode.Tag, DictionaryEntry).Key IsNot Nothing Then

            Dim oEntry2 As DictionaryEntry = CType(tNode.Tag, DictionaryEntry)
            ' A tagged node's key is passed as-is, so a multi-index key like "3 4" zooms to all of
            ' those objects together.
            indexes = CType(oEntry2.Key, String)

        ElseIf tNode.Nodes.Count > 0 Then
            'need to go through the cnode children and grab all keys from the datatables
            indexes = ""
            ' Collects keys from the node and all its descendants. An untagged parent with
            ' children "3" and "4 5" yields " 3 4 5 ", trimmed so the list starts with the first index.
            RecurseTree(tNode, indexes)
            indexes = Trim(indexes)
        End If

        If indexes <> "" Then

            ' Only the plan and profile trees enable Zoom To, so any tree other than the plan tree
            ' is treated as the profile tree here.
            If Me.CurrentTreeview Is Me.TreeViewPlan Then
                Me.GraphicsPlanePlanView.ZoomToObjects(indexes)
            Else
                Me.GraphicsPlaneProfileView.ZoomToObjects(indexes)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applied to a "chain" node: every child's draw object is set not visible on the plan plane
    ''' and its icon is set to Off, followed by one redraw. Each child key must be a single integer.
    ''' </summary>
    Private Sub ToolStripMenuItemShowPoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemShowPoints.Click
        Dim cNode As TreeNode
        For Each cNode In CurrentTreeview.SelectedNode.Nodes
            Dim oEntry As DictionaryEntry = CType(cNode.Tag, DictionaryEntry)
            Dim sDataKey As String
            sDataKey = Trim(CStr(oEntry.Key))
            Me.GraphicsPlanePlanView.SetDrawObjVisible(Convert.ToInt32(sDataKey), False)
            cNode.ImageIndex = Element.Off
            cNode.SelectedImageIndex = Element.Off
        Next
        Me.GraphicsPlanePlanView.RedrawAll()
    End Sub

    ''' <summary>
    ''' Copies a node's checked state down to all its descendants. The assignments raise AfterCheck
    ''' with action Unknown, which TreeView_AfterCheck ignores, so they do not re-enter the cascade.
    ''' </summary>
    Private Sub CheckNodes(ByVal cNode As TreeNode)
        Try
            Dim nodes As TreeNode
            For Each nodes In cNode.Nodes
                nodes.Checked = cNode.Checked
                CheckNodes(nodes)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Walks from the node to the root; a checked node checks its parent, and that parent then
    ''' checks its own parent, so every ancestor ends up checked. An unchecked node changes nothing.
    ''' </summary>
    Private Sub CheckParent(ByVal cNode As TreeNode)
        Try

            Do While cNode.Parent IsNot Nothing
                If cNode.Checked = True Then
                    cNode.Parent.Checked = True
                End If
                cNode = cNode.Parent
            Loop

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Recomputes each ancestor, bottom up, as checked only if at least one of its children is
    ''' checked. Unchecking A under a parent whose other child B is unchecked clears the parent, and
    ''' then its parent is judged the same way.
    ''' </summary>
    Private Sub UnCheckParent(ByVal cNode As TreeNode)
        Try

            Do While cNode.Parent IsNot Nothing
                Dim cNode2 As TreeNode
                For Each cNode2 In cNode.Parent.Nodes()
                    ' The parent is cleared first and set back on the first checked child found,
                    ' so it stays cleared only when no child is checked.
                    cNode.Parent.Checked = False
                    If cNode2.Checked = True Then
                        cNode.Parent.Checked = True
                        Exit For
                    End If
                Next
                cNode = cNode.Parent
            Loop

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the component data of the selected profile element and makes its subtree visible. The
    ''' element data comes from CurrentProfileElementData, which profile clicks or a section-profile
    ''' choice have set.
    ''' </summary>
    Private Sub TreeViewProfiles_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewProfiles.AfterSelect
        Try

            Dim indexes As String
            indexes = ""
            If e.Node.Tag IsNot Nothing AndAlso CType(e.Node.Tag, DictionaryEntry).Key IsNot Nothing Then

                Dim DictionaryEntry2 As DictionaryEntry = CType(e.Node.Tag, DictionaryEntry)

                indexes = CType(DictionaryEntry2.Key, String)

                Me.ListViewComponentData.Items.Clear()
                If CurrentProfileElementData IsNot Nothing Then

                    ' The first index in the key is the lookup key into the tracked profile's
                    ' element list; the list view stays empty if that index is not present.
                    Dim sut As Integer = CType(indexes.Split(" ")(0), Integer)
                    If CurrentProfileElementData.ContainsKey(sut) Then
                        If CurrentProfileElementData(sut).GetType Is GetType(classLineData) Then
                            Dim LineInfo As classLineData
                            LineInfo = CType(CurrentProfileElementData(sut), classLineData)
                            Me.ListViewComponentData.Items.Add(LineInfo.BeginStationLVI)
                            Me.ListViewComponentData.Items.Add(LineInfo.BeginElevationLVI)
                            Me.ListViewComponentData.Items.Add(LineInfo.EndStationLVI)
                            Me.ListViewComponentData.Items.Add(LineInfo.EndElevationLVI)
                            Me.ListViewComponentData.Items.Add(LineInfo.DistanceLVI)
                            Me.ListViewComponentData.Items.Add(LineInfo.LengthLVI)


                        ElseIf CurrentProfileElementData(sut).GetType Is GetType(classCurveData) Then
                            Dim CurveInfo As classCurveData
                            CurveInfo = CType(CurrentProfileElementData(sut), classCurveData)

                            ' Each curve type lists its own rows: circular curves show radius,
                            ' angle and chord values, symmetric parabolas show grades and one
                            ' length, and unsymmetric ones show in and out lengths.
                            Select Case CurveInfo.Type
                                Case classCurveData.CurveType.Circular
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.RadiusLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.AngleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.LengthLVI)

                                    Me.ListViewComponentData.Items.Add(CurveInfo.DegreeLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.ChordLengthLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.TangentLVI)

                                Case classCurveData.CurveType.SymParabolic
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.GradeInLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.GradeOutLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.LengthLVI)

                                Case classCurveData.CurveType.UnsymParabolic
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPCEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTStaLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPTEleLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.GradeInLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.GradeOutLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.LengthInLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.LengthOutLVI)
                                    Me.ListViewComponentData.Items.Add(CurveInfo.VPIVertCurveDist)

                            End Select


                        End If
                    End If
                    ' Design elements are highlighted only when profile data is tracked; the
                    ' visibility change below happens either way.
                    Me.GraphicsPlaneProfileView.ShowDesignElements(indexes)

                End If

            ElseIf e.Node.Nodes.Count > 0 Then
                'need to go through the cnode children and grab all keys from the datatables
                indexes = ""
                ' RecurseTree appends a space for every node, so indexes is non-empty whenever the
                ' node has children and the subtree is always shown.
                RecurseTree(e.Node, indexes)
            End If

            If indexes <> "" Then
                ' An iImage of 1 takes the "show" branch, so selecting a profile node makes it and
                ' all its descendants visible.
                ShowHideProfileElement(e.Node, 1)
                Me.GraphicsPlaneProfileView.RedrawAll()
            End If

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the key of the node and then, depth first, the keys of all its descendants, each
    ''' followed by a space. An untagged node adds only the space, and a tag that is not a
    ''' DictionaryEntry throws.
    ''' </summary>
    Private Sub RecurseTree(ByVal tn As TreeNode, ByRef indexes As String)
        indexes &= CType(tn.Tag, DictionaryEntry).Key & " "
        Dim cNode As TreeNode
        For Each cNode In tn.Nodes
            RecurseTree(cNode, indexes)
        Next
    End Sub

    Private Sub TreeView_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewPlan.AfterCheck, TreeViewProfiles.AfterCheck

        ' Only user actions start the cascade; checks set by the cascade itself arrive with action
        ' Unknown, and skipping them keeps the handler from re-entering.
        If e.Action <> TreeViewAction.Unknown Then
            Try
                CheckNodes(e.Node)
                ' Down first, then parents are checked, then parents without a checked child are
                ' cleared, so ancestors match the new state whether the node was checked or
                ' unchecked.
                CheckParent(e.Node)
                UnCheckParent(e.Node)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Selects the node under the pointer for any mouse button, so a right-click makes that node
    ''' the one the context menu acts on; a click on empty space clears the selection.
    ''' </summary>
    Private Sub TreeViewPlan_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewPlan.MouseClick
        Try
            Dim tView As TreeView
            tView = CType(sender, TreeView)
            Dim tNode As TreeNode
            tNode = tView.GetNodeAt(e.Location)
            tView.SelectedNode = tNode
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TreeViewSections_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewSections.MouseClick
        Try
            Dim tView As TreeView
            tView = CType(sender, TreeView)
            Dim tNode As TreeNode
            tNode = tView.GetNodeAt(e.Location)
            tView.SelectedNode = tNode
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Besides selecting the clicked node, starts tracking its profile. The tag's Value is itself a
    ''' DictionaryEntry whose Key is the profile name and whose Value is its element list.
    ''' </summary>
    Private Sub TreeViewProfiles_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewProfiles.MouseClick
        Try
            Dim tView As TreeView
            tView = CType(sender, TreeView)
            Dim tNode As TreeNode
            tNode = tView.GetNodeAt(e.Location)
            tView.SelectedNode = tNode

            ' Clicking empty space leaves tNode Nothing; the exception that follows is logged.
            If tNode.Tag IsNot Nothing Then
                Dim DictionaryEntry As DictionaryEntry = CType(tNode.Tag, DictionaryEntry)
                Dim ProfileEntry As DictionaryEntry = CType(DictionaryEntry.Value, DictionaryEntry)
                frmMain.ToolStripStatusLabel1.Text = "Now tracking elevation data from profile named - " & ProfileEntry.Key
                ProfileName = CStr(ProfileEntry.Key)
                ' A Nothing element list keeps the previously tracked data, while the name and
                ' status text still change.
                If ProfileEntry.Value IsNot Nothing Then
                    CurrentProfileElementData = CType(ProfileEntry.Value, SortedList)
                End If

            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the cross-section display for the selected section and reloads its profile choices
    ''' only when the section changes.
    ''' </summary>
    Private Sub TreeViewSections_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewSections.AfterSelect

        Dim indexes As String, pCopy As TreeNode, DictionaryEntry As DictionaryEntry
        ' The Static value survives between calls and holds the section profile node loaded last.
        Static cSectionCopy As TreeNode = Nothing
        Try

            If e.Node.Tag IsNot Nothing Then

                'At least one info has to be attached on the node
                DictionaryEntry = CType(e.Node.Tag, DictionaryEntry)

                pCopy = TryCast(DictionaryEntry.Value, TreeNode)
                ' cSectionCopy is assigned before the profile tree is rebuilt. Setting
                ' SelectedNode below raises TreeViewSectionProfiles_AfterSelect, which calls back
                ' into this handler, and that inner call then finds the same node and skips the
                ' rebuild.
                If cSectionCopy Is Nothing OrElse cSectionCopy IsNot pCopy Then
                    cSectionCopy = pCopy
                    With TreeViewSectionProfiles
                        .Nodes.Clear()
                        ' A clone is shown, so the profile tree does not take the node that is
                        ' held in the section's tag.
                        .Nodes.Add(CType(pCopy.Clone, TreeNode))
                        .ExpandAll()
                        .SelectedNode = .Nodes(0).FirstNode
                    End With
                End If

                Me.GraphicsPlaneSectionView.HideAllObjects()

                DictionaryEntry = CType(e.Node.Tag, DictionaryEntry)
                indexes = Trim(CStr(DictionaryEntry.Key))
                ' The section's key is trimmed and passed to SetCrossSectionElevation, and its
                ' result becomes the objects the section plane draws.
                Me.GraphicsPlaneSectionView.CrossSectionObjects = SetCrossSectionElevation(indexes)
                Me.GraphicsPlaneSectionView.ZoomToDesignObjects(Me.CheckBoxZoomToDesign.Checked)

            End If
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)

        End Try

    End Sub
    ''' <summary>
    ''' Tracks the chosen profile's element list, which is stored directly in the node's Tag, and
    ''' re-runs the section handler so the cross section is rebuilt against that profile.
    ''' </summary>
    Private Sub TreeViewSectionProfiles_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewSectionProfiles.AfterSelect
        Try
            If e.Node.Tag IsNot Nothing Then
                Me.ToolStripStatusLabel1.Text = "Now tracking elevation data from profile named - " & e.Node.Text
                CurrentProfileElementData = CType(e.Node.Tag, SortedList)

                'select it and create a new treeview selection event
                If Me.TreeViewSections.SelectedNode IsNot Nothing Then
                    TreeViewSections_AfterSelect(New Object, New TreeViewEventArgs(Me.TreeViewSections.SelectedNode))
                End If
            End If

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Makes CurrentObjects hold the draw objects named by the selected node's key, which the
    ''' context menu later inspects. An untagged node or an empty key keeps the previous list.
    ''' </summary>
    Private Sub TreeViewPlan_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewPlan.AfterSelect
        Try

            If e.Node.Tag IsNot Nothing Then


                'The dictionary key might be a single number or a space seperated list of numbers.
                'The assignment of objects to treenodes can have varying degrees of detail, which 
                'is what all of this code is doing. It will look up an object or objects from the 
                'designobjects list and assign it/them to the current objects list.
                Dim DictionaryEntry As DictionaryEntry = CType(e.Node.Tag, DictionaryEntry)
                Dim sDataKey As String
                Dim sNumbers() As String
                sDataKey = Trim(CStr(DictionaryEntry.Key))

                If sDataKey <> "" Then
                    ' A new list replaces the old one on every keyed selection. If a conversion
                    ' throws partway through, the list keeps only the objects added so far and the
                    ' error is swallowed.
                    Me.GraphicsPlanePlanView.CurrentObjects = New List(Of DrawObject)
                    sNumbers = sDataKey.Split(New [Char]() {" "c})
                    Dim s As String
                    For Each s In sNumbers
                        Me.GraphicsPlanePlanView.CurrentObjects.Add(Me.GraphicsPlanePlanView.getDrawingObject(Convert.ToInt32(s)))
                    Next

                End If

                Me.GraphicsPlanePlanView.RedrawAll()
                Me.GraphicsPlanePlanView.Refresh()
            End If

        Catch ex As Exception
        End Try


    End Sub

    Private Sub TabControlMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlMain.SelectedIndexChanged

        With CType(sender, TabControl)
            ' Profile and section planes are redrawn when their tab becomes visible.
            If .SelectedTab Is TabPageProvileView Then
                GraphicsPlaneProfileView.RedrawAll()
            ElseIf .SelectedTab Is TabPageSectionView Then
                GraphicsPlaneSectionView.RedrawAll()
            End If
        End With
    End Sub

    Private Sub RadioButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
       RadioButtonGrayscaleSurface.Click, RadioButtonSpectrumSurface.Click, RadioButtonSlope.Click, RadioButtonElevation.Click, _
       CheckBoxFillPolygons.Click, CheckBoxShowSlopeVectors.Click, RadioButtonWhiteContour.Click, RadioButtonGrayscaleContour.Click, RadioButtonSpectrumContour.Click, RadioButtonWhiteSurface.Click
        ' Every one of these display option controls causes a plan-view redraw; this handler
        ' changes nothing else.
        GraphicsPlanePlanView.RedrawAll()

    End Sub

    Private Sub CheckBoxSetElevation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSetElevation.CheckedChanged
        Try

            ' The profile picker is usable only while elevations are applied to sections.
            TreeViewSectionProfiles.Enabled = CheckBoxSetElevation.Checked
            LabelSelectProfileAlignment.Enabled = CheckBoxSetElevation.Checked
            If CheckBoxSetElevation.Checked = False Then
                ' Clearing this box raises CheckBoxZoomToDesign_CheckedChanged, which rebuilds the
                ' section once before the rebuild below.
                CheckBoxZoomToDesign.Checked = False
            End If

            ' Re-running the selection handler rebuilds the current section with the new setting.
            If TreeViewSections.SelectedNode IsNot Nothing Then
                TreeViewSections_AfterSelect(New Object, New TreeViewEventArgs(TreeViewSections.SelectedNode))
            End If

        Catch ex As Exception
        End Try
    End Sub
    Private Sub CheckBoxZoomToDesign_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxZoomToDesign.CheckedChanged
        ' The current section is rebuilt so the zoom choice takes effect at once.
        If TreeViewSections.SelectedNode IsNot Nothing Then
            TreeViewSections_AfterSelect(New Object, New TreeViewEventArgs(TreeViewSections.SelectedNode))
        End If
    End Sub

    Private Sub CustomizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomizeToolStripMenuItem.Click
        Dim objStyles As New fromPenStyles
        ' The pen style form opens modeless with frmMain as its owner, so the main window stays
        ' usable while it is open.
        objStyles.Show(frmMain)

    End Sub

End Class
