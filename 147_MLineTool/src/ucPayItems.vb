' User control that loads the pay item database and shows its categories and pay items in
' treeviewPayItems. Load uses the same steps as the pay item dialog: it restores the size from app
' settings and resolves the database path from the registry or a browse dialog. A browsed path is
' written back to the registry. The tree is then filled recursively by getCategories and
' getPayitems.
Imports PayItemDataBase
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class ucPayItems
    Dim PayItemDataBase As New PayitemCategory
    Dim settings As New classAppSettings

    Private Sub ucPayItems_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Uses the dialog's width and height settings but never saves them.
            If settings.LoadSettings Then
                Me.Width = settings.PayItemDialogWidth
                Me.Height = settings.PayItemDialogHeight
            End If

            ' This is the same "Custom" value the dialog reads, so a path chosen in either place
            ' is reused by the other.
            Dim sKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            Dim filename = String.Empty
            If sKey IsNot Nothing Then filename = sKey.GetValue("Custom")
            If sKey IsNot Nothing Then sKey.Close()
            ' An empty or missing path makes this false and opens the browse dialog.
            If IO.File.Exists(filename) Then
                PayItemDataBase = PayitemCategory.Read(filename)
            Else
                ' Try to load current payitem.xml file
                Using fd As New OpenFileDialog
                fd.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
                    PayItemDataBase = PayitemCategory.Read(fd.FileName)
                    If PayItemDataBase IsNot Nothing Then
                        ' The key was closed above, so a writable handle is opened, or the key
                        ' created, before the path is stored.
                        If sKey IsNot Nothing Then
                            sKey.Close()
                            sKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            sKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If
                        sKey.SetValue("Custom", fd.FileName)
                        sKey.Close()
                    Else
                        MessageBox.Show("No project payitem database found.  Please run Entity Manager to create and save the project payitem database", "No project payitem database found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Else
                    ' Caught below and shown as a message box, which leaves the tree empty.
                    Throw New Exception("No payitem database found.")
                End If
                End Using
            End If

            If PayItemDataBase IsNot Nothing AndAlso PayItemDataBase.Categories IsNot Nothing Then
                ' Get list of payitem categories
                For Each cat In PayItemDataBase.Categories
                    Dim n As New TreeNode(cat.Title)
                    getCategories(n, cat.Categories)
                    getPayitems(n, cat)
                    ' Categories with no pay items beneath them are not added.
                    If n.Nodes.Count > 0 Then
                        treeviewPayItems.Nodes.Add(n)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each subcategory node gets its nested categories first and then its own pay items. A node is
    ''' attached only if it ended up with children.
    ''' </summary>
    Private Sub getCategories(ByVal n As TreeNode, ByVal cats() As PayitemCategory)
        If cats IsNot Nothing Then
            For Each c In cats
                Dim t As New TreeNode(c.Title)
                getCategories(t, c.Categories)
                getPayitems(t, c)
                If t.Nodes.Count > 0 Then n.Nodes.Add(t)
            Next
        End If
    End Sub

    Private Sub getPayitems(ByVal n As TreeNode, ByVal cat As PayitemCategory)
        If cat.PayItems IsNot Nothing Then
            For Each pi In cat.PayItems
                Dim t As New TreeNode(pi.Attributes.Id & " - " & pi.Attributes.Description)
                ' The Tag carries the Payitem so a pay item node can be told apart from a category
                ' node, which has no Tag.
                t.Tag = pi
                n.Nodes.Add(t)
            Next
        End If
    End Sub

    Private Sub buttonOk_Click(sender As System.Object, e As System.EventArgs) Handles buttonOk.Click

    End Sub

    Private Sub buttonCancel_Click(sender As System.Object, e As System.EventArgs) Handles buttonCancel.Click

    End Sub

    Private Sub buttonBrowse_Click(sender As System.Object, e As System.EventArgs) Handles buttonBrowse.Click

    End Sub
End Class
