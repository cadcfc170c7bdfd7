' Loads a pay item database from an XML file when the control loads and shows it as a tree of
' categories and pay items. The file path comes from a per-user registry value; if that file is
' missing, the user picks one in a dialog and the choice is saved back to the registry.
' getCategories and getPayitems then fill the tree recursively from the shared PayItemDataBase
' field, and categories that end up with no child nodes are left out.
Imports System.IO
Imports PayItemDatabaseCore


Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.Win32


Public Class ucPayItems
    ''' <summary>
    ''' Replaced during Load by the result of Read, so it may be Nothing afterwards; the
    ''' tree-building loop checks for that.
    ''' </summary>
    Dim PayItemDataBase As New PayitemCategory
    Private settings As New classAppSettings

    Private Sub ucPayItems_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The control is resized only when saved settings load; otherwise it keeps its
            ' designer size.
            If settings.LoadSettings() = True Then
                Me.Width = CInt(settings.PayItemDialogWidth)
                Me.Height = CInt(settings.PayItemDialogHeight)
            End If
            ' Opened read-only; if the key is absent the path stays empty, File.Exists returns
            ' False and the dialog is shown instead.
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            Dim projpayDBpath As String = String.Empty
            If regKey IsNot Nothing Then
                projpayDBpath = CStr(regKey.GetValue("Custom"))
                regKey.Close()
            End If
            If File.Exists(projpayDBpath) Then
                PayItemDataBase = PayItemDatabaseCore.PayitemCategory.Read(projpayDBpath)
            Else
                Using openDlg As New OpenFileDialog
                openDlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                If openDlg.ShowDialog = DialogResult.OK Then  'find and read user's payitemdatabase.xml file
                    PayItemDataBase = PayItemDatabaseCore.PayitemCategory.Read(openDlg.FileName)
                    If PayItemDataBase IsNot Nothing Then
                        ' The existing key was opened read-only, so it is closed and reopened
                        ' writable before SetValue; if there was no key it is created.
                        If regKey IsNot Nothing Then
                            regKey.Close()
                            regKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            regKey = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")

                        End If
                        regKey.SetValue("Custom", openDlg.FileName)
                        regKey.Close()

                    Else
                        MessageBox.Show("No project payitem database found.  Please run Entity Manager to create and save the project payitem database", "No project payitem database found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Else
                    ' Cancelling the dialog throws; the Catch shows "Error: No payitem database
                    ' found." and the tree stays empty.
                    Throw New Exception("No payitem database found.")

                End If
                End Using
            End If

            If PayItemDataBase IsNot Nothing AndAlso PayItemDataBase.Categories IsNot Nothing Then
                For Each cat In PayItemDataBase.Categories
                    Dim node As New TreeNode(cat.Title)
                    getCategories(node, cat.Categories)
                    getPayitems(node, cat)
                    ' A top-level category is added only if its subcategories or pay items
                    ' produced nodes.
                    If node.Nodes.Count > 0 Then treeviewPayItems.Nodes.Add(node)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Builds nested category nodes depth-first and attaches each one only if it is non-empty, so a
    ''' branch whose categories hold no pay items is dropped entirely; a Nothing array ends the
    ''' recursion.
    ''' </summary>
    Private Sub getCategories(ByVal n As TreeNode, ByVal cats() As PayItemDatabaseCore.PayitemCategory)
        If cats Is Nothing Then Exit Sub
        For Each category In cats
            Dim node As New TreeNode(category.Title)
            getCategories(node, category.Categories)
            getPayitems(node, category)
            If node.Nodes.Count > 0 Then
                n.Nodes.Add(node)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds one leaf per pay item, labelled "Id - Description", and keeps the pay item object in
    ''' Tag so a selected node can return it.
    ''' </summary>
    Private Sub getPayitems(ByVal n As TreeNode, ByVal cat As PayItemDatabaseCore.PayitemCategory)
        If cat.PayItems Is Nothing Then Exit Sub
        For Each payitem In cat.PayItems
            Dim node As New TreeNode(payitem.Attributes.Id & " - " & payitem.Attributes.Description)
            node.Tag = payitem
            n.Nodes.Add(node)
        Next
    End Sub

    Private Sub buttonOk_Click(sender As Object, e As EventArgs) Handles buttonOk.Click

    End Sub

    Private Sub buttonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click

    End Sub

    Private Sub buttonBrowse_Click(sender As Object, e As EventArgs) Handles buttonBrowse.Click

    End Sub
End Class
