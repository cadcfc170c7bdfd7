''' <summary>
''' The Non-Standard Folder Names page: project folders that the standard template doesn't hold.
''' </summary>
Module ModExtraneous

    ''' <summary>
    ''' Lists every project folder whose path, relative to the project, is not a template path
    ''' relative to the template's root, and colours its node. Names compare without case.
    ''' </summary>
    Friend Sub LocateExtraneous()
        fmain.ListViewExtraneous.Items.Clear()
        Dim standard As New List(Of String)
        If fmain.TreeViewFolderTemplate.Nodes.Count > 0 Then
            CollectTemplatePaths(fmain.TreeViewFolderTemplate.Nodes(0), standard)
        End If
        If fmain.TreeViewProject.Nodes.Count = 0 Then Exit Sub
        For Each oNode As TreeNode In fmain.TreeViewProject.Nodes(0).Nodes
            If StopProcessing Then Exit Sub
            CheckProjectFolder(oNode, standard)
        Next
    End Sub

    Private Sub CollectTemplatePaths(ByVal xNode As TreeNode, ByVal paths As List(Of String))
        For Each oNode As TreeNode In xNode.Nodes
            paths.Add(MakeRelative(oNode.FullPath, _ROOT_).ToLower)
            CollectTemplatePaths(oNode, paths)
        Next
    End Sub

    Private Sub CheckProjectFolder(ByVal oNode As TreeNode, ByVal standard As List(Of String))
        Dim rel As String = MakeRelative(oNode.FullPath, "")
        If Not standard.Contains(rel.ToLower) Then
            fmain.ListViewExtraneous.Items.Add(rel)
            ExpandNodes(oNode)
            oNode.ForeColor = Color.Blue
        End If
        For Each child As TreeNode In oNode.Nodes
            If StopProcessing Then Exit Sub
            CheckProjectFolder(child, standard)
        Next
    End Sub

End Module
