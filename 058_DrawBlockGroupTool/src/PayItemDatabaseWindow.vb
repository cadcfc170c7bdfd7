' Lets the user pick a block either from a pay-item database, shown as a category tree, or from a
' drawing file chosen with Browse. On load, the form restores its size from AppSettings and reads
' the database XML path from the current user's registry. If that file does not exist, it asks for
' one with a file dialog and stores the choice before building the tree. Pay-item leaf nodes carry
' a Payitem in Tag, while nodes added by Browse carry a "filePath;blockName" string. On OK, every
' block node under the selected node's parent is turned into a DataObject.Block in
' BlockCollection, and the one whose name matches the selection becomes SelectedBlock, so callers
' read both after DialogResult OK.
Imports PayItemDataBase
Imports System.IO
Imports Microsoft.Win32
Public Class PayItemDatabaseWindow

    ''' <summary>
    ''' Root category whose Categories become the top-level tree nodes; replaced by whatever
    ''' PayitemCategory.Read returns during load.
    ''' </summary>
    Dim PayItemDataBase As PayitemCategory = New PayitemCategory
    Dim settings As AppSettings = New AppSettings
    Private _selectedBlock As DataObject.Block
    ''' <summary>
    ''' Search text applied by getPayitems: when it is not blank, only labels containing it
    ''' (ignoring case) are shown, and an empty or whitespace value shows everything.
    ''' </summary>
    Dim FilterString = String.Empty

#Region "Properties"
    ''' <summary>
    ''' Assigned by ButtonOK_Click only when a collected block's name matches the selection;
    ''' otherwise it keeps its earlier value.
    ''' </summary>
    Public Property SelectedBlock As DataObject.Block
        Get
            Return _selectedBlock
        End Get
        Set(value As DataObject.Block)
            _selectedBlock = value
        End Set
    End Property

    Private _blockCollection As DataObject.Blocks
    ''' <summary>
    ''' Replaced with a fresh collection and refilled by GetBlocks on every OK click.
    ''' </summary>
    Public Property BlockCollection As DataObject.Blocks
        Get
            Return _blockCollection
        End Get
        Set(value As DataObject.Blocks)
            _blockCollection = value
        End Set
    End Property
#End Region

#Region "Form Events"

    Private Sub PayItemDatabaseWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' The saved size is applied only when LoadSettings reports success; otherwise the
            ' designer size is kept.
            If settings.LoadSettings() Then
                Me.Width = settings.PayItemDialogWidth
                Me.Height = settings.PayItemDialogHeight
            End If

            'Get key from the registry
            Dim PELTELINEntityKey As RegistryKey
            ' Opened read-only; when the key is absent this is Nothing, Database stays empty,
            ' File.Exists returns False and the file dialog below is shown.
            PELTELINEntityKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)

            'Get the custom reg entry value
            Dim Database As String = String.Empty
            If (PELTELINEntityKey IsNot Nothing) Then
                Database = CType(PELTELINEntityKey.GetValue("Custom"), String)
                PELTELINEntityKey.Close()
            End If

            If File.Exists(Database) Then
                PayItemDataBase = PayitemCategory.Read(Database)
            Else

                Using dlg = New OpenFileDialog
                dlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    PayItemDataBase = PayitemCategory.Read(dlg.FileName)
                    If PayItemDataBase IsNot Nothing Then


                        ' The earlier key was read-only, so it is closed and reopened writable
                        ' before SetValue; when the key never existed it is created instead.
                        If PELTELINEntityKey IsNot Nothing Then
                            PELTELINEntityKey.Close()
                            PELTELINEntityKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            PELTELINEntityKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If

                        'write new custom subkey/value
                        PELTELINEntityKey.SetValue("Custom", dlg.FileName)
                        PELTELINEntityKey.Close()
                    Else
                        MessageBox.Show("No project payitem database found.  Please run Entity Manager to create and save the project payitem database", "No project payitem database found", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    End If
                Else
                    ' Cancelling the dialog ends loading through the Catch below, which shows this
                    ' message and leaves the tree empty.
                    Throw New Exception("No payitem database found.")
                End If
                End Using
            End If
            loadTreeview()
            TreeViewPayItems.SelectedNode = Nothing
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Load the Payitem database and display in the TreeView control
    ''' </summary>
    Private Sub loadTreeview()
        ' The selection is captured before Clear so the view can scroll back to the same top-level
        ' position afterwards.
        Dim ts As TreeNode = Me.TreeViewPayItems.SelectedNode
        Dim tn As Integer = 0

        TreeViewPayItems.Nodes.Clear()

        If PayItemDataBase IsNot Nothing AndAlso PayItemDataBase.Categories IsNot Nothing Then
            For Each c As PayitemCategory In PayItemDataBase.Categories
                Dim tnDB As New TreeNode(c.Title)
                getCategories(tnDB, c.Categories)
                getPayitems(tnDB, c)
                ' A category is added only if it ended up with child nodes, so a filter that
                ' matches nothing in a branch hides the whole branch.
                If tnDB.Nodes.Count > 0 Then TreeViewPayItems.Nodes.Add(tnDB)
            Next
            'Show all Payitems
            TreeViewPayItems.ExpandAll()

            If Not ts Is Nothing Then
                ' Only the top-level collection is searched, so a selected child node leaves the
                ' index at 0 and the view scrolls to the first node.
                If TreeViewPayItems.Nodes.Contains(ts) Then
                    tn = ts.Index
                End If
            End If

            ZoomToNode(tn)

        End If

    End Sub


    Private Sub PayItemDatabaseWindow_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The size is saved on every close, including Cancel.
        settings.PayItemDialogWidth = Me.Width
        settings.PayItemDialogHeight = Me.Height

        settings.SaveSettings()

    End Sub

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Recursive counterpart of the top-level loop in loadTreeview; the tree depth follows the
    ''' nesting of Categories, and empty subcategories are left out.
    ''' </summary>
    Private Sub getCategories(n As TreeNode, cats As PayitemCategory())
        If cats IsNot Nothing Then
            For Each c As PayitemCategory In cats
                Dim tnDB As New TreeNode(c.Title)
                getCategories(tnDB, c.Categories)
                getPayitems(tnDB, c)
                If tnDB.Nodes.Count > 0 Then n.Nodes.Add(tnDB)
            Next
        End If
    End Sub

    Private Sub getPayitems(n As TreeNode, cat As PayitemCategory)
        If cat.PayItems IsNot Nothing Then
            For Each p As Payitem In cat.PayItems
                ' Pay items without a block name never appear. For Id "A1" and Description "Curb"
                ' the label is "BLOCK - A1 - Curb", which a filter of "curb" matches.
                If p.Attributes.Block <> "" Then
                    Dim label As String = "BLOCK - " & p.Attributes.Id & " - " & p.Attributes.Description
                    Dim bFilterTerm As Boolean = False ' true if search term is contained in the pay item name
                    If (Not String.IsNullOrWhiteSpace(FilterString)) Then
                        If (label.ToLower().Contains(FilterString.ToString.ToLower())) Then
                            bFilterTerm = True
                        End If
                    Else
                        ' filter field is empty.
                        bFilterTerm = True
                    End If

                    If bFilterTerm Then
                        Dim tnPayitem As New TreeNode(label)
                        tnPayitem.Tag = p
                        n.Nodes.Add(tnPayitem)
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Joins the folder named by an environment variable with Data\Blocks and the pay item's
    ''' BlockLibrary, e.g. BlockLibrary "X.dwg" gives &lt;root&gt;\Data\Blocks\X.dwg; the result is
    ''' empty when no block is named.
    ''' </summary>
    Private Function GetBlockLibraryPath(ByVal pi As Payitem) As String

        If pi.Attributes.Block <> "" Then
            Dim PAK_3DC As String = System.Environment.GetEnvironmentVariable("PELTELIN2023.C3D.Local")
            Dim relativeLibraryPath As String = String.Format("Data\Blocks\{0}", pi.Attributes.BlockLibrary)
            Return IO.Path.Combine(PAK_3DC, relativeLibraryPath)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Visits the direct children of tn. String tags are split into a file path and a block name,
    ''' Payitem tags are copied into block properties, and untagged nodes with children are recursed
    ''' into. The caller must create _blockCollection first.
    ''' </summary>
    Private Sub GetBlocks(ByVal tn As TreeNode)
        Dim subExit As Boolean = False
        For Each t As TreeNode In tn.Nodes
            If TypeOf t.Tag Is String Then
                Dim s As String = CStr(t.Tag)
                ' The last ';' separates the name, so everything before it is treated as the file
                ' path.
                Dim sep As Integer = s.LastIndexOf(";"c)
                Dim ublk As New DrawBlockGroupTool.DataObject.Block
                ublk.GetBlockByFilePathAndName(s.Substring(0, sep), s.Substring(sep + 1))
                Me._blockCollection.Add(ublk)
            ElseIf t.Tag IsNot Nothing Then
                Dim pi = CType(t.Tag, Payitem)
                Dim blk As New DrawBlockGroupTool.DataObject.Block
                blk.GetBlockByFilePathAndName(GetBlockLibraryPath(pi), pi.Attributes.Block)
                blk.PayItem = pi
                blk.BlockDescription = pi.Attributes.Description
                blk.BlockId = pi.Attributes.Id
                blk.BlockLayer = pi.Attributes.Layer
                blk.BlockXData = pi.ResultBuffer(Nothing)
                Me._blockCollection.Add(blk)
            ElseIf t.Nodes.Count > 0 Then
                GetBlocks(t)
            End If
        Next

    End Sub
#End Region

#Region "Button Events"
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            Dim tr As TreeNode = Nothing
            Dim blkname As String = String.Empty
            tr = TreeViewPayItems.SelectedNode

            If tr IsNot Nothing Then
                ' Choosing a leaf moves tr up to its parent so that GetBlocks collects the leaf
                ' together with its siblings. If a category node without a Tag is selected, tr is
                ' not moved and blkname stays empty, so no block matches.
                If TypeOf tr.Tag Is String Then
                    Dim st As String = CStr(tr.Tag)
                    blkname = st.Substring(st.LastIndexOf(";"c) + 1)
                    tr = tr.Parent
                ElseIf tr.Tag IsNot Nothing Then
                    Dim sp = CType(tr.Tag, Payitem)
                    blkname = sp.Attributes.Block
                    tr = tr.Parent
                End If

                Me._blockCollection = New DataObject.Blocks
                GetBlocks(tr)

                ' If several collected blocks share the name, the last one in the collection
                ' becomes SelectedBlock.
                For Each b As DataObject.Block In Me._blockCollection
                    If blkname = b.BlockName Then
                        _selectedBlock = b
                    End If
                Next
                ' OK is returned whenever a node was selected, even if nothing matched blkname.
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MessageBox.Show("Nothing selected. Please select a block.", "No Block Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch
            MessageBox.Show("Error occured selecting the block.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Every successful browse adds another "User Defined" top-level node; the next loadTreeview
    ''' call clears these nodes along with the rest of the tree.
    ''' </summary>
    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click

        Dim ofd As New OpenFileDialog
        ofd.Filter = "dwg files (*.dwg)|*.dwg|All files (*.*)|*.*"
        ofd.FilterIndex = 0
        ofd.RestoreDirectory = True


        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim blocks As New DataObject.Blocks
            blocks.GetBlocks(ofd.FileName)
            Dim tnUserTree As New TreeNode("User Defined")
            TreeViewPayItems.Nodes.Add(tnUserTree)

            For Each p As DataObject.Block In blocks
                Dim tnPayitem As New TreeNode("BLOCK - " & p.BlockName)
                ' The Tag holds the file path and block name joined by ';', which GetBlocks and
                ' ButtonOK_Click split again at the last ';'.
                tnPayitem.Tag = ofd.FileName & ";" & p.BlockName
                tnUserTree.Nodes.Add(tnPayitem)
            Next

            tnUserTree.Expand()
        End If
    End Sub

    ''' <summary>
    ''' Storing the text and rebuilding the tree applies the filter; blank text restores the full
    ''' tree.
    ''' </summary>
    Private Sub ButtonSearch_Click(sender As Object, e As EventArgs) Handles ButtonSearch.Click

        If Not String.IsNullOrWhiteSpace(TextBoxSearch.Text) Then
            FilterString = TextBoxSearch.Text
            loadTreeview()
        Else
            FilterString = TextBoxSearch.Text
            loadTreeview()
        End If
    End Sub


    Private Sub ButtonExpand_Click(sender As Object, e As EventArgs) Handles ButtonExpand.Click
        Dim ts As TreeNode = Me.TreeViewPayItems.SelectedNode
        Dim ti As Integer = 0

        TreeViewPayItems.ExpandAll()

        ' Only a top-level selected node sets the index; in every other case the view scrolls to
        ' the first node.
        If Not ts Is Nothing And TreeViewPayItems.Nodes.Contains(ts) Then
            ti = ts.Index
        End If

        ZoomToNode(ti)

    End Sub
    Private Sub ButtonCollapse_Click(sender As Object, e As EventArgs) Handles ButtonCollapse.Click
        Dim ts As TreeNode = Me.TreeViewPayItems.SelectedNode
        Dim ti As Integer = 0


        TreeViewPayItems.CollapseAll()

        If Not ts Is Nothing And TreeViewPayItems.Nodes.Contains(ts) Then
            ti = ts.Index
        End If

        ZoomToNode(ti)

    End Sub

    ''' <summary>
    ''' Scrolls the top-level node at index into view; does nothing when the tree is empty.
    ''' </summary>
    Private Sub ZoomToNode(ByVal index As Integer)
        If TreeViewPayItems.Nodes.Count > 0 Then
            TreeViewPayItems.Nodes(index).EnsureVisible()
        End If
    End Sub

#End Region

End Class
