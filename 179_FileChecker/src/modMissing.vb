Module modMissing
    Friend Sub LocateMissing()
        ' first go through the template and look for files that are not in the project
        fmain.ListViewMissing.Items.Clear()
        ' The template root node itself is never checked; only what lies below it.
        For Each oNode As TreeNode In fmain.TreeViewFolderTemplate.Nodes(0).Nodes
            If StopProcessing Then Exit Sub
            If isMissing(oNode.FullPath) Then
                fmain.ListViewMissing.Items.Add(MakeRelative(oNode.FullPath, "root"))
                ExpandNodes(oNode) ' bring node into view if it is not
                oNode.ForeColor = Color.Red
            End If
            ' Children are checked even when this node is missing, so every missing descendant
            ' gets its own entry.
            RecurseControl(oNode)
        Next
    End Sub

    Private Sub RecurseControl(ByVal xNode As TreeNode)
        ' check the child nodes of the template tree recursively
        For Each oNode As TreeNode In xNode.Nodes
            If StopProcessing Then Exit Sub
            If isMissing(oNode.FullPath) Then
                fmain.ListViewMissing.Items.Add(MakeRelative(oNode.FullPath, "root"))
                ExpandNodes(oNode) ' bring node into view if it is not
                oNode.ForeColor = Color.Red
            End If
            RecurseControl(oNode)
        Next
    End Sub

    ''' <summary>
    ''' Each call searches the whole project tree.
    ''' </summary>
    Private Function isMissing(ByVal FullPath As String) As Boolean
        ' return True if FullPath is not in the project tree
        Dim sBasePath As String = MakeRelative(FullPath, "root") ' this is relative to the root node
        With fmain.TreeViewProject.Nodes(0)
            For Each oNode As TreeNode In .Nodes
                ' Exit Function returns False, so a stop part way through counts the entry as
                ' present.
                If StopProcessing Then Exit Function
                If sBasePath = MakeRelative(oNode.FullPath, "") Then Return False
                ' RecurseProject returns False when it finds the path somewhere below this node,
                ' so False here means the entry is present.
                If Not RecurseProject(oNode, FullPath) Then Return False
            Next
        End With
        Return True
    End Function

    Private Function RecurseProject(ByVal tNode As TreeNode, ByVal FullPath As String) As Boolean
        Dim sBasePath As String = MakeRelative(FullPath, "root")
        With tNode
            For Each oNode As TreeNode In .Nodes
                If StopProcessing Then Exit Function
                If sBasePath = MakeRelative(oNode.FullPath, "") Then Return False
                If Not RecurseProject(oNode, FullPath) Then Return False
            Next
        End With
        Return True
    End Function
End Module
