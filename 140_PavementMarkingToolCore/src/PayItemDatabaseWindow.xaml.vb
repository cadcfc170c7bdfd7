' Shows a dialog that loads a pay item database and lets the user pick one pavement-marking pay
' item from a tree. On initialization the database is read from a path kept in the current user's
' registry, or from an XML file the user picks, which is then remembered there. If that fails,
' DontShow is set so the caller can skip the window. loadTreeview rebuilds the tree through
' getCategories and getPayitems, which apply the stripe/skip test and the search text held in
' FilterString. OK copies the selected node into SelectedPayItem and SelectedPayItem2, and window
' size is restored from and saved to settings.
Imports System.IO
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports PayItemDataBase
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Microsoft.Win32

Public Class PayItemDatabaseWindow
    ''' <summary>
    ''' Replaced by the result of Read during initialization, which may be Nothing; loadTreeview
    ''' checks for that before walking it.
    ''' </summary>
    Private PayItemDataBase As New Global.PayItemDataBase.PayitemCategory

    ''' <summary>
    ''' Declared without a type, so it is an Object; whitespace or empty means no filter, set by the
    ''' search button and read by getPayitems.
    ''' </summary>
    Private FilterString = String.Empty
    ''' <summary>
    ''' True when initialization failed, so the caller can skip showing the window.
    ''' </summary>
    Private _dontShow As Boolean
    Public ReadOnly Property DontShow As Boolean
        Get
            Return _dontShow
        End Get
    End Property

    ''' <summary>
    ''' Set by OK to the node header, in the form "Id - Description - Layer" for pay item nodes.
    ''' </summary>
    Private _selectedPayItem As String
    Public Property SelectedPayItem As String
        Get
            Return _selectedPayItem
        End Get
        Set(value As String)
            _selectedPayItem = value
        End Set
    End Property

    ''' <summary>
    ''' Set by OK from the node's Tag; Nothing when a category node was selected, since only pay
    ''' item nodes carry a Tag.
    ''' </summary>
    Private _selectedPayItem2 As Global.PayItemDataBase.Payitem
    Public Property SelectedPayItem2 As Global.PayItemDataBase.Payitem
        Get
            Return _selectedPayItem2
        End Get
        Set(value As Global.PayItemDataBase.Payitem)
            _selectedPayItem2 = value
        End Set
    End Property

    Private Sub PayItemDatabaseWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Runs on every close, Cancel included, so the last size is always persisted.
    ''' </summary>
    Private Sub PayItemDatabaseWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        settings.PayItemDialogWidth = Me.Width
        settings.PayItemDialogHeight = Me.Height
        settings.SaveSettings()
    End Sub

    Private Sub PayItemDatabaseWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Dim pathReg As RegistryKey = Nothing
        Try
            ' Opened read-only at first; a writable handle is only needed when a newly chosen path
            ' must be stored.
            pathReg = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)
            Dim DatabaseFilePath As String = String.Empty

            If Not settings Is Nothing Then
                Me.Width = settings.PayItemDialogWidth
                Me.Height = settings.PayItemDialogHeight
            End If

            If Not pathReg Is Nothing Then
                DatabaseFilePath = CStr(pathReg.GetValue("Custom"))
            End If

            ' File.Exists is False for an empty path, so a missing registry value falls through to
            ' the file dialog.
            If File.Exists(DatabaseFilePath) Then
                PayItemDataBase = Global.PayItemDataBase.PayitemCategory.Read(DatabaseFilePath)
            Else
                Using dlg = New System.Windows.Forms.OpenFileDialog()
                dlg.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"

                If dlg.ShowDialog() = Forms.DialogResult.OK Then
                    PayItemDataBase = Global.PayItemDataBase.PayitemCategory.Read(dlg.FileName)

                    ' If Read returns Nothing the path is not stored, and the window still opens
                    ' with an empty tree because _dontShow ends up False.
                    If Not PayItemDataBase Is Nothing Then
                        If Not pathReg Is Nothing Then
                            ' The read-only handle cannot take SetValue, so it is closed and
                            ' reopened writable.
                            pathReg.Close()
                            pathReg = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            ' The key did not exist yet, so it is created, which also yields a
                            ' writable handle.
                            pathReg = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If

                        pathReg.SetValue("Custom", dlg.FileName)
                    Else
                        Forms.MessageBox.Show("No payitem database found.  Please run Entity Manager to create the database", "No payitem database found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Else
                    ' Cancelling the file dialog is routed to the Catch below, which reports it
                    ' and sets _dontShow.
                    Throw New Exception("No payitem database found.")
                End If
                End Using
            End If

            loadTreeview()

            _dontShow = False

        Catch ex As Exception
            Forms.MessageBox.Show("Error retrieving payitem database: " & ex.Message)

            _dontShow = True
        Finally
            ' Closes whichever handle is current, read-only, reopened or created, on every path
            ' out.
            If pathReg IsNot Nothing Then
                pathReg.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: each category collects its subcategories first, then its own pay items, and is
    ''' attached to n only if it ended up with at least one child. A subcategory holding only
    ''' non-matching items is therefore pruned, and so is its parent if nothing else remains.
    ''' </summary>
    Private Sub getCategories(n As TreeViewItem, cats() As Global.PayItemDataBase.PayitemCategory)
        If cats IsNot Nothing Then
            For Each cat In cats
                Dim newCategory As New TreeViewItem
                newCategory.Header = cat.Title

                getCategories(newCategory, cat.Categories)
                getPayitems(newCategory, cat)

                If CType(newCategory, TreeViewItem).Items.Count > 0 Then CType(n, TreeViewItem).Items.Add(newCategory)
            Next
        End If
    End Sub

    Private Sub getPayitems(n As TreeViewItem, cat As Global.PayItemDataBase.PayitemCategory)
        If cat.PayItems IsNot Nothing Then
            For Each payItem In cat.PayItems
                ' Keeps only items whose description or layer contains "stripe" or "skip",
                ' ignoring case.
                If payItem.Attributes.Description.ToLower.Contains("stripe") Or payItem.Attributes.Layer.ToLower.Contains("stripe") Or payItem.Attributes.Description.ToLower.Contains("skip") Or payItem.Attributes.Layer.ToLower.Contains("skip") Then
                    Dim payItemFullItemName = payItem.Attributes.Id & " - " & payItem.Attributes.Description & " - " & payItem.Attributes.Layer
                    Dim addPayItem = False

                    ' The filter is a case-insensitive substring test on the full display name,
                    ' e.g. "yellow" matches "Id - 6in Yellow Stripe - Layer".
                    If Not String.IsNullOrWhiteSpace(FilterString) Then
                        If payItemFullItemName.ToLower.Contains(FilterString.ToString.ToLower) Then
                            addPayItem = True
                        End If
                    Else
                        addPayItem = True
                    End If

                    If addPayItem Then
                        Dim newpayItem As New TreeViewItem
                        newpayItem.Header = payItemFullItemName
                        ' The Tag carries the Payitem object itself, which OK hands back through
                        ' SelectedPayItem2.
                        newpayItem.Tag = payItem

                        CType(n, TreeViewItem).Items.Add(newpayItem)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancel.Click
        Me.DialogResult = False

        Me.Close()
    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As RoutedEventArgs) Handles ButtonOk.Click
        Try
            Dim tvi As New TreeViewItem

            ' SelectedItem may be a category node as well as a pay item node; both are accepted
            ' here.
            tvi = (TreeViewPayItem.SelectedItem)

            If Not tvi Is Nothing Then
                _selectedPayItem = tvi.Header.ToString
                _selectedPayItem2 = TryCast(tvi.Tag, Global.PayItemDataBase.Payitem)

                Me.DialogResult = True
                Me.Close()
            Else
                Forms.MessageBox.Show("Nothing selected. Please select a payitem.", "No Payitem Selected", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch
            Forms.MessageBox.Show("Error occured selecting the payitem.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonSearch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSearch.Click
        ' Both branches store the text and reload; whitespace text acts as clearing the filter,
        ' because getPayitems treats it as no filter.
        If Not (String.IsNullOrWhiteSpace(TextBoxSearch.Text)) Then
            FilterString = TextBoxSearch.Text

            loadTreeview()
        Else
            FilterString = TextBoxSearch.Text

            loadTreeview()
        End If
    End Sub

    Private Sub loadTreeview()
        ' Clearing first makes each search replace the tree instead of appending to it.
        TreeViewPayItem.Items.Clear()

        If Not PayItemDataBase Is Nothing AndAlso PayItemDataBase.Categories IsNot Nothing Then
            For Each cat In PayItemDataBase.Categories
                ' Only top-level categories are matched, case-sensitively. Unlike nested ones,
                ' such a node is added even if no pay item survives the filter.
                If cat.Title.Contains("Pavement Markings") Then
                    Dim newCategory As New TreeViewItem
                    newCategory.Header = cat.Title
                    TreeViewPayItem.Items.Add(newCategory)


                    getCategories(newCategory, cat.Categories)
                    getPayitems(newCategory, cat)
                End If
            Next

            ' After every rebuild the whole tree is expanded, so filtered matches are visible at
            ' once.
            For Each item As TreeViewItem In TreeViewPayItem.Items
                Dim rootitem As TreeViewItem = CType(item, TreeViewItem)
                If rootitem IsNot Nothing Then
                    ExpandAllNodes(rootitem)
                    rootitem.IsExpanded = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recurses into children before setting each child's flag; the root itself is left to the
    ''' caller.
    ''' </summary>
    Private Sub ExpandAllNodes(rootItem As TreeViewItem)
        For Each item As TreeViewItem In rootItem.Items
            Dim childItem As TreeViewItem = CType(item, TreeViewItem)
            If childItem IsNot Nothing Then
                ExpandAllNodes(childItem)
                childItem.IsExpanded = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of ExpandAllNodes, clearing IsExpanded bottom-up; the caller collapses the root.
    ''' </summary>
    Private Sub CollapseAllNodes(rootItem As TreeViewItem)
        For Each item As TreeViewItem In rootItem.Items
            Dim childitem As TreeViewItem = CType(item, TreeViewItem)
            If childitem IsNot Nothing Then
                CollapseAllNodes(childitem)
                childitem.IsExpanded = False
            End If
        Next
    End Sub

    Private Sub ButtonExpand_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExpand.Click
        For Each item As TreeViewItem In TreeViewPayItem.Items
            Dim rootItem As TreeViewItem = CType(item, TreeViewItem)
            If rootItem IsNot Nothing Then
                ExpandAllNodes(rootItem)
                rootItem.IsExpanded = True
            End If
        Next
    End Sub

    Private Sub ButtonCollapse_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCollapse.Click
        For Each item As TreeViewItem In TreeViewPayItem.Items
            Dim rootitem As TreeViewItem = CType(item, TreeViewItem)
            If rootitem IsNot Nothing Then
                CollapseAllNodes(rootitem)
                rootitem.IsExpanded = False
            End If
        Next
    End Sub
End Class
