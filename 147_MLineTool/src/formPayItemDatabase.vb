' Dialog that loads a pay item database file, shows its categories as a tree, and returns the pay
' item the user picks. Load restores the saved size and takes the database path from a
' current-user registry value. If that file is missing, Load lets the user browse and stores the
' chosen path. The tree is then built recursively through getCategories and getPayitems. OK sets
' SelectedPayItem and DialogResult only when a pay item node is selected, and every close saves
' the window size.
Imports PayItemDataBase
Imports Microsoft.Win32
Imports System.Windows.Forms

Public Class formPayItemDatabase
    ''' <summary>
    ''' Replaced by the loaded database in Load. It can become Nothing if Read returns Nothing,
    ''' which the check before tree building guards.
    ''' </summary>
    Dim PayItemDataBase As New PayitemCategory
    Dim settings As New classAppSettings

    ''' <summary>
    ''' Set only by ButtonOK_Click from a pay item node's Tag, so it stays Nothing after cancel.
    ''' </summary>
    Private _selectedPayItem As Payitem
    Public Property SelectedPayItem() As Payitem
        Get
            Return _selectedPayItem
        End Get
        Set(ByVal value As Payitem)
            _selectedPayItem = value
        End Set
    End Property

    Private Sub PayItemDatabaseWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The size is restored only when the settings load succeeds. FormClosing saves it
            ' back.
            If settings.LoadSettings Then
                Me.Width = settings.PayItemDialogWidth
                Me.Height = settings.PayItemDialogHeight
            End If

            ' The key is opened read-only and closed right after the value is read. It is reopened
            ' for writing below only to store a newly chosen path.
            Dim sKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            Dim filename = String.Empty
            If sKey IsNot Nothing Then filename = sKey.GetValue("Custom")
            If sKey IsNot Nothing Then sKey.Close()
            ' File.Exists is false for an empty or stale path, so both cases fall through to the
            ' browse dialog.
            If IO.File.Exists(filename) Then
                PayItemDataBase = PayitemCategory.Read(filename)
            Else
                ' Try to load current payitem.xml file
                Using fd As New OpenFileDialog
                fd.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                If fd.ShowDialog = Windows.Forms.DialogResult.OK Then
                    PayItemDataBase = PayitemCategory.Read(fd.FileName)
                    If PayItemDataBase IsNot Nothing Then
                        ' sKey was closed above, so it must be reopened writable, or created if
                        ' absent, before SetValue.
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
                    ' Caught below and shown as "Error: No payitem database found.", which leaves
                    ' the tree empty.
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
                    ' Top-level categories with no pay items anywhere beneath them are left out of
                    ' the tree.
                    If n.Nodes.Count > 0 Then
                        TreeViewPayItems.Nodes.Add(n)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close, whether by OK, Cancel or the title bar.
    ''' </summary>
    Private Sub PayItemDatabaseWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        settings.PayItemDialogWidth = Me.Width
        settings.PayItemDialogHeight = Me.Height
        settings.SaveSettings()
    End Sub

    ''' <summary>
    ''' Each subcategory node gets its nested categories first and its own pay items after. Branches
    ''' that end up empty are dropped.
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
                ' ButtonOK uses a non-Nothing Tag to tell pay item nodes from category nodes.
                t.Tag = pi
                n.Nodes.Add(t)
            Next
        End If
    End Sub

    Private Overloads Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Overloads Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            Dim o As TreeNode = Nothing
            Dim PayItemDatabase As String = String.Empty

            Dim n As TreeNode = TreeViewPayItems.SelectedNode
            If n IsNot Nothing Then
                If n.Tag IsNot Nothing Then
                    ' Selected node is a payitem
                    SelectedPayItem = n.Tag
                    n = n.Parent
                    DialogResult = DialogResult.OK
                    Me.Close()
                Else
                    ' A category node keeps the dialog open, so OK is returned only with a pay item.
                    MessageBox.Show("Please select a payitem.", "No Payitem Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show("Nothing selected. Please select a payitem.", "No Payitem Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            ' Any failure while taking the selection shows a generic error and leaves the dialog
            ' open.
            MessageBox.Show("Error occured selecting the payitem.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
