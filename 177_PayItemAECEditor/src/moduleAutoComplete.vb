''' <summary>
''' Builds the autocomplete sources for pay item editing from the shared pay item list.
''' LoadAutoCompleteListsAEC first seeds the attribute lists with a placeholder item, then merges in
''' every pay item's attributes through SaveAttributeListsAEC, sorts some lists and copies the
''' string lists into AutoCompleteStringCollection objects. The attribute lists are added to but
''' never created here, so they must exist before the load runs. Any exception is caught and shown
''' in a message box, which can leave the lists partly filled.
''' </summary>
Module moduleAutoComplete


    Public Sub LoadAutoCompleteListsAEC()

        Try

            ' The placeholder is saved with Initialize True, so its prompt texts and empty strings
            ' go into the lists even though later blanks and duplicates are skipped.
            Dim blankItem As New AECPayItems.PayItem
            blankItem.PayItemID.ID = ""
            blankItem.PayItemDescription = ""
            blankItem.ComputeMethod = "- Select Compute Method -"
            blankItem.ComputeMethodDescription = ""
            blankItem.GroupId = "- Enter Group -"
            blankItem.SpecBookVersion = "- Enter Year -"
            ' The ComputeMethod constructor reads AdhocGroup.Adhocs, so the placeholder needs a
            ' non-null AdhocGroup.
            blankItem.AdhocGroup = New AECPayItems.AdhocGroup
            SaveAttributeListsAEC(blankItem, True)

            PayitemsAutoCompleteAEC = New AutoCompleteStringCollection


            For Each pi As AECPayItems.PayItem In PayItemListAEC           ' do these all manually -----------

                ' Pay item IDs are added as they are, with no trimming, blank check or duplicate
                ' check.
                PayitemsAutoCompleteAEC.Add(pi.PayItemID.ID)
                SaveAttributeListsAEC(pi)

            Next

            ' Sorts by Method text using ComputeMethod.CompareTo, which is case-sensitive.
            ComputeMethodsAEC.Sort()

            GroupIds.Sort()
            SpecYears.Sort()

            ' The descriptions are not sorted, so they keep insertion order with the placeholder's
            ' empty entry first.
            DescriptionsAutoCompleteAEC = New AutoCompleteStringCollection

            For Each s As String In DescriptionsAEC
                DescriptionsAutoCompleteAEC.Add(s)
            Next

            ComputeDescriptionsAutoCompleteAEC = New AutoCompleteStringCollection

            For Each s As String In ComputeMethodDescriptionsAEC
                ComputeDescriptionsAutoCompleteAEC.Add(s)

            Next


        Catch ex As Exception
            MsgBox("Autocomplete lists could not be fully loaded: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub ' load

    Public PayItemListAEC As List(Of AECPayItems.PayItem)
    Public DescriptionsAEC As List(Of String)

    Public ComputeMethodsAEC As List(Of ComputeMethod)             ' ------ put any lists needed here

    Public ComputeMethodDescriptionsAEC As List(Of String)

    Public GroupIds As List(Of String)
    Public SpecYears As List(Of String)
    Public PayitemsAutoCompleteAEC As AutoCompleteStringCollection
    Public DescriptionsAutoCompleteAEC As AutoCompleteStringCollection
    Public ComputeDescriptionsAutoCompleteAEC As AutoCompleteStringCollection

    Private Sub SaveAttributeListsAEC(pi As AECPayItems.PayItem, Optional Initialize As Boolean = False) ' get all the pay item attributes that we are saving in autocomplete list

        SaveListData(DescriptionsAEC, pi.PayItemDescription, Initialize)
        SaveComputeMethodData(ComputeMethodsAEC, pi, Initialize)
        SaveListData(ComputeMethodDescriptionsAEC, pi.ComputeMethodDescription, Initialize)
        SaveListData(SpecYears, pi.SpecBookVersion, Initialize)
        SaveListData(GroupIds, pi.GroupId, Initialize)

    End Sub

    ''' <summary>
    ''' Trims the text first. A normal call skips empty text and exact, case-sensitive duplicates,
    ''' so " Road " merges with "Road" but "road" is added separately. An Initialize call adds the
    ''' text unconditionally.
    ''' </summary>
    Private Sub SaveListData(list As List(Of String), text As String, Initialize As Boolean) ' save a std list

        Dim s As String = Trim(text)

        If Initialize Then
            list.Add(s)
        ElseIf s <> "" Then

            If list.Contains(s) = False Then ' do not allow duplicates (whether sorted first, or not)
                list.Add(s)
            End If

        End If

    End Sub

    Public Sub SaveComputeMethodData(methods As List(Of ComputeMethod), pi As AECPayItems.PayItem, Optional Initialize As Boolean = False)

        ' a compute method is only added if no method with the same method string (ignoring case) is already in the list

        Dim cm As New ComputeMethod(pi)

        ' cm acts as its own comparer, so "Lump Sum" and "LUMP SUM " match. Only the first one
        ' seen is kept, along with its Adhocs. The Initialize flag has no effect here.
        If methods.Contains(cm, cm) Then Exit Sub

        methods.Add(cm)

    End Sub


    Public Class ComputeMethod
        Implements IEqualityComparer(Of ComputeMethod)

        Implements IComparable(Of ComputeMethod)

        Public Sub New(pi As AECPayItems.PayItem)

            Me.Method = Trim(pi.ComputeMethod)
            Me.Adhocs = pi.AdhocGroup.Adhocs

        End Sub
        ''' <summary>
        ''' Returns the method text, so converting a ComputeMethod to a string shows its method.
        ''' </summary>
        Public Overrides Function toString() As String
            Return Method
        End Function
        Private newMethod As String
        Property Method As String
            Get
                Return newMethod
            End Get
            Set(value As String)
                newMethod = value
            End Set
        End Property

        Private _Adhocs() As GEOPayItems.PayItem.AdhocClass
        Property Adhocs As GEOPayItems.PayItem.AdhocClass()
            Get
                Return _Adhocs
            End Get
            Set(value As GEOPayItems.PayItem.AdhocClass())
                _Adhocs = value
            End Set
        End Property

        ''' <summary>
        ''' Trims and upper-cases both values, which makes the match ignore case and surrounding
        ''' spaces.
        ''' </summary>
        Public Overloads Function Equals(x As ComputeMethod, y As ComputeMethod) As Boolean Implements IEqualityComparer(Of ComputeMethod).Equals

            Return Trim(x.Method).ToUpper = Trim(y.Method).ToUpper

        End Function

        Public Overloads Function GetHashCode(obj As ComputeMethod) As Integer Implements IEqualityComparer(Of ComputeMethod).GetHashCode
            ' A constant hash makes every instance hash alike, so matching rests entirely on
            ' Equals.
            Return -1
        End Function

        ''' <summary>
        ''' Unlike Equals, this comparison is case-sensitive.
        ''' </summary>
        Public Function CompareTo(other As ComputeMethod) As Integer Implements IComparable(Of ComputeMethod).CompareTo
            Return Me.Method.CompareTo(other.Method)
        End Function
    End Class

End Module
