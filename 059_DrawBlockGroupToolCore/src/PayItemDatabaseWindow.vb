' Lets the user pick a block, either from a pay item database or from a drawing file, and hands
' back the chosen block together with the blocks around it. On load it restores the saved dialog
' size. It then reads the database path from the current user's registry; if that file is missing
' it asks for one and remembers the choice. Finally it builds a tree of categories whose leaves
' are pay items that name a block and match the filter text. On OK, the blocks under the selected
' category (or under the parent of a selected leaf) are loaded into BlockCollection. The block
' whose name matches the selection becomes SelectedBlock, and callers read both properties once
' DialogResult is OK.
Imports System.IO
Imports DrawBlockGroupToolCore.DataObject
Imports DrawBlockGroupToolLibraryCore
Imports Microsoft.Win32
Imports PayItemDatabaseCore


Public Class PayItemDatabaseWindow

    ''' <summary>
    ''' Root of the loaded database; its Categories become the top-level tree nodes, and Load
    ''' replaces it with what was read from file.
    ''' </summary>
    Private PayItemDataBase As PayitemCategory = New PayitemCategory()

    ''' <summary>
    ''' Persists the dialog width and height: read in Load, written back in FormClosing.
    ''' </summary>
    Private settings As New AppSettings


    Private _selectedBlock As Block

    ''' <summary>
    ''' Held as Object and converted with CStr/ToString when filtering; an empty or blank value lets
    ''' every block pay item through.
    ''' </summary>
    Private FilterString As Object = String.Empty

    ''' <summary>
    ''' Replaced by a new Blocks on each OK click, so it holds only the blocks gathered for the
    ''' latest selection.
    ''' </summary>
    Private _blockCollection As Blocks

    Public Property SelectedBlock() As Block
        Get
            Return _selectedBlock
        End Get
        Set(value As Block)
            _selectedBlock = value
        End Set
    End Property

    Public Property BlockCollection() As Blocks
        Get
            Return _blockCollection
        End Get
        Set(value As Blocks)
            _blockCollection = value
        End Set
    End Property

    Private Sub PayItemDatabaseWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            ' load Payitems
            If settings.LoadSettings() = True Then
                Me.Width = CInt(settings.PayItemDialogWidth)
                Me.Height = CInt(settings.PayItemDialogHeight)
            End If

            ' Opened read-only; when the key or its value is absent, DatabasePath stays empty,
            ' File.Exists fails and the user is prompted for a file.
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            Dim DatabasePath As String = String.Empty
            If key IsNot Nothing Then
                DatabasePath = CStr(key.GetValue("Custom"))
                key.Close()
            End If

            If (File.Exists(DatabasePath)) Then
                PayItemDataBase = PayitemCategory.Read(DatabasePath)
            Else
                Using fd As OpenFileDialog = New OpenFileDialog()

                fd.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"

                If (fd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then

                    PayItemDataBase = PayitemCategory.Read(fd.FileName)

                    If (PayItemDataBase IsNot Nothing) Then
                        ' The existing key was opened read-only, so it is closed and reopened
                        ' writable before SetValue; when it did not exist it is created instead.
                        If key IsNot Nothing Then
                            key.Close()
                            key = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            key = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If

                        key.SetValue("Custom", fd.FileName)
                        key.Close()
                    Else
                        MessageBox.Show("No project payitem database found.  Please run Entity Manager to create and save the project payitem database", "No project payitem database found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    ' Cancelling the file dialog ends loading here; the catch below reports the
                    ' message and loadTreeview is skipped, leaving the tree empty.
                    Throw New System.Exception("No payitem database found.")
                End If
                End Using
            End If
            loadTreeview()
            ' Clears any selection so OK reports "Nothing selected" until the user picks a node.
            TreeViewPayItems.SelectedNode = Nothing

        Catch ex As System.Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the database with the current filter; Nodes.Clear also drops
    ''' any branch added by Browse. A category with no visible children is not added, so filtering
    ''' hides empty branches.
    ''' </summary>
    Private Sub loadTreeview()
        Dim selNode As TreeNode = TreeViewPayItems.SelectedNode
        Dim viewCount As Integer = 0
        TreeViewPayItems.Nodes.Clear()
        If (PayItemDataBase IsNot Nothing AndAlso PayItemDataBase.Categories IsNot Nothing) Then
            Dim cat As PayitemCategory
            For Each cat In PayItemDataBase.Categories
                Dim subCats As TreeNode = New TreeNode(cat.Title)
                getCategories(subCats, cat.Categories)
                getPayitems(subCats, cat)
                If (subCats.Nodes.Count > 0) Then
                    TreeViewPayItems.Nodes.Add(subCats)
                End If
            Next
            TreeViewPayItems.ExpandAll()
            If (selNode IsNot Nothing AndAlso TreeViewPayItems.Nodes.Contains(selNode)) Then
                viewCount = selNode.Index
            End If
            ZoomToNode(viewCount)
        End If
    End Sub

    Private Sub PayItemDatabaseWindow_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        settings.PayItemDialogWidth = Me.Width
        settings.PayItemDialogHeight = Me.Height
        settings.SaveSettings()
    End Sub

    ''' <summary>
    ''' Depth-first: a child category node is attached only after its own subtree is built and found
    ''' non-empty, so a category survives when any descendant pay item passes the filter.
    ''' </summary>
    Private Sub getCategories(n As TreeNode, cats As PayitemCategory())
        If (Not cats Is Nothing) Then
            Dim cat As PayitemCategory
            For Each cat In cats
                Dim subCats As TreeNode = New TreeNode(cat.Title)
                getCategories(subCats, cat.Categories)
                getPayitems(subCats, cat)
                If (subCats.Nodes.Count > 0) Then
                    n.Nodes.Add(subCats)
                End If
            Next
        End If
    End Sub
    Private Sub getPayitems(n As TreeNode, cat As PayitemCategory)

        If (Not cat.PayItems Is Nothing) Then
            Dim pi As Payitem
            For Each pi In cat.PayItems
                ' Pay items without a Block attribute never appear in the tree.
                If (pi.Attributes.Block <> "") Then

                    ' For Id "101" and Description "Pipe" the text is "BLOCK - 101 - Pipe"; the
                    ' filter is matched case-insensitively against this whole string, so a filter
                    ' of "block" matches every item.
                    Dim itemText As String = "BLOCK - " & pi.Attributes.Id & " - " & pi.Attributes.Description

                    Dim contains As Boolean = False
                    If (Not String.IsNullOrWhiteSpace(CStr(FilterString))) Then
                        If (itemText.ToLower.Contains(FilterString.ToString.ToLower)) Then
                            contains = True
                        End If
                    Else
                        contains = True
                    End If
                    If contains Then
                        Dim itemNode As TreeNode = New TreeNode(itemText)
                        itemNode.Tag = pi 'gives me acces to the pi object at all times in the treeview
                        n.Nodes.Add(itemNode)

                    End If
                End If
            Next


        End If
    End Sub

    ''' <summary>
    ''' Builds the library file path from a folder held in an environment variable plus Data\Blocks\
    ''' and the item's BlockLibrary; returns an empty string when the item names no block.
    ''' </summary>
    Private Function GetBlockLibraryPath(pi As Payitem) As String
        If (pi.Attributes.Block <> "") Then
            Dim environmentPath As String = Environment.GetEnvironmentVariable("PELTELIN2025.C3D.Local")
            Return Path.Combine(environmentPath, "Data\Blocks\" & pi.Attributes.BlockLibrary)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Walks the children of tn, and each child's Tag decides how it is handled. A String tag comes
    ''' from Browse and holds "file;name"; a Payitem tag comes from the database. A node without a
    ''' tag but with children is a category and is searched recursively.
    ''' </summary>
    Private Sub GetBlocks(tn As TreeNode)
        For Each cn As TreeNode In tn.Nodes
            If (TypeOf cn.Tag Is String) Then
                Dim tag As String = CStr(cn.Tag)
                ' Splitting at the last semicolon keeps semicolons inside the file path;
                ' "C:\x\site.dwg;Door" gives path "C:\x\site.dwg" and name "Door".
                Dim sep As Integer = tag.LastIndexOf(";"c)
                Dim ub As Block = New Block()
                ub.GetBlockByFilePathAndName(tag.Substring(0, sep), tag.Substring(sep + 1))
                _blockCollection.Add(ub)
            ElseIf (Not cn.Tag Is Nothing) Then

                Dim pi As Payitem = CType(cn.Tag, Payitem)
                Dim Block As Block = New Block()

                Block.GetBlockByFilePathAndName(GetBlockLibraryPath(pi), pi.Attributes.Block)
                ' Copies the pay item's attributes onto the block so the caller gets id,
                ' description and layer along with the block itself.
                Block.PayItem = pi
                Block.BlockDescription = pi.Attributes.Description
                Block.BlockId = pi.Attributes.Id
                Block.BlockLayer = pi.Attributes.Layer
                Block.BlockXData = pi.ResultBuffer(Nothing)
                _blockCollection.Add(Block)
            ElseIf (cn.Nodes.Count > 0) Then
                GetBlocks(cn)
            End If
        Next
    End Sub


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The selected leaf's name is remembered, the block list is built from its parent's branch,
    ''' and the matching block is picked out.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            Dim tn As TreeNode = Nothing
            Dim selectedBlockName As String = String.Empty
            tn = TreeViewPayItems.SelectedNode
            If (tn IsNot Nothing) Then
                If (tn.Tag IsNot Nothing) Then
                    If (TypeOf tn.Tag Is String) Then
                        ' Takes the block name after the last semicolon of a Browse tag.
                        selectedBlockName = CStr(tn.Tag).Substring(CStr(tn.Tag).LastIndexOf(";"c) + 1)
                    Else
                        selectedBlockName = CType(tn.Tag, Payitem).Attributes.Block
                    End If
                    ' Moving to the parent makes GetBlocks collect the selected leaf's siblings
                    ' too; when a category is selected its Tag is Nothing, so tn stays put and
                    ' selectedBlockName stays empty.
                    tn = tn.Parent
                End If
                _blockCollection = New Blocks
                GetBlocks(tn)

                ' Every match reassigns _selectedBlock, so with duplicate names the last one in
                ' tree order wins.
                For Each b As Block In _blockCollection
                    If (selectedBlockName = b.BlockName) Then
                        _selectedBlock = b
                    End If
                Next


                ' DialogResult is set to OK only on this path, which is how the caller tells a
                ' completed selection from a cancel or an error.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Nothing selected. Please select a block.", "No Block Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If




        Catch ex As System.Exception
            ' The exception text is not shown; the user sees only this generic message.
            MessageBox.Show("Error occured selecting the block.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a "User Defined" top-level branch listing every block in the chosen drawing. Each
    ''' node's tag is "file;name", which GetBlocks and ButtonOK split again.
    ''' </summary>
    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()

        fd.Filter = "dwg files (*.dwg)|*.dwg|All files (*.*)|*.*"
        fd.FilterIndex = 0
        fd.RestoreDirectory = True

        If (fd.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Dim bc As Blocks = New Blocks
            bc.GetBlocks(fd.FileName)
            Dim n As TreeNode = New TreeNode("User Defined")
            Me.TreeViewPayItems.Nodes.Add(n)

            For Each b As Block In bc
                Dim nb As TreeNode = New TreeNode("BLOCK - " & b.BlockName)
                nb.Tag = fd.FileName & ";" & b.BlockName
                n.Nodes.Add(nb)
            Next
            n.Expand()
        End If
    End Sub

    ''' <summary>
    ''' The text box value becomes the filter (blank shows everything) and the tree is rebuilt from
    ''' the database.
    ''' </summary>
    Private Sub ButtonSearch_Click(sender As Object, e As EventArgs) Handles ButtonSearch.Click
        If (Not String.IsNullOrWhiteSpace(TextBoxSearch.Text)) Then
            FilterString = TextBoxSearch.Text
            loadTreeview()
        Else
            FilterString = TextBoxSearch.Text
            loadTreeview()
        End If
    End Sub

    Private Sub ButtonExpand_Click(sender As Object, e As EventArgs) Handles ButtonExpand.Click
        Dim selNode As TreeNode = TreeViewPayItems.SelectedNode
        Dim viewCount As Integer = 0
        Me.TreeViewPayItems.ExpandAll()
        If (selNode IsNot Nothing And TreeViewPayItems.Nodes.Contains(selNode)) Then
            viewCount = selNode.Index
        End If
        ZoomToNode(viewCount)
    End Sub

    Private Sub ButtonCollapse_Click(sender As Object, e As EventArgs) Handles ButtonCollapse.Click
        Dim selNode As TreeNode = TreeViewPayItems.SelectedNode
        Dim viewCount As Integer = 0
        Me.TreeViewPayItems.CollapseAll()
        If (selNode IsNot Nothing And TreeViewPayItems.Nodes.Contains(selNode)) Then
            viewCount = selNode.Index
        End If
        ZoomToNode(viewCount)
    End Sub

    ''' <summary>
    ''' The index refers to a top-level node, which is scrolled into view; nothing happens when the
    ''' tree is empty.
    ''' </summary>
    Private Sub ZoomToNode(index As Integer)
        If (Me.TreeViewPayItems.Nodes.Count > 0) Then
            Me.TreeViewPayItems.Nodes(index).EnsureVisible()
        End If
    End Sub
End Class
