' Lets the user pick one pay item from a pay item database shown as a tree. On load the form
' restores its saved size, reads the database from a path stored in the current user's registry,
' or asks for an XML file and writes that path back to the registry. Categories and pay items are
' then turned into nested tree nodes, and a pay item node carries its item in Tag. OK copies that
' item into SelectedPayItem and returns DialogResult.OK, and closing the form saves its size for
' the next load.
Imports Microsoft.Win32
Imports AutodeskAplicationServices = Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.IO

Public Class formPayItemDatabase

    ''' <summary>
    ''' Replaced by the result of Read once a file is chosen, and the later Is Nothing checks cover
    ''' a Read that yields Nothing.
    ''' </summary>
    Private PayItemDataBase As New PayItemDatabaseCore.PayitemCategory
    Private settings As New MLineToolCore.classAppSettings
    ''' <summary>
    ''' Assigned only by the OK handler, so it stays Nothing when the dialog is cancelled or closed.
    ''' </summary>
    Private _selectedPayItem As PayItemDatabaseCore.Payitem

    Public Property SelectedPayItem As PayItemDatabaseCore.Payitem
        Get
            Return _selectedPayItem
        End Get
        Set(ByVal value As PayItemDatabaseCore.Payitem)
            _selectedPayItem = value
        End Set
    End Property

    Private Sub PayItemDatabaseWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The stored size is applied only when LoadSettings reports success, so otherwise the
            ' designer size is kept.
            If settings.LoadSettings() Then
                Me.Width = CInt(settings.PayItemDialogWidth)
                Me.Height = CInt(settings.PayItemDialogHeight)
            End If

            'if the database file is not found, allow the user to locate it
            Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            ' Filled only when the registry key exists, so without the key the file dialog branch
            ' runs.
            Dim dbFilePath As String = String.Empty
            If Not (key Is Nothing) Then
                dbFilePath = key.GetValue("Custom")
                key.Close()
            End If

            If File.Exists(dbFilePath) Then
                PayItemDataBase = PayItemDatabaseCore.PayitemCategory.Read(dbFilePath)
            Else
                Using openFileDialog As New OpenFileDialog()
                openFileDialog.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                If openFileDialog.ShowDialog() = DialogResult.OK Then
                    PayItemDataBase = PayItemDatabaseCore.PayitemCategory.Read(openFileDialog.FileName())
                    If Not (PayItemDataBase Is Nothing) Then
                        ' The key was opened read-only above, so it is reopened with write access,
                        ' or created if it never existed, before the chosen path is stored.
                        If Not (key Is Nothing) Then
                            key.Close()
                            key = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)  'open it on write access
                        Else
                            key = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If
                        key.SetValue("Custom", openFileDialog.FileName())
                        key.Close()
                    Else
                        MessageBox.Show("No project payitem database found.  " &
                                               "Please run Entity Manager to create and save the project payitem database",
                                               "No project payitem database found",
                                               MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Else
                    ' Cancelling the file dialog ends loading here, and the Catch below shows the
                    ' message and leaves the tree empty.
                    Throw New System.Exception("No payitem database found.")
                End If
                End Using
            End If

            ' Each top-level category becomes a root node and is added only if it ends up with
            ' children. For example, a category whose only subcategory has no pay items and no
            ' subcategories gets no root node.
            If Not (PayItemDataBase Is Nothing) AndAlso PayItemDataBase.Categories IsNot Nothing Then
                'load the data into a treeview structure
                For Each cat As PayItemDatabaseCore.PayitemCategory In PayItemDataBase.Categories
                    Dim root As New TreeNode(cat.Title)
                    getCategories(root, cat.Categories)
                    getPayitems(root, cat)
                    If root.Nodes.Count > 0 Then TreeViewPayItems.Nodes.Add(root)
                Next
            End If

        Catch ex As System.Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The size is saved on every close, including Cancel and the window close button.
    ''' </summary>
    Private Sub PayItemDatabaseWindow_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles MyBase.FormClosing
        settings.PayItemDialogWidth = Me.Width
        settings.PayItemDialogHeight = Me.Height
        settings.SaveSettings()

    End Sub


    ''' <summary>
    ''' Builds children depth first, so a child is added only after its own subtree is known to be
    ''' non-empty, which prunes empty branches from the bottom up.
    ''' </summary>
    Private Sub getCategories(n As TreeNode, cats() As PayItemDatabaseCore.PayitemCategory)
        If Not (cats Is Nothing) Then
            For Each cat As PayItemDatabaseCore.PayitemCategory In cats
                Dim child As New TreeNode(cat.Title)
                getCategories(child, cat.Categories)
                getPayitems(child, cat)
                If child.Nodes.Count > 0 Then n.Nodes.Add(child)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Pay item nodes are the only nodes given a Tag, and ButtonOK_Click relies on this to tell
    ''' items from categories.
    ''' </summary>
    Private Sub getPayitems(n As TreeNode, cat As PayItemDatabaseCore.PayitemCategory)
        If Not (cat.PayItems Is Nothing) Then
            For Each pi As PayItemDatabaseCore.Payitem In cat.PayItems
                ' Node text has the form "Id - Description", and this line needs Attributes to be
                ' set on every pay item.
                Dim child As New TreeNode(pi.Attributes.Id & " - " & pi.Attributes.Description)
                child.Tag = pi
                n.Nodes.Add(child)
            Next
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            Dim node As TreeNode = Nothing
            Dim bResult As String = String.Empty
            node = TreeViewPayItems.SelectedNode
            ' A category node keeps the dialog open, so OK is returned only with a pay item.
            If Not (node Is Nothing) Then
                If Not (node.Tag Is Nothing) Then
                    SelectedPayItem = node.Tag
                    node = node.Parent
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                Else
                    MessageBox.Show("Please select a payitem.", "No Payitem Selected",
                                   MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                MessageBox.Show("Nothing selected. Please select a payitem.", "No Payitem Selected",
                               MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch
            MessageBox.Show("Error occured selecting the payitem.", "Error",
                              MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
End Class
