Imports System.Reflection
Imports System.Text.RegularExpressions
Imports AcApDocMan = Autodesk.AutoCAD.ApplicationServices.DocumentCollection
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Autodesk.AutoCAD.DatabaseServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.ObjectModel

Namespace EntityManager
Module moduleSearchPayitems

    ''' <summary>
    ''' Path-only form of the lookup below.
    ''' </summary>
    Public Function LocatePayitem(ByVal PayitemPath As String, Optional ByVal Display As Boolean = True)
        Return LocatePayitem(New Favorite(PayitemPath), Display)
    End Function

    ''' <summary>
    ''' Returns the matching tree node or list item, or Nothing. The last backslash splits the
    ''' lowered path: "Roads\Signs\Stop" looks for "stop" under the tree path "roads\signs". A path
    ''' with no backslash is taken as a tree node.
    ''' </summary>
    Public Function LocatePayitem(ByVal PathData As Favorite, Optional ByVal Display As Boolean = True)
        ' The search runs on the unfiltered list, so it is shown in place of the filtered one.
        If lvPayitems.Visible = False Then
            lvPayitems.Visible = True
            lvFilteredPayitems.Visible = False
        End If
        If Display Then lvPayitems.SelectedItems.Clear()

        Dim mypath As String = Trim(PathData.Path).ToLower
        If mypath = "" Then Return Nothing
        'Now try to locate the treeview node:
        Try
            Dim loc As Integer = InStrRev(mypath, "\")
            Dim lookfor As String = Trim(mypath).ToLower   'The tree path
            Dim subkey As String = ""   'The listview path
            If loc > 0 Then
                lookfor = Trim(Mid$(mypath, 1, loc - 1)).ToLower
                subkey = Trim(Mid$(mypath, loc + 1)).ToLower
            End If

            ' FindTreeViewNode returns Nothing when part of the path is unknown, so the last
            ' segment is only looked for under the full tree path.
            Dim node As System.Windows.Forms.TreeNode = FindTreeViewNode(lookfor)
            If node IsNot Nothing Then
                If subkey <> "" Then
                    'Treeview node was located, dig a little deeper:
                    For Each tn As TreeNode In node.Nodes
                        If Trim(tn.Text).ToLower = subkey Then
                            If Display Then
                                tvPayitems.Focus()
                                tvPayitems.SelectedNode = tn
                                tvPayitems.SelectedNode.EnsureVisible()
                            End If
                            Return tn
                        End If
                    Next
                End If
                'The script may be looking for a node, not a listview item
                If Display Then
                    tvPayitems.SelectedNode = node
                    tvPayitems.SelectedNode.EnsureVisible()
                End If
                If subkey <> "" Then
                    If node.Tag Is Nothing Then Return Nothing
                    Dim found As Boolean = False
                    Dim item As ListViewItem = Nothing
                    ' The node's Tag holds its list items. The first item with the right text is
                    ' kept, unless a later one also matches description, layer and block in
                    ' columns 1 to 3.
                    For Each lvi As ListViewItem In node.Tag
                        If Trim(lvi.Text).ToLower = subkey Then
                            'See if the other columns also match
                            If Not found Then
                                item = lvi
                                found = True
                            End If

                            'More filters are used
                            If lvi.SubItems(1).Text = PathData.Description And
                               lvi.SubItems(2).Text = PathData.Layer And
                               lvi.SubItems(3).Text = PathData.Block Then
                                item = lvi
                                Exit For
                            End If
                        End If
                    Next
                    ' When the last segment matches nothing, Nothing is returned even though the
                    ' parent node has been selected.
                    If found Then
                        If Display Then
                            lvPayitems.Focus()
                            item.Selected = True
                            item.EnsureVisible()
                            lvPayitems.FocusedItem = item
                        End If
                        Return item
                    End If
                End If
                If subkey = "" Then Return node

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & MethodBase.GetCurrentMethod.Name & " " & "Reason: " + ex.Message)
        End Try
        Return Nothing
    End Function


    '== Source: http://www.codeproject.com/Articles/5261/TreeView-Node-Retrieval === ==
    ''' <summary>
    ''' Finds the specified tree view node collection and returns the
    ''' tree node.  Allows for a path style naming system for deep tree nodes.
    ''' </summary>
    ''' <param name="path">The backslash separated node path.</param>
    ''' <returns>The deepest tree node that matches the path.</returns>
    Public Function FindTreeViewNode(ByVal path) As System.Windows.Forms.TreeNode
        ' The path is lowered here, but its segments are not trimmed, so spaces around a backslash
        ' prevent a match. If no root node matches the first segment, Nothing is returned.
        ' An empty tree also returns Nothing.
        Dim mypath As String = path.tolower
        Dim paths As String = mypath
        Dim lookfor As String = mypath
        Dim node As TreeNode = Nothing
        Dim loc As Integer = InStr(mypath, "\")
        If loc > 0 Then
            lookfor = Mid$(mypath, 1, loc - 1)
            paths = Mid$(mypath, loc + 1)
        Else
            paths = ""
        End If
        For Each tn As TreeNode In tvPayitems.Nodes
            If Trim(tn.Text).ToLower = lookfor Then
                node = FindTreeViewNodeRecusive(paths, tn)
                Exit For
            End If
        Next
        Return node
    End Function

    '== Source: http://www.codeproject.com/Articles/5261/TreeView-Node-Retrieval === ==
    ''' <summary>
    ''' Finds the specified tree view node collection and returns the 
    ''' tree node. Allows for a path style naming system for deep tree nodes.
    ''' </summary>
    ''' <param name="Pathname">The remaining backslash separated node path.</param>
    ''' <param name="Node">The tree node to start at.</param>
    ''' <returns>The deepest tree node that matches the path.</returns>
    Public Function FindTreeViewNodeRecusive(ByVal Pathname As String, ByVal Node As System.Windows.Forms.TreeNode) As System.Windows.Forms.TreeNode
        ' Consumes one segment per level. When a segment matches no child, Nothing is returned,
        ' so a partial match is not taken as success. Pathname must already be lower case;
        ' among children with the same text the first one wins.
        If Pathname = "" Then Return Node
        Dim sPath As String = Pathname
        Dim FindNode As String = Pathname
        Dim loc As Integer = InStr(Pathname, "\")
        If loc > 0 Then
            FindNode = Mid$(Pathname, 1, loc - 1)
            sPath = Mid$(Pathname, loc + 1)
        Else
            sPath = ""
        End If
        For Each tn As TreeNode In Node.Nodes
            If Trim(tn.Text).ToLower = FindNode Then
                Return FindTreeViewNodeRecusive(sPath, tn)
            End If
        Next
        Return Nothing
    End Function
End Module
End Namespace
