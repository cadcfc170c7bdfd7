Imports System.Configuration
Imports PayItemEMXEditorCore.moduleUtilities


Module moduleMain

    ''' <summary>
    ''' Name of the Pay Items Database Manager tool.
    ''' </summary>
    Public ZalroRaAppName As String = "ZalroRa"
    ''' <summary>
    ''' Enumeration for the compute method of the pay items.
    ''' </summary>
    ''' <remarks>
    ''' Must be ordered as Standard, Criteria, and Equation to represent the
    ''' image indices of the respective compute method images.
    ''' </remarks>
    Public Enum ComputeMethodEnum
        ''' <summary>
        ''' Values are 0 to 3. Adhoc is last so the first three keep their image indices.
        ''' </summary>
        Standard
        Criteria
        Equation
        Adhoc
    End Enum
    ''' <summary>
    ''' Enumeration for pay items grid headers.
    ''' </summary>
    Public Enum PayitemCol
        PayItem
        Description
        Layer
        Block
        ComputeMethod
        ComputeMethodType
        QuantityFactor
        BlockScale
        BlockLibrary
    End Enum

    Public Enum AdhocCol
        Name
        Type
        Locked
        Value
    End Enum

    Public Enum AdhocType
        ''' <summary>
        ''' Starts at 1, so Numeric through Unknown are 2 to 6, and 0 is not a member.
        ''' </summary>
        [String] = 1
        Numeric
        Unit
        Remarks
        Quantity
        Unknown
    End Enum

    Public Enum PayItemColCount
        ''' <summary>
        ''' Total matches the nine members of PayitemCol. Keep both in step when a column is added.
        ''' </summary>
        Display = 5 'Number of Columns widths to store in the DB load order file.
        Total = 9
    End Enum

    Public Const SELECT_COMPUTE_METHOD As String = "- Select Compute Method -"
    ''' <summary>
    ''' This is the string for the pay item ID combobox in subsequent pay item.
    ''' </summary>
    Public Const ENTER_PAY_ITEM_ID As String = "- Enter Pay Item ID -"
    Public Const ENTER_DESCRIPTION As String = "- Enter Description -"
    Public Const ENTER_GROUP As String = "- Enter Group -"
    Public Const ENTER_YEAR As String = "- Enter Year -"
    ''' <summary>
    ''' Initiates the unit definitions.
    ''' </summary>
    Public udefs As New UnitDefinitions
    Public PayitemDBEntityManager As PayitemCategory
    Public frmMain As formMain
    Enum EM As Integer
        Annotative
        ExternalProcessing
    End Enum
    ''' <summary>
    ''' Folder where the PELTELINProjects DB directory is.
    ''' </summary>
    Public PELTELINProjectsFolder As String = GetSettingVariablePath(My.Settings.PELTELINProjectsFolder)
    ''' <summary>
    ''' Folder on each user machine where the PELTELIN DANDSL.* files and others are located.
    ''' </summary>
    Public PELTELINSoftwareFolder As String = GetSettingVariablePath(My.Settings.PELTELINSoftwareFolder)
    ''' <summary>
    ''' Default model search text prompt.
    ''' </summary>
    Public SearchTextPrompt As String = ""

    ''' <summary>
    ''' Loads tool DB entity manager from the file.
    ''' </summary>
    ''' <param name="name">
    ''' Name of the tool DB.
    ''' </param>
    Public Sub LoadEntityManagerDB(ByVal name As String)
        ' Read is called on the new instance, and its result replaces that instance.
        PayitemDBEntityManager = New PayitemCategory
        PayitemDBEntityManager = PayitemDBEntityManager.Read(name)

        ' Order matters. The lists must be new before the tree loop, because getPayItemList
        ' appends to PayItemListEMX. SaveSHA runs after the tree is built, and the autocomplete
        ' lists load last from what the loop collected.
        frmMain.Text = "Pay Items DB Editor [EMX] - " & name
        frmMain.TreeViewCategories.Nodes.Clear()
        frmMain.ListViewPayItemsEMX.Items.Clear()
        PayItemListEMX = New List(Of PayitemCategory.PayItem)
        BlockLibraries = New List(Of String)
        BlockNames = New List(Of String)
        BlockScales = New List(Of String)
        LayerNames = New List(Of String)
        ComputeMethodsEMX = New List(Of String)
        DescriptionsEMX = New List(Of String)

        ' This is reset with the lists, so block and library pairs from the previous file do not
        ' carry over.
        BlockLibraryPairs = New SortedList
        Dim newnode As New TreeNode
        If PayitemDBEntityManager.Categories Is Nothing = False Then
        For Each cat In PayitemDBEntityManager.Categories
            newnode = frmMain.TreeViewCategories.Nodes.Add(cat.Title)

            newnode.Tag = New category(cat, getPayItemList(cat.PayItems, newnode))
            RecurseCategories(cat, newnode)
        Next
        End If
        PayitemDBEntityManager.SaveSHA()
        UpdateRecentFileList(name)
        LoadAutoCompleteListsEMX()
    End Sub

    ''' <summary>
    ''' Recursion depth follows category nesting. A Nothing Categories ends a branch.
    ''' </summary>
    Private Sub RecurseCategories(ByVal c As PayitemCategory, ByVal tn As TreeNode)
        Dim newnode As TreeNode
        If c.Categories Is Nothing = False Then
            For Each cat In c.Categories
                newnode = tn.Nodes.Add(cat.Title)
                newnode.Tag = New category(cat, getPayItemList(cat.PayItems, newnode))
                RecurseCategories(cat, newnode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty list, when a category has no items. Each item is also linked
    ''' to its node and appended to PayItemListEMX.
    ''' </summary>
    Private Function getPayItemList(ByVal pitems As PayitemCategory.PayItem(), ByVal tn As TreeNode) As List(Of PayitemCategory.PayItem)
        If pitems Is Nothing = False Then
            Dim l As New List(Of PayitemCategory.PayItem)
            For Each pitem In pitems
                pitem.ea.NodeOriginal = tn
                l.Add(pitem)
                PayItemListEMX.Add(pitem)
            Next
            Return l
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Updates the recent file list for the command.
    ''' </summary>
    Private Sub UpdateRecentFileList(ByVal name As String)
        ' 5 recent files
        ' Item 1 is the most recent file, item 5 is the oldest
        Dim a As String() = {"", "", "", "", ""}
        ' i is the next free slot. Slot 0 is always the file just opened.
        Dim i As Integer = 1

        ' The full path makes relative names comparable with stored entries. Contains compares
        ' case-sensitively, so paths that differ only in case are kept as separate entries.
        a(0) = New IO.FileInfo(name).FullName

        Dim tmp As String
        ' cycle through all file items and add files (in order) which are not the current file
        tmp = Trim(GetSetting(ZalroRaAppName, "Files", "File1", ""))
        If tmp <> "" Then
            If New IO.FileInfo(tmp).Exists Then
                If Not a.Contains(tmp) Then
                    a(i) = tmp
                    i += 1
                End If
            End If
        End If
        tmp = Trim(GetSetting(ZalroRaAppName, "Files", "File2", ""))
        If tmp <> "" Then
            If New IO.FileInfo(tmp).Exists Then
                If Not a.Contains(tmp) Then
                    a(i) = tmp
                    i += 1
                End If
            End If
        End If
        tmp = Trim(GetSetting(ZalroRaAppName, "Files", "File3", ""))
        If tmp <> "" Then
            If New IO.FileInfo(tmp).Exists Then
                If Not a.Contains(tmp) Then
                    a(i) = tmp
                    i += 1
                End If
            End If
        End If
        tmp = Trim(GetSetting(ZalroRaAppName, "Files", "File4", ""))
        If tmp <> "" Then
            If New IO.FileInfo(tmp).Exists Then
                If Not a.Contains(tmp) Then
                    a(i) = tmp
                    i += 1
                End If
            End If
        End If
        ' Four accepted entries bring i to 5. File5 is then dropped, and a(i) stays in bounds.
        If i < 5 Then
            tmp = Trim(GetSetting(ZalroRaAppName, "Files", "File5", ""))
            If tmp <> "" Then
                If New IO.FileInfo(tmp).Exists Then
                    If Not a.Contains(tmp) Then
                        a(i) = tmp
                    End If
                End If
            End If
        Else
            'gets here in a very odd case
        End If
        ' write the setting back to the registry
        SaveSetting(ZalroRaAppName, "Files", "File1", a(0))
        ' Empty slots are written as "", which clears stale entries.
        SaveSetting(ZalroRaAppName, "Files", "File2", a(1))
        SaveSetting(ZalroRaAppName, "Files", "File3", a(2))
        SaveSetting(ZalroRaAppName, "Files", "File4", a(3))
        SaveSetting(ZalroRaAppName, "Files", "File5", a(4))
    End Sub
End Module
