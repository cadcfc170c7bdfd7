' Loads and saves a pay item list as XML with a "PayItemReference" root, holding the items in an
' array that grows one slot per added item. Read deserializes a file into a new object and records
' the file name, which Write later uses as its default target. The shared SearchForPayItem
' overloads look items up by ID in PayItemListAEC; they pass the wanted ID to the FindPayItem
' predicate through the shared FindPayItemName field, so that field must be set just before Find
' runs. PayItem.Clone copies an item, giving the copy its own ID, unit and group containers.
Imports System.Xml.Serialization
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:=""), _
 System.Xml.Serialization.XmlRootAttribute("PayItemReference", [Namespace]:="", IsNullable:=False)> _
Public Class AECPayItems
    Implements System.Collections.Generic.IEqualityComparer(Of PayItem)
    ''' <summary>
    ''' Backing array for Items; stays Nothing until something is added or deserialized, which is
    ''' why Count checks for Nothing.
    ''' </summary>
    Private itemsField() As PayItem
    ''' <summary>
    ''' Marked XmlIgnore on its property, so the path is never written into the XML; Read sets it
    ''' and Write falls back to it.
    ''' </summary>
    Private _filename As String
    <XmlIgnore()>
    Public Property Filename() As String
        Get
            Return _filename
        End Get
        Set(value As String)
            _filename = value
        End Set
    End Property

    <XmlElement("PayItem", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Items() As PayItem()
        Get
            Return itemsField
        End Get
        Set(value As PayItem())
            itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Treats a Nothing array as empty, so AddItem can run on a fresh object.
    ''' </summary>
    Function Count() As Integer
        If Items Is Nothing Then
            Return 0
        Else
            Return Items.Count
        End If
    End Function

    Sub AddItem(value As PayItem)
        ' The new upper bound equals the old count, so the array grows by exactly one; for
        ' example, 3 items give bound 3 and length 4, and the next line fills index 3. With no
        ' items, the bound is 0 and length becomes 1.
        ReDim Preserve Items(Count())
        Items(Count() - 1) = value
    End Sub

    ''' <summary>
    ''' Returns a new object rather than filling Me, so callers must use the return value; on any
    ''' failure it shows a message box and returns Nothing.
    ''' </summary>
    Function Read(InputName As String) As AECPayItems
        'Get the pay item list from the file and return it
        Dim InStream As System.IO.StreamReader
        ' The outer Try catches failures to open the file, such as a missing path; the inner Try
        ' covers deserialization.
        Try
            InStream = New System.IO.StreamReader(InputName)
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(AECPayItems))
            Try
                Dim output As AECPayItems = DirectCast(serializer.Deserialize(New NamespaceIgnore(InStream)), AECPayItems)
                ' Recording the source path here lets a later Write() with no argument save back
                ' to the same file.
                output.Filename = InputName
                Return output
            Catch ex As Exception
                MsgBox("Failed to stream data. " & "Reason: " & ex.Message)
            Finally
                ' Finally runs even after the Return above, so the reader is closed on both
                ' success and failure.
                InStream.Close()
            End Try
        Catch ex As Exception
            MsgBox("Failed to deserialize data. " & "Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns True only after the Using block has closed the file; any exception is reported in a
    ''' message box and gives False.
    ''' </summary>
    Function Write(Optional OutputName As String = "") As Boolean
        Dim MessageReason As String = "Unknown"
        Try
            ' An empty argument means save to the file this list was read from; if Filename is
            ' Nothing, the StreamWriter constructor throws and the general Catch reports it.
            If OutputName = "" Then OutputName = Filename
            ' False means overwrite rather than append, so the whole file is replaced.
            Using Outstream As New System.IO.StreamWriter(OutputName, False)
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(AECPayItems))
                serializer.Serialize(Outstream, Me)
            End Using
            Return True
        Catch uae As System.UnauthorizedAccessException
            ' GetCurrentMethod().Name yields "Write" here, so the message names the method that
            ' failed.
            MessageReason = "Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + uae.Message
        Catch ex As Exception
            MessageReason = "Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + ex.Message
        End Try
        MsgBox("Failed to serialize data. " & MessageReason)
        Return False
    End Function

    ''' <summary>
    ''' Compares IDs ignoring case and leading or trailing spaces, so " a1 " matches "A1"; inner
    ''' spaces still count, unlike PayItem.Key.
    ''' </summary>
    Public Overloads Function Equals(x As PayItem, y As PayItem) As Boolean Implements IEqualityComparer(Of PayItem).Equals
        Return Trim(x.PayItemID.ID).ToUpper = Trim(y.PayItemID.ID).ToUpper
    End Function

    ''' <summary>
    ''' A constant hash gives every item the same hash, so any hash-based use of this comparer
    ''' depends entirely on Equals.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As PayItem) As Integer Implements IEqualityComparer(Of PayItem).GetHashCode
        Return -1
    End Function
    ''' <summary>
    ''' A throwaway instance serves only as the comparer for Contains. The Contains check runs
    ''' first, so Find is only called when a match exists; the matching item's Tag is returned as a
    ''' TreeNode.
    ''' </summary>
    Shared Function SearchForPayItem(pi As PayItem) As TreeNode
        Dim eq As AECPayItems = New AECPayItems
        ' FindPayItem cannot take extra arguments, so the target ID is handed to it through this
        ' shared field before Find is called.
        FindPayItemName = pi.PayItemID.ID
        If PayItemListAEC.Contains(pi, eq) Then
            Return DirectCast(PayItemListAEC.Find(AddressOf FindPayItem).Tag, TreeNode)
        Else
            Return Nothing
        End If
    End Function
    Shared Function SearchForPayItem(text As String) As TreeNode
        ' Only this overload guards against a missing list; the PayItem overload uses
        ' PayItemListAEC directly.
        If PayItemListAEC Is Nothing Then
            Return Nothing
        End If
        Dim searchItem As New PayItem
        ' Assigning through the ID setter runs the text through Normalize, so the search uses the
        ' same form as stored IDs.
        searchItem.PayItemID.ID = text
        Return SearchForPayItem(searchItem)
    End Function

    ''' <summary>
    ''' Predicate for List.Find; it uses the same trim-and-uppercase rule as Equals, so it finds the
    ''' item that Contains matched.
    ''' </summary>
    Private Shared Function FindPayItem(pi As PayItem) As Boolean
        Return Trim(pi.PayItemID.ID).ToUpper = Trim(FindPayItemName).ToUpper
    End Function
    ''' <summary>
    ''' Holds the ID for the current search between SearchForPayItem and FindPayItem.
    ''' </summary>
    Shared FindPayItemName As String = ""
    ''' <summary>
    ''' One pay item as stored in the XML, plus runtime-only state (Index, Found, Tag) that is
    ''' excluded from serialization.
    ''' </summary>
    <Serializable(), _
         System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
         System.ComponentModel.DesignerCategoryAttribute("code"), _
         System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class PayItem
        ''' <summary>
        ''' Created up front so callers can set PayItemID.ID on a new item straight away, as
        ''' SearchForPayItem(text) does.
        ''' </summary>
        Private payItemIDField As New PayItemReferencePayItemPayItemID()

        Private groupIdField As String

        ''' <summary>
        ''' Created up front because Clone writes into the copy's GroupCode members without creating
        ''' it.
        ''' </summary>
        Private groupCodeField As New GroupCodeItem

        Private specBookVersionField As String = ""

        Private payItemDescriptionField As String

        Private unitOfMeasureField As New AECPayItems.PayItem.PayItemReferencePayItemUnitOfMeasure()

        Private lumpSumField As String


        ''' <summary>
        ''' ID and unit objects are rebuilt so the copy does not share them with the original. Group
        ''' code values are copied into the copy's own GroupCodeItem. Index, Found and Tag are not
        ''' copied, so the copy starts with their defaults.
        ''' </summary>
        Public Function Clone() As PayItem
            Dim copy As PayItem = New PayItem
            With copy
                .PayItemID = New PayItemReferencePayItemPayItemID
                ' Going through the setter normalizes the ID again.
                .PayItemID.ID = PayItemID.ID
                .PayItemID.Type = PayItemID.Type
                .GroupId = GroupId
                .GroupCode.Name = GroupCode.Name
                .GroupCode.Code = GroupCode.Code
                .GroupCode.Source = GroupCode.Source
                .GroupCode.Matches = GroupCode.Matches
                .SpecBookVersion = SpecBookVersion
                .PayItemDescription = PayItemDescription
                .UnitOfMeasure = New AECPayItems.PayItem.PayItemReferencePayItemUnitOfMeasure()
                .UnitOfMeasure.units = Me.UnitOfMeasure.units
                .LumpSum = LumpSum
                .SupplementalDescriptionRequired = SupplementalDescriptionRequired
                .ComputeMethod = ComputeMethod
                .ComputeMethodDescription = ComputeMethodDescription
                ' These three fields are copied directly because quantity factor and round-up have
                ' no properties.
                .quantityFactorField = quantityFactorField
                .roundingField = roundingField
                .roundUpField = roundUpField
                ' A Nothing group stays Nothing in the copy; a group with a Nothing array becomes
                ' an empty new group through the If fallback.
                If Not Me.AdhocGroup Is Nothing Then
                    .adhocs = New AdhocGroup()
                    For Each adhoc As GEOPayItems.PayItem.AdhocClass In If(AdhocGroup.Adhocs, New GEOPayItems.PayItem.AdhocClass() {})
                        ' AddAdhoc stores the same entry objects, so adhoc and composite entries
                        ' are shared between original and copy; only their containers are new.
                        .AdhocGroup.AddAdhoc(adhoc)
                    Next
                End If
                If Not Me.CompositeGroup Is Nothing Then
                    .composites = New CompositeGroup()
                    For Each composite As CompositeGroup.CompositePayitemItem In If(CompositeGroup.CompositePayitems, New CompositeGroup.CompositePayitemItem() {})
                        .CompositeGroup.AddCompositeItem(composite)
                    Next
                End If

            End With
            Return copy
        End Function
        ''' <summary>
        ''' These three fields have no serialized property (Rounding is XmlIgnore), so they live
        ''' only in memory and through Clone.
        ''' </summary>
        Private quantityFactorField As String
        Private roundingField As String
        Private roundUpField As String

        ''' <summary>
        ''' Runtime-only position value, excluded from the XML.
        ''' </summary>
        <XmlIgnore()>
        Public Property Index() As String
            Get
                Return _index
            End Get
            Set(ByVal value As String)
                _index = value
            End Set
        End Property
        Private _index As String

        ''' <summary>
        ''' Returns the ID so string conversions of an item show that ID.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return PayItemID.ID
        End Function

        ''' <summary>
        ''' Serializes this single item with PayItem as the root; errors are only shown in a message
        ''' box and nothing tells the caller whether it succeeded.
        ''' </summary>
        Public Sub Write(fn As String)
            Try
                Dim OutStream As New System.IO.StreamWriter(fn, False)
                Try
                    Dim serializer As XmlSerializer = New XmlSerializer(GetType(PayItem))
                    serializer.Serialize(OutStream, Me)
                Catch ex As Exception
                    MsgBox("Failed to open stream for data. " & "Reason: " & ex.Message)
                Finally
                    ' Closes the writer whether or not Serialize threw.
                    OutStream.Close()
                End Try
            Catch ex As Exception
                MsgBox("Failed to serialize data. " & "Reason: " & ex.Message)
            End Try
        End Sub

        <System.Xml.Serialization.XmlElementAttribute("PayItemID", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property PayItemID() As PayItemReferencePayItemPayItemID
            Get
                Return Me.payItemIDField
            End Get
            Set(ByVal value As PayItemReferencePayItemPayItemID)
                Me.payItemIDField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("GroupId", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property GroupId() As String
            Get
                Return Me.groupIdField
            End Get
            Set(ByVal value As String)
                Me.groupIdField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the group code out of the file; only GroupId is saved.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property GroupCode() As GroupCodeItem
            Get
                Return Me.groupCodeField
            End Get
            Set(ByVal value As GroupCodeItem)
                Me.groupCodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property SpecBookVersion() As String
            Get
                Return Me.specBookVersionField
            End Get
            Set(ByVal value As String)
                Me.specBookVersionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property PayItemDescription() As String
            Get
                Return Me.payItemDescriptionField
            End Get
            Set(ByVal value As String)
                Me.payItemDescriptionField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("UnitOfMeasure", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property UnitOfMeasure() As PayItemReferencePayItemUnitOfMeasure
            Get
                Return Me.unitOfMeasureField
            End Get
            Set(ByVal value As PayItemReferencePayItemUnitOfMeasure)
                Me.unitOfMeasureField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore overrides the XmlElement attribute, so LumpSum is neither read nor written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        <XmlIgnore()>
        Public Property LumpSum() As String
            Get
                Return Me.lumpSumField
            End Get
            Set(ByVal value As String)
                Me.lumpSumField = value
            End Set
        End Property
        ''' <summary>
        ''' Runtime flag, excluded from the XML.
        ''' </summary>
        <XmlIgnore()>
        Public Property Found() As Boolean
            Get
                Return Me.foundField
            End Get
            Set(ByVal value As Boolean)
                Me.foundField = value
            End Set
        End Property
        Private foundField As Boolean = False
        ''' <summary>
        ''' Removes every space and uppercases, for example "a 1" becomes "A1"; this is stricter
        ''' than Equals, which only trims the ends.
        ''' </summary>
        Public ReadOnly Property Key() As String
            Get
                Return PayItemID.ID.Replace(" ", "").ToUpper
            End Get
        End Property
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property SupplementalDescriptionRequired() As String
            Get
                Return Me.supplementalDescriptionRequiredField
            End Get
            Set(ByVal value As String)
                Me.supplementalDescriptionRequiredField = value
            End Set
        End Property

        Private supplementalDescriptionRequiredField As String
        ''' <summary>
        ''' Not serialized; SearchForPayItem returns its value cast to TreeNode.
        ''' </summary>
        <XmlIgnore()>
        Public Property Tag() As Object
            Get
                Return newTag
            End Get
            Set(ByVal value As Object)
                newTag = value
            End Set
        End Property
        Private newTag As Object

        <System.Xml.Serialization.XmlElementAttribute("ComputeMethod")> _
        Public Property ComputeMethod() As String
            Get
                Return Me.computeMethodField
            End Get
            Set(ByVal value As String)
                Me.computeMethodField = value
            End Set
        End Property

        Private computeMethodField As String

        <System.Xml.Serialization.XmlElementAttribute("ComputeMethodDescription")> _
        Public Property ComputeMethodDescription() As String
            Get
                Return Me.computeMethodDescriptionField
            End Get
            Set(ByVal value As String)
                Me.computeMethodDescriptionField = value
            End Set
        End Property

        Private computeMethodDescriptionField As String

        ''' <summary>
        ''' Ignored by the serializer despite its element name.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Rounding")>
        <XmlIgnore()>
        Public Property Rounding() As String
            Get
                Return Me.roundingField
            End Get
            Set(ByVal value As String)
                Me.roundingField = value
            End Set
        End Property


        ''' <summary>
        ''' IsNullable False means a Nothing group is simply left out of the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Adhocs", IsNullable:=False)> _
        Public Property AdhocGroup() As AdhocGroup
            Get
                Return Me.adhocs
            End Get
            Set(ByVal value As AdhocGroup)
                Me.adhocs = value
            End Set
        End Property
        <System.Xml.Serialization.XmlElementAttribute("CompositeItems")> _
        Public Property CompositeGroup() As CompositeGroup
            Get
                Return Me.composites
            End Get
            Set(ByVal value As CompositeGroup)
                Me.composites = value
            End Set
        End Property
        Private adhocs As AdhocGroup
        Private composites As CompositeGroup

        ''' <summary>
        ''' ID and type of a pay item; new instances default the type to "SpecBook".
        ''' </summary>
        <Serializable(), _
    System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
        Public Class PayItemReferencePayItemPayItemID
            Private idField As String

            Private typeField As String = "SpecBook"

            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
            Public Property ID() As String
                Get
                    Return idField
                End Get
                Set(ByVal Value As String)
                    ' Every assignment, including by the deserializer, stores the normalized form,
                    ' so stored IDs are always normalized.
                    idField = PayitemNormalize.NormalizePayItem.Normalize(Value)
                End Set
            End Property

            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
            Public Property Type() As String
                Get
                    Return Me.typeField
                End Get
                Set(ByVal value As String)
                    Me.typeField = value
                End Set
            End Property
        End Class


        <Serializable(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
        Public Class PayItemReferencePayItemUnitOfMeasure
            Private unitsField As String

            ''' <summary>
            ''' Written as an XML attribute on UnitOfMeasure, not as a child element.
            ''' </summary>
            <System.Xml.Serialization.XmlAttributeAttribute()> _
            Public Property units() As String
                Get
                    Return Me.unitsField
                End Get
                Set(ByVal value As String)
                    Me.unitsField = value
                End Set
            End Property
        End Class
    End Class
    ''' <summary>
    ''' Array wrapper for adhoc entries, grown one slot at a time like AECPayItems.Items.
    ''' </summary>
    Public Class AdhocGroup
        Private adhocsField() As GEOPayItems.PayItem.AdhocClass

        <System.Xml.Serialization.XmlElementAttribute("Adhoc")> _
        Public Property Adhocs() As GEOPayItems.PayItem.AdhocClass()
            Get
                Return Me.adhocsField
            End Get
            Set(ByVal value As GEOPayItems.PayItem.AdhocClass())
                Me.adhocsField = value
            End Set
        End Property
        Private Function Count() As Integer
            If Adhocs Is Nothing Then
                Return 0
            Else
                Return Adhocs.Count
            End If
        End Function
        Sub AddAdhoc(value As GEOPayItems.PayItem.AdhocClass)
            ' Same grow-by-one step as AddItem: the new upper bound equals the old count.
            ReDim Preserve Adhocs(Count())
            Adhocs(Count() - 1) = value
        End Sub
    End Class
    ''' <summary>
    ''' Wrapper for composite entries; Count reads the field directly, with Nothing counted as zero.
    ''' </summary>
    Public Class CompositeGroup
        Private CompositePayitemField() As CompositePayitemItem
        <System.Xml.Serialization.XmlElementAttribute("CompositeItem")> _
        Public Property CompositePayitems() As CompositePayitemItem()
            Get
                Return Me.CompositePayitemField
            End Get
            Set(ByVal value As CompositePayitemItem())
                Me.CompositePayitemField = value
            End Set
        End Property
        Private Function Count() As Integer
            If CompositePayitemField Is Nothing Then
                Return 0
            Else
                Return CompositePayitemField.Count
            End If
        End Function
        Sub AddCompositeItem(value As CompositePayitemItem)
            ' Grows the array by one and places the value in the new last slot.
            ReDim Preserve CompositePayitemField(Count())
            CompositePayitemField(Count() - 1) = value
        End Sub
        ''' <summary>
        ''' Each composite entry's four values are stored as XML attributes of one CompositeItem
        ''' element.
        ''' </summary>
        Public Class CompositePayitemItem
            <XmlAttribute("Name")>
            Public Property Name As String
                Get
                    Return _Name
                End Get
                Set(value As String)
                    _Name = value
                End Set
            End Property
            Private _Name As String
            <XmlAttribute("Units")>
            Public Property Units As String
                Get
                    Return _Units
                End Get
                Set(value As String)
                    _Units = value
                End Set
            End Property
            Private _Units As String
            <XmlAttribute("Description")>
            Public Property Description As String
                Get
                    Return _Description
                End Get
                Set(value As String)
                    _Description = value
                End Set
            End Property
            Private _Description As String
            <XmlAttribute("Value")>
            Public Property Value As String
                Get
                    Return _Value
                End Get
                Set(value As String)
                    _Value = value
                End Set
            End Property
            Private _Value As String

        End Class
    End Class
End Class
