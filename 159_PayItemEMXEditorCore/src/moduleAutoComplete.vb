Imports entityDM
Imports PayItem = PayItemEMXEditorCore.PayitemCategory.PayItem
''' <summary>
''' Shared lists and autocomplete collections for the editor. LoadEntityManagerDB creates the EMX
''' lists and BlockLibraryPairs. The AEC lists are not created in this module and must exist before
''' LoadAutoCompleteListsAEC runs.
''' </summary>
Module moduleAutoComplete
    Public PayItemListEMX As List(Of PayItem)
    Public BlockLibraries As List(Of String)
    Public BlockNames As List(Of String)
    Public BlockScales As List(Of String)
    Public LayerNames As List(Of String)
    Public ComputeMethodsEMX As List(Of String)
    Public DescriptionsEMX As List(Of String)

    Public BlockLibraryPairs As SortedList
    Public PayitemsAutoCompleteEMX As AutoCompleteStringCollection
    Public DescriptionsAutoCompleteEMX As AutoCompleteStringCollection
    Public BlocksAutoComplete As AutoCompleteStringCollection
    Public BlockLibrariesAutoComplete As AutoCompleteStringCollection
    Public LayerNamesAutoComplete As AutoCompleteStringCollection

    ''' <summary>
    ''' Lists of AEC pay items.
    ''' </summary>
    Public PayItemListAEC As List(Of AECPayItems.PayItem)
    Public DescriptionsAEC As List(Of String)
    Public ComputeMethodsAEC As List(Of ComputeMethod)
    Public ComputeMethodDescriptionsAEC As List(Of String)
    Public GroupIds As List(Of String)

    Public SpecYears As List(Of String)
    Public PayitemsAutoCompleteAEC As AutoCompleteStringCollection
    Public DescriptionsAutoCompleteAEC As AutoCompleteStringCollection
    Public ComputeDescriptionsAutoCompleteAEC As AutoCompleteStringCollection

    ''' <summary>
    ''' Any exception, including a list that is still Nothing, is passed on to the caller, and the
    ''' lists stay filled only as far as the loop got.
    ''' </summary>
    Public Sub LoadAutoCompleteListsAEC()
        Try
            'Add the initialization pay item list.
            Dim ic As New AECPayItems.PayItem
            With ic
                .PayItemID.ID = ""
                .PayItemDescription = ""
                .ComputeMethod = "- Select Compute Method -"
                .ComputeMethodDescription = ""
                .GroupId = "- Enter Group -"
                .SpecBookVersion = "- Enter Year -"
                .AdhocGroup = New AECPayItems.AdhocGroup
            End With
            ' The placeholder row is added with Initialize True, so its values go in first even
            ' when they are empty.
            SaveAttributeListsAEC(ic, True)
            PayitemsAutoCompleteAEC = New AutoCompleteStringCollection
            For Each pitem In PayItemListAEC 'Cycle through the pay items.
                PayitemsAutoCompleteAEC.Add(pitem.PayItemID.ID)
                SaveAttributeListsAEC(pitem, False)
            Next
            ' Sorting moves the placeholder entries to wherever they fall in order.
            ' ComputeMethodsAEC sorts with ComputeMethod.CompareTo, which is case-sensitive.
            ComputeMethodsAEC.Sort()
            GroupIds.Sort()
            SpecYears.Sort()

            DescriptionsAutoCompleteAEC = New AutoCompleteStringCollection
            For Each description In DescriptionsAEC
                DescriptionsAutoCompleteAEC.Add(description)
            Next

            ComputeDescriptionsAutoCompleteAEC = New AutoCompleteStringCollection()
            For Each desc In ComputeMethodDescriptionsAEC
                ComputeDescriptionsAutoCompleteAEC.Add(desc)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the AEC loader, this has no Try, so a missing list or BlockLibraryPairs throws to the
    ''' caller.
    ''' </summary>
    Public Sub LoadAutoCompleteListsEMX()
        'Add the initialization pay item list.
        Dim ic As New PayItem
        With ic.ea
            .PayItem = ""
            .Description = ""
            .ComputeMethod = "- Select Compute Method -"
            .Block = ""
            .BlockLibrary = ""
            .BlockScale = ""
            .ComputeMethodType = 0
            .Layer = ""
        End With
        SaveAttributeListsEMX(ic, True)
        PayitemsAutoCompleteEMX = New AutoCompleteStringCollection
        'Cycle through the pay items.
        For Each pitem In PayItemListEMX
            'Add the pay items to the list.
            PayitemsAutoCompleteEMX.Add(pitem.ea.PayItem)
            SaveAttributeListsEMX(pitem, False)
        Next

        DescriptionsAutoCompleteEMX = New AutoCompleteStringCollection
        For Each description In DescriptionsEMX
            'Add the description to the list.
            DescriptionsAutoCompleteEMX.Add(description)
        Next

        BlocksAutoComplete = New AutoCompleteStringCollection
        For Each block In BlockNames
            'Add the block to the list.
            BlocksAutoComplete.Add(block)
        Next
        ' The sort runs after the collection is filled, so autocomplete keeps first-seen order
        ' while the list itself ends up sorted. The same holds for libraries and layers.
        BlockNames.Sort()
        BlockLibrariesAutoComplete = New AutoCompleteStringCollection
        For Each [lib] In BlockLibraries
            'Add the library to the list.
            BlockLibrariesAutoComplete.Add([lib])
        Next
        BlockLibraries.Sort()

        LayerNamesAutoComplete = New AutoCompleteStringCollection
        For Each layer In LayerNames
            LayerNamesAutoComplete.Add(layer)
        Next
        LayerNames.Sort()

        ComputeMethodsEMX.Sort()
    End Sub

    Private Sub SaveAttributeListsAEC(ByVal pi As AECPayItems.PayItem, Optional ByVal Initialize As Boolean = False)
        SaveListData(DescriptionsAEC, pi.PayItemDescription, Initialize)
        SaveComputeMethodData(ComputeMethodsAEC, pi, Initialize)
        SaveListData(ComputeMethodDescriptionsAEC, pi.ComputeMethodDescription, Initialize)
        SaveListData(SpecYears, pi.SpecBookVersion, Initialize)
        SaveListData(GroupIds, pi.GroupId, Initialize)
    End Sub

    Private Sub SaveAttributeListsEMX(ByVal pi As PayItem, Optional ByVal Initialize As Boolean = False)
        SaveListData(BlockNames, pi.ea.Block, Initialize)
        'Block pairs for automatic library search.
        If BlockLibraryPairs.Contains(Trim(pi.ea.Block).ToUpper) = False Then BlockLibraryPairs.Add(Trim(pi.ea.Block).ToUpper, Trim(pi.ea.BlockLibrary))
        SaveListData(BlockLibraries, pi.ea.BlockLibrary, Initialize)
        SaveListData(BlockScales, pi.ea.BlockScale, Initialize)
        SaveListData(LayerNames, pi.ea.Layer, Initialize)

        SaveListData(ComputeMethodsEMX, pi.ea.ComputeMethod, Initialize)
        SaveListData(DescriptionsEMX, pi.ea.Description, Initialize)
    End Sub

    ''' <summary>
    ''' With Initialize set, the trimmed text is added even when it is empty or a duplicate.
    ''' Otherwise empty text is skipped, and duplicates are matched exactly and case-sensitively.
    ''' For example, " Curb " matches "Curb", but "curb" is added separately.
    ''' </summary>
    Private Sub SaveListData(ByVal list As List(Of String), ByVal [text] As String, ByVal Initialize As Boolean)
        Dim s As String = Trim([text])
        If Initialize = True Then list.Add(s) : Exit Sub
        If s <> "" Then
            If Not list.Contains(s) Then list.Add(s)
        End If
    End Sub

    ''' <summary>
    ''' Duplicates are found with the case-insensitive Equals1, so a later item with the same method
    ''' keeps none of its adhocs in the list.
    ''' </summary>
    Public Sub SaveComputeMethodData(ByVal methods As List(Of ComputeMethod), ByVal pi As AECPayItems.PayItem, Optional ByVal Initialize As Boolean = False)
        Dim meth = New ComputeMethod(pi)
        If Not methods.Contains(meth, meth) Then methods.Add(meth)
    End Sub

    ''' <summary>
    ''' Pairs the Compute Method and Adhocs for AEC.
    ''' </summary>
    Public Class ComputeMethod : Implements IEqualityComparer(Of ComputeMethod), IComparable(Of ComputeMethod)
        ''' <summary>
        ''' Creates a new Compute Method object.
        ''' </summary>
        Public Sub New(ByVal pi As AECPayItems.PayItem)
            ' Trim returns "" for Nothing, so Method is never Nothing here, and CompareTo does not
            ' throw on objects built this way.
            Me.Method = Trim(pi.ComputeMethod)
            Me.Adhocs = pi.AdhocGroup.Adhocs
        End Sub

        Private newMethod As String
        Public Property Method() As String
            Get
                Return newMethod
            End Get
            Set(ByVal value As String)
                newMethod = value
            End Set
        End Property

        Private _Adhocs As GEOPayItems.PayItem.AdhocClass()
        Public Property Adhocs() As GEOPayItems.PayItem.AdhocClass()
            Get
                Return _Adhocs
            End Get
            Set(ByVal value As GEOPayItems.PayItem.AdhocClass())
                _Adhocs = value
            End Set
        End Property

        Public Overrides Function toString() As String
            Return Me.Method
        End Function

        ''' <summary>
        ''' Tests if the two compute methods are equal.
        ''' </summary>
        Public Function Equals1(ByVal x As ComputeMethod, ByVal y As ComputeMethod) As Boolean Implements IEqualityComparer(Of ComputeMethod).Equals
            ' Surrounding spaces and case are ignored, so " Area " equals "AREA".
            Return Trim(x.method).ToUpper = Trim(y.Method).ToUpper
        End Function

        ''' <summary>
        ''' Creates a hash code from the ComputeMethod object.
        ''' </summary>
        Public Function GetHashCode1(ByVal obj As ComputeMethod) As Integer Implements IEqualityComparer(Of ComputeMethod).GetHashCode
            'Since the objects are being stored in a generic list 
            'in which custom sorting is used, the hash code is never  
            'going be tested. (GetHashCode() is only used to compare  
            'hash tables; custom sorting is used to index the list.)
            Return -1
        End Function

        Public Function CompareTo(other As ComputeMethod) As Integer Implements IComparable(Of ComputeMethod).CompareTo
            ' This ordering is case-sensitive, while Equals1 is not.
            Return Me.Method.CompareTo(other.Method)
        End Function
    End Class

End Module
