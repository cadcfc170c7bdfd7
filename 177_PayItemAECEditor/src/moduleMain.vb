Imports System.IO
Imports PayItemAECEditor.moduleUtilities

''' <summary>
''' Shared names of the AEC editor: enums, settings paths, the loaded AECMERGE database and the
''' routines that load it into the category tree and save it back. After 159's moduleMain and
''' moduleEditEntity.
''' </summary>
Module moduleMain

    Public Enum ComputeMethodEnum
        Standard
        Criteria
        Equation
        Adhoc
    End Enum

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

    Public Enum AdhocType
        [String] = 1
        Numeric
        Unit
        Remarks
        Quantity
        Unknown
    End Enum

    Enum EM As Integer
        Annotative
        ExternalProcessing
    End Enum

    ''' <summary>
    ''' Unit definitions from the pay-item database library's embedded CSV.
    ''' </summary>
    Public udefs As New PayItemDataBase.UnitDefinitions
    Public frmMain As formMain
    ''' <summary>
    ''' Folder on each user machine where the PELTELIN data files are located.
    ''' </summary>
    Public PELTELINSoftwareFolder As String = GetSettingVariablePath(My.Settings.PELTELINSoftwareFolder)
    Public SearchTextPrompt As String = ""
    ''' <summary>
    ''' The AECMERGE database last opened.
    ''' </summary>
    Public PayitemDBAECMerge As AECPayItems

    ''' <summary>
    ''' Reads the AECMERGE database and fills the pay item and autocomplete lists. The tree is
    ''' cleared; LoadCategories fills it.
    ''' </summary>
    Public Sub LoadEntityAECMergeDB(ByVal name As String)
        PayitemDBAECMerge = New AECPayItems
        PayitemDBAECMerge = PayitemDBAECMerge.Read(name)

        frmMain.Text = "AEC Merge - Pay Items Database Editor - " & name
        frmMain.TreeViewFloridaCategories.Nodes.Clear()
        frmMain.ListViewPayItemsAEC.Items.Clear()
        PayItemListAEC = New List(Of AECPayItems.PayItem)
        DescriptionsAEC = New List(Of String)
        ComputeMethodsAEC = New List(Of moduleAutoComplete.ComputeMethod)
        ComputeMethodDescriptionsAEC = New List(Of String)
        GroupIds = New List(Of String)
        SpecYears = New List(Of String)
        If PayitemDBAECMerge.Items IsNot Nothing Then PayItemListAEC.AddRange(PayitemDBAECMerge.Items)
        LoadAutoCompleteListsAEC()
    End Sub

    ''' <summary>
    ''' Reads the categorization rules and builds the tree under a root titled FDOTAECMergeTitle.
    ''' A leaf category holds the pay items whose leading number lies in its start..end range; each
    ''' item goes to the first range that holds it, and the rest go to a last "Uncategorized" node.
    ''' A node's Tag is its List(Of PayItem), and each item's Tag is its node.
    ''' </summary>
    Public Sub LoadCategories(ByVal name As String)
        Dim AECCategories As iAECCategories = New iAECCategories().Read(name)

        frmMain.TreeViewFloridaCategories.Nodes.Clear()
        For Each pi As AECPayItems.PayItem In PayItemListAEC
            pi.Found = False
        Next

        Dim root As TreeNode = frmMain.TreeViewFloridaCategories.Nodes.Add(My.Settings.FDOTAECMergeTitle)
        If AECCategories IsNot Nothing AndAlso AECCategories.Items IsNot Nothing Then
            For Each categoryItem As Object In AECCategories.Items
                If TypeOf categoryItem Is payItemCategorizationRulesCategories Then
                    For Each cat As category In CType(categoryItem, payItemCategorizationRulesCategories).category
                        AddCategory(cat, root)
                    Next
                End If
            Next
        End If
        Dim tn As TreeNode = root.Nodes.Add("Uncategorized")
        tn.Tag = CategoryPayItems(tn, "0000", "9999")
        root.Expand()
    End Sub

    Private Sub AddCategory(ByVal cat As category, ByVal parent As TreeNode)
        Dim tn As TreeNode = parent.Nodes.Add(cat.title)
        tn.ToolTipText = cat.description
        If cat.category1 IsNot Nothing Then
            For Each subcat As category In cat.category1
                AddCategory(subcat, tn)
            Next
        Else
            tn.Tag = CategoryPayItems(tn, cat.start, cat.end)
        End If
    End Sub

    ''' <summary>
    ''' The leading number of an id is its first space-separated part (at most four digits), as
    ''' the entity manager sorts AEC items into categories: "0101  1" gives 101. An empty end makes
    ''' a single-code category.
    ''' </summary>
    Private Function CategoryPayItems(ByVal tn As TreeNode, ByVal start As String, ByVal [end] As String) As List(Of AECPayItems.PayItem)
        Dim list As New List(Of AECPayItems.PayItem)
        If [end] = "" Then [end] = start
        Dim e As Integer = CInt(Val([end]))
        Dim s As Integer = CInt(Val(start))
        For Each pi As AECPayItems.PayItem In PayItemListAEC
            If Not pi.Found Then
                Dim tp As Integer = 0
                Try
                    If Val(Trim(pi.PayItemID.ID).Replace(" ", "")) > 0 Then
                        Dim si As Integer = InStr(pi.PayItemID.ID, " ", CompareMethod.Text)
                        If si = 0 Then si = Len(pi.PayItemID.ID)
                        If 1 < si And si < 4 Then
                            tp = CInt(Left(pi.PayItemID.ID, si - 1))
                        ElseIf Not (si < 4) Then
                            tp = CInt(Left(pi.PayItemID.ID, 4))
                        End If
                    End If
                Catch
                    tp = 0
                End Try
                If tp >= s And tp <= e Then
                    pi.Found = True
                    pi.Tag = tn
                    list.Add(pi)
                End If
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Gathers the items of every category node (edits and removals live in the nodes' lists) and
    ''' writes them to the file; "" writes to the file that was read.
    ''' </summary>
    Public Function SaveDatabase(ByVal name As String) As Boolean
        Dim items As New List(Of AECPayItems.PayItem)
        For Each tn As TreeNode In frmMain.TreeViewFloridaCategories.Nodes
            CollectPayItems(tn, items)
        Next
        PayitemDBAECMerge.Items = items.ToArray
        Return PayitemDBAECMerge.Write(name)
    End Function

    Private Sub CollectPayItems(ByVal tn As TreeNode, ByVal items As List(Of AECPayItems.PayItem))
        Dim list As List(Of AECPayItems.PayItem) = TryCast(tn.Tag, List(Of AECPayItems.PayItem))
        If list IsNot Nothing Then
            For Each pi As AECPayItems.PayItem In list
                If pi IsNot Nothing Then items.Add(pi)
            Next
        End If
        For Each child As TreeNode In tn.Nodes
            CollectPayItems(child, items)
        Next
    End Sub

    ''' <summary>
    ''' Rows with an empty first cell, such as the new-row line, are skipped.
    ''' </summary>
    Public Function getAdhocsFromGridAEC(ByVal dg As DataGridView) As GEOPayItems.PayItem.AdhocClass()
        Dim ea As New GEOPayItems.PayItem
        For Each row As DataGridViewRow In dg.Rows
            Try
                If row.Cells(0).Value <> "" Then
                    ea.AddAdhoc(New GEOPayItems.PayItem.AdhocClass(row.Cells(0).Value, row.Cells(1).Value))
                End If
            Catch ex As Exception
            End Try
        Next
        Return ea.Adhocs
    End Function

End Module
