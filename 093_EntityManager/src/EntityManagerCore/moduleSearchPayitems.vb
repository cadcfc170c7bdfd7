Option Explicit On

Imports Autodesk.AutoCAD.Runtime

Namespace EntityManagerCore
Module moduleSearchPayitems
    ''' <summary>
    ''' creates a Favorite object with the path and then calls the LocatePayItem procedure to find and select
    ''' the Payitem in the treeview and listview
    ''' </summary>
    ''' <param name="PayitemPath"></param>
    ''' <param name="Display"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LocatePayitem(ByVal PayitemPath As String, Optional Display As Boolean = True) As Object
        ' A String argument lands here; the Favorite overload does the search.
        Dim fav As Favorite = New Favorite(PayitemPath)

        LocatePayitem = LocatePayitem(fav, Display)
    End Function

    ''' <summary>
    ''' given a path : find the path and select and/or focus to it
    ''' </summary>
    ''' <param name="PathData">Path to find</param>
    ''' <param name="Display">select and focus on the object</param>
    ''' <returns></returns>
    ''' <remarks>given a path: find the path and select and/or focus to it
    ''' </remarks>
    Public Function LocatePayitem(ByVal PathData As Favorite, Optional Display As Boolean = True) As Object
        ' Returns a child TreeNode, a ListViewItem or the module TreeNode, depending on how far
        ' the path resolves. Returns Nothing when the path is empty, when no item matches, or
        ' after an exception has been logged.
        Dim NodeName As String
        Dim ListViewName As String
        Dim node As System.Windows.Forms.TreeNode
        Dim listviewitem As System.Windows.Forms.ListViewItem
        Dim slashpos As Integer
        Dim snode As System.Windows.Forms.TreeNode
        Dim Found As Boolean
        Dim slistviewitem As System.Windows.Forms.ListViewItem = Nothing
        Dim path As String

        ' if filtered, move to the root of the tree
        If Not lvPayitems.Visible Then
            ' The full list is shown even when Display is False, so a silent lookup still drops
            ' any active filter.
            lvPayitems.Visible = True
            lvFilteredPayitems.Visible = False
        End If
        If Display Then
            ' Clearing first keeps earlier selections from piling up with the one made below.
            lvPayitems.SelectedItems.Clear()
        End If

        ' Matching ignores case. The path is lowercased here, and every node and item text is
        ' trimmed and lowercased before comparing.
        path = Trim(PathData.Path).ToLower

        If path = "" Then
            Return Nothing
        End If

        Try
            ' Split at the last backslash. For example, "roads\paving\item a" gives the node path
            ' "roads\paving" and the item name "item a". A path with no backslash is a node path
            ' only.
            slashpos = InStrRev(path, "\")
            NodeName = Trim(path).ToLower
            ListViewName = ""

            If slashpos > 0 Then
                NodeName = Trim(Mid(path, 1, (slashpos - 1))).ToLower
                ListViewName = Trim(Mid(path, (slashpos + 1))).ToLower
            End If
            ' find & expand to the first element, find the node (module) to use
            node = FindTreeViewNode(NodeName)

            If node IsNot Nothing Then

                If ListViewName <> "" Then

                    ' A child node whose name matches the last segment wins over list items of the
                    ' same name.
                    For Each snode In node.Nodes
                        If Trim(snode.Text).ToLower = ListViewName Then
                            If Display Then
                                tvPayitems.Focus()
                                tvPayitems.SelectedNode = snode
                                tvPayitems.SelectedNode.EnsureVisible()
                            End If
                            Return snode
                        End If
                    Next
                End If
                ' select the node, this will then fill the listview
                If Display Then
                    tvPayitems.SelectedNode = node
                    tvPayitems.SelectedNode.EnsureVisible()
                End If
                If ListViewName <> "" Then
                    ' Without item data on the node, a named item cannot be found, so Nothing is
                    ' returned even though the node exists.
                    If node.Tag Is Nothing Then Return Nothing

                    Found = False
                    slistviewitem = Nothing
                    ' The node's Tag holds its ListViewItems. The first item with the right name
                    ' is kept as a fallback. An item whose description, layer and block (subitems
                    ' 1 to 3) also match replaces it. Those three compare with case and
                    ' surrounding spaces significant.
                    For Each listviewitem In node.Tag
                        If Trim(listviewitem.Text).ToLower = ListViewName Then
                            If Not Found Then slistviewitem = listviewitem

                            Found = True
                            ' found exact path
                            If listviewitem.SubItems(1).Text = PathData.Description And
                                listviewitem.SubItems(2).Text = PathData.Layer And
                                listviewitem.SubItems(3).Text = PathData.Block Then
                                slistviewitem = listviewitem

                                Exit For

                            End If
                        End If
                    Next
                    If Found Then
                        If Display Then
                            lvPayitems.Focus()
                            slistviewitem.Selected = True
                            slistviewitem.EnsureVisible()
                            lvPayitems.FocusedItem = slistviewitem
                        End If
                        Return slistviewitem
                    End If
                End If
                If ListViewName = "" Then
                    Return node
                End If
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " Reason: " + ex.Message)
        End Try

        Return Nothing

    End Function

    Public Function FindTreeViewNode(ByVal path) As System.Windows.Forms.TreeNode
        Dim p As String
        Dim v As String
        Dim slashpos As Integer
        Dim node As System.Windows.Forms.TreeNode

        FindTreeViewNode = Nothing

        p = path.tolower
        v = p
        ' If the first segment matches no root node, Nothing is returned.
        node = Nothing

        slashpos = InStr(p, "\")

        If slashpos > 0 Then
            v = Mid(p, 1, slashpos - 1)
            p = Mid(p, (slashpos + 1))
        Else
            p = ""
        End If
        Dim n As System.Windows.Forms.TreeNode
        For Each n In tvPayitems.Nodes
            If Trim(n.Text).ToLower = v Then
                node = FindTreeViewNodeRecusive(p, n)
                Exit For
            End If
        Next

        Return node

    End Function
    ''' <summary>
    ''' find a treviewnode based on the pathname and start treenode
    ''' </summary>
    ''' <param name="Pathname"></param>
    ''' <param name="Node"></param>
    ''' <returns>the found nodes or nothing</returns>
    ''' <remarks></remarks>
    Public Function FindTreeViewNodeRecusive(ByVal Pathname As String, ByVal Node As System.Windows.Forms.TreeNode) As System.Windows.Forms.TreeNode
        Dim n As System.Windows.Forms.TreeNode
        Dim v As String
        Dim slashpos As Integer

        ' An empty remainder means the whole path has matched.
        If Pathname = "" Then Return Node

        v = Pathname
        slashpos = InStr(Pathname, "\")

        If slashpos > 0 Then
            v = Mid(Pathname, 1, slashpos - 1)
            Pathname = Mid(Pathname, (slashpos + 1))
        Else
            Pathname = ""
        End If

        For Each n In Node.Nodes
            ' Path segments are not trimmed here while node texts are, so a space beside a
            ' backslash prevents a match.
            If Trim(n.Text).ToLower = v Then
                Return FindTreeViewNodeRecusive(Pathname, n)
            End If

        Next n

        ' No child matched this segment, so Nothing is returned. For example, "a\b\zz" finds no
        ' node.
        Return Nothing

    End Function

End Module
End Namespace
