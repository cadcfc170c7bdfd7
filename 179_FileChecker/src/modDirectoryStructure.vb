Imports System.IO

''' <summary>
''' Fills the two trees of the Directory Structure page: the standard folder template and the
''' project's own folders.
''' </summary>
Module modDirectoryStructure

    ''' <summary>
    ''' Builds the template tree from alStandardFolders under a "root" node. The list is depth
    ''' first: a folder of level n goes under the last folder of level n - 1.
    ''' </summary>
    Friend Sub LoadDirectoryControl()
        With fmain.TreeViewFolderTemplate
            .BeginUpdate()
            .Nodes.Clear()
            Dim root As TreeNode = .Nodes.Add(_ROOT_, _ROOT_)
            Dim parents As New List(Of TreeNode)
            parents.Add(root)
            For Each sf As StandardFolder In alStandardFolders
                ' A level deeper than the one before it by more than one step goes under the
                ' deepest folder so far.
                Dim lvl As Integer = Math.Min(Math.Max(sf.Level, 0), parents.Count - 1)
                Dim tn As TreeNode = parents(lvl).Nodes.Add(sf.Name, sf.Name)
                parents.RemoveRange(lvl + 1, parents.Count - lvl - 1)
                parents.Add(tn)
            Next
            root.Expand()
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Builds the project tree from ProjectPath: the root node holds the full path (so each
    ''' node's FullPath is its folder), every folder starts Green and is tested by InValidName,
    ''' and each node's Tag holds its file count (the root: its own files; a folder: the files
    ''' in it and below it). TotalProjectFiles gets the count of all files. Returns False when
    ''' the folder can't be read.
    ''' </summary>
    Friend Function LoadDirectoryProject() As Boolean
        Try
            fmain.ListViewInvalidFolderNames.Items.Clear()
            fmain.ListViewExtraneous.Items.Clear()
            fmain.ListViewMissing.Items.Clear()
            Dim di As New DirectoryInfo(StripSlash(ProjectPath))
            If Not di.Exists Then Return False
            TotalProjectFiles = 0
            With fmain.TreeViewProject
                .BeginUpdate()
                .Nodes.Clear()
                .PathSeparator = "\"
                Dim root As TreeNode = .Nodes.Add(StripSlash(ProjectPath), StripSlash(ProjectPath))
                root.ForeColor = Color.Green
                Dim rootFiles As Integer = di.GetFiles.Length
                TotalProjectFiles = rootFiles
                For Each sd As DirectoryInfo In di.GetDirectories
                    If StopProcessing Then Exit For
                    TotalProjectFiles += AddProjectFolder(root, sd)
                Next
                root.Tag = rootFiles
                root.Expand()
                .EndUpdate()
            End With
            Return True
        Catch ex As Exception
            fmain.TreeViewProject.EndUpdate()
            Return False
        End Try
    End Function

    Private Function AddProjectFolder(ByVal parent As TreeNode, ByVal di As DirectoryInfo) As Integer
        Dim tn As TreeNode = parent.Nodes.Add(di.Name, di.Name)
        tn.ForeColor = Color.Green
        Dim count As Integer = di.GetFiles.Length
        For Each sd As DirectoryInfo In di.GetDirectories
            If StopProcessing Then Exit For
            count += AddProjectFolder(tn, sd)
        Next
        tn.Tag = count
        InValidName(tn, , True)
        Return count
    End Function

End Module
