' A WPF dialog that lets the user pick a pavement-marking pay item from a pay item database and
' hands the choice back through public properties. On initialization it sizes itself from the
' shared settings and takes the database path from the current user's registry. If that path is
' missing, it asks for a file and saves the chosen path, then builds the tree. Search sets a
' filter and rebuilds the tree from the database already in memory. OK copies the selected node's
' header and tagged pay item out and closes with DialogResult True. Closing, by any route, writes
' the window size back to the settings.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Public Class PayItemDatabaseWindow
    ''' <summary>
    ''' Replaced by whatever Read returns, which may be Nothing; loadTreeview checks for Nothing
    ''' before using it.
    ''' </summary>
    Private PayItemDataBase As PayItemDataBase.PayitemCategory = New PayItemDataBase.PayitemCategory()
    ''' <summary>
    ''' Empty or whitespace means no filtering in getPayitems; ButtonSearch_Click sets it from the
    ''' search box.
    ''' </summary>
    Private FilterString As Object = String.Empty

    ''' <summary>
    ''' Set True in the Initialized handler's Catch and False after the tree loads without an
    ''' exception.
    ''' </summary>
    Private _dontShow As Boolean
    Private _selectedPayItem As String

    Public ReadOnly Property DontShow As Boolean
        Get
            Return _dontShow
        End Get
    End Property

    ''' <summary>
    ''' Holds the selected node's header text, for a pay item in the form "Id - Description -
    ''' Layer".
    ''' </summary>
    Public Property SelectedPayItem As String
        Get
            Return _selectedPayItem
        End Get
        Set(value As String)
            _selectedPayItem = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the Payitem stored in the selected node's Tag; category nodes carry no Tag, so
    ''' choosing one leaves this Nothing.
    ''' </summary>
    Private _selectedPayItem2 As PayItemDataBase.Payitem

    Public Property SelectedPayItem2 As PayItemDataBase.Payitem
        Get
            Return _selectedPayItem2
        End Get
        Set(value As PayItemDataBase.Payitem)
            _selectedPayItem2 = value
        End Set
    End Property


    Private Sub PayItemDatabaseWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel and the title-bar close alike, so the size is saved every time.
    ''' </summary>
    Private Sub PayItemDatabaseWindow_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MarkingToolWindow.settings.PayItemDialogWidth = Me.Width
        MarkingToolWindow.settings.PayItemDialogHeight = Me.Height
        MarkingToolWindow.settings.SaveSettings()
    End Sub

    Private Sub PayItemDatabaseWindow_Initialized(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Initialized
        ' Declared outside the Try so Finally can close whichever key handle ends up open.
        Dim usercurrent As RegistryKey = Nothing
        Try
            ' Opened read-only; the result is Nothing when the key does not exist.
            usercurrent = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", False)

            Dim DBPath As String = String.Empty

            If Not (MarkingToolWindow.settings Is Nothing) Then
                Me.Width = MarkingToolWindow.settings.PayItemDialogWidth
                Me.Height = MarkingToolWindow.settings.PayItemDialogHeight
            End If
            If Not (usercurrent Is Nothing) Then
                ' When the key or value is absent DBPath stays empty or Nothing, File.Exists
                ' returns False, and the file dialog is shown.
                DBPath = CStr(usercurrent.GetValue("Custom"))
            End If

            If File.Exists(DBPath) Then
                PayItemDataBase = Global.PayItemDataBase.PayitemCategory.Read(DBPath)
            Else
                Using filebrowse As New System.Windows.Forms.OpenFileDialog()
                filebrowse.Filter = "Xml file (*.xml)|*.xml|All files (*.*)|*.*"
                Dim isOK = filebrowse.ShowDialog
                If isOK = System.Windows.Forms.DialogResult.OK Then
                    ' The path is stored only if Read returns a database, so a bad file is asked
                    ' for again next time.
                    PayItemDataBase = Global.PayItemDataBase.PayitemCategory.Read(filebrowse.FileName)

                    'If the payitem db was loaded, write the path to the registry
                    If Not PayItemDataBase Is Nothing Then
                        ' The read-only handle cannot be written to, so it is closed and the key
                        ' reopened writable, or created when it was never there.
                        If Not usercurrent Is Nothing Then
                            usercurrent.Close()
                            'Open it with permission to write to the registry
                            usercurrent = Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\ZalroRa\Database", True)
                        Else
                            'create the registry setting
                            usercurrent = Registry.CurrentUser.CreateSubKey("Software\VB and VBA Program Settings\ZalroRa\Database")
                        End If

                        ' Saved so the next Initialized finds the file through File.Exists and
                        ' skips the dialog.
                        usercurrent.SetValue("Custom", filebrowse.FileName)
                    Else
                        'Show error saying they need to run entity manager
                        System.Windows.Forms.MessageBox.Show("No payitem database found.  Please run Entity Manager to create the database",
                                                         "No payitem database found",
                                                         System.Windows.Forms.MessageBoxButtons.OK,
                                                         System.Windows.Forms.MessageBoxIcon.Warning)
                    End If
                Else
                    ' Cancelling the dialog lands in the Catch below, which shows the message and
                    ' sets DontShow True.
                    Throw New Exception("No payitem database found.")
                End If
                End Using
            End If

            Me.loadTreeview()
            _dontShow = False
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error retrieving payitem database: " & ex.Message)
            _dontShow = True
        Finally
            ' Also closes the writable handle opened or created above.
            If Not usercurrent Is Nothing Then
                usercurrent.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Recurses into subcategories before adding this level's pay items. A category is attached
    ''' only if it ends up with children, so branches emptied by filtering disappear. A category
    ''' whose only content is a non-empty subcategory is still kept.
    ''' </summary>
    Private Sub getCategories(n As TreeViewItem, cats As PayItemDataBase.PayitemCategory())
        If Not cats Is Nothing Then
            For Each cat As PayItemDataBase.PayitemCategory In cats
                Dim categoryItem As New TreeViewItem
                categoryItem.Header = cat.Title
                getCategories(categoryItem, cat.Categories)
                getPayitems(categoryItem, cat)
                If categoryItem.Items.Count > 0 Then
                    n.Items.Add(categoryItem)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' A pay item qualifies when its description or layer contains "stripe" or "skip",
    ''' case-insensitively. The filter is then matched against the combined header. For example, Id
    ''' "A1", description "Skip Line", layer "WHITE" gives "A1 - Skip Line - WHITE", which filter
    ''' "white" matches through the layer.
    ''' </summary>
    Private Sub getPayitems(n As TreeViewItem, cat As PayItemDataBase.PayitemCategory)

        If Not cat.PayItems Is Nothing Then
            For Each payItem As PayItemDataBase.Payitem In cat.PayItems
                If (payItem.Attributes.Description.ToLower.Contains("stripe") = True) Or
                    (payItem.Attributes.Layer.ToLower.Contains("stripe") = True) Or
                    (payItem.Attributes.Description.ToLower.Contains("skip") = True) Or
                    (payItem.Attributes.Layer.ToLower.Contains("skip") = True) Then

                    Dim Str As String

                    Str = payItem.Attributes.Id & " - " & payItem.Attributes.Description & " - " & payItem.Attributes.Layer
                    Dim add As Boolean = False
                    If Not String.IsNullOrWhiteSpace(CStr(FilterString)) Then
                        If Str.ToLower.Contains(FilterString.ToString.ToLower) Then
                            add = True
                        End If
                    Else
                        add = True
                    End If
                    If add = True Then
                        Dim w As New TreeViewItem
                        w.Header = Str
                        ' The Tag lets ButtonOk_Click recover the Payitem object, not just its
                        ' text.
                        w.Tag = payItem
                        n.Items.Add(w)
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
            Dim w As New TreeViewItem
            ' Every node built here is a TreeViewItem; nothing selected gives Nothing and the
            ' warning below.
            w = CType(TreeViewPayItem.SelectedItem, TreeViewItem)
            If Not w Is Nothing Then
                Me._selectedPayItem = w.Header.ToString
                Me._selectedPayItem2 = TryCast(w.Tag, PayItemDataBase.Payitem)
                Me.DialogResult = True
                Me.Close()
            Else
                System.Windows.Forms.MessageBox.Show("Nothing selected. Please select a payitem.",
                                                     "No Payitem Selected",
                                                     System.Windows.Forms.MessageBoxButtons.OK,
                                                     System.Windows.Forms.MessageBoxIcon.Warning)
            End If
        Catch
            System.Windows.Forms.MessageBox.Show("Error occured selecting the payitem.",
                                                 "Error",
                                                 System.Windows.Forms.MessageBoxButtons.OK,
                                                 System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ButtonSearch_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSearch.Click
        ' Both branches do the same thing; a blank search box clears the filter because
        ' getPayitems treats whitespace as no filter.
        If Not String.IsNullOrWhiteSpace(TextBoxSearch.Text) Then
            FilterString = TextBoxSearch.Text
            Me.loadTreeview()
        Else
            FilterString = TextBoxSearch.Text
            Me.loadTreeview()
        End If
    End Sub

    Private Sub loadTreeview()
        ' Rebuilds from the in-memory database on every call; the file is not read again.
        TreeViewPayItem.Items.Clear()
        If Not Me.PayItemDataBase Is Nothing AndAlso Not Me.PayItemDataBase.Categories Is Nothing Then
            For Each cat As PayItemDataBase.PayitemCategory In Me.PayItemDataBase.Categories
                ' Only top-level categories whose title contains "Pavement Markings"
                ' (case-sensitive) are shown. Unlike nested categories, they are added even when
                ' no pay item survives the filter.
                If cat.Title.Contains("Pavement Markings") Then
                    Dim w As New TreeViewItem
                    w.Header = cat.Title
                    TreeViewPayItem.Items.Add(w)
                    getCategories(w, cat.Categories)
                    getPayitems(w, cat)
                End If
            Next

            ' Everything is expanded after each rebuild so filtered matches are visible without
            ' clicking.
            For Each item As TreeViewItem In TreeViewPayItem.Items
                If Not item Is Nothing Then
                    Me.ExpandAllNodes(item)
                    item.IsExpanded = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Depth-first: children are expanded before their parent.
    ''' </summary>
    Private Sub ExpandAllNodes(rootItem As TreeViewItem)
        For Each item As TreeViewItem In rootItem.Items
            If Not item Is Nothing Then
                Me.ExpandAllNodes(item)
                item.IsExpanded = True
            End If
        Next
    End Sub

    Private Sub CollapseAllNodes(rootItem As TreeViewItem)
        For Each item As TreeViewItem In rootItem.Items
            If Not item Is Nothing Then
                Me.CollapseAllNodes(item)
                item.IsExpanded = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same expand walk that loadTreeview applies after building the tree.
    ''' </summary>
    Private Sub ButtonExpand_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExpand.Click
        For Each item As TreeViewItem In Me.TreeViewPayItem.Items
            If Not item Is Nothing Then
                Me.ExpandAllNodes(item)
                item.IsExpanded = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collapses depth-first, leaving even the top-level nodes closed.
    ''' </summary>
    Private Sub ButtonCollapse_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCollapse.Click
        For Each item As TreeViewItem In Me.TreeViewPayItem.Items
            If Not item Is Nothing Then
                Me.CollapseAllNodes(item)
                item.IsExpanded = False
            End If
        Next
    End Sub
End Class
