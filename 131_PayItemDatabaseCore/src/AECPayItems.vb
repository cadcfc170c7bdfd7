' The AECMERGE pay-item reference (root PayItemReference), built once for the libraries from
' 093_EntityManager/src/EntityManagerCore/AECPayItems.vb.
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Root element PayItemReference with no namespace. Each child PayItem element becomes one entry in
''' Items.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:=""), _
 System.Xml.Serialization.XmlRootAttribute("PayItemReference", [Namespace]:="", IsNullable:=False)> _
Public Class AECPayItems
    Private itemsField() As PayItem

    <System.Xml.Serialization.XmlElementAttribute("PayItem", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Items() As PayItem()
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As PayItem())
            Me.itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Items stays Nothing until the first add or a read that finds PayItem elements, so this
    ''' returns 0 instead of failing.
    ''' </summary>
    Public Function Count() As Integer

        If (Items Is Nothing) Then Return 0
        Return Items.Count

    End Function

    Public Sub AddItem(ByVal value As PayItem)

        ' Count is read before the resize, so the new upper bound is the old length and one empty
        ' slot opens at the end. With 2 items, ReDim Items(2) gives 3 slots. Count then reads 3,
        ' so the next line fills index 2.
        ReDim Preserve Items(Count)
        Items(Count - 1) = value

    End Sub

    ''' <summary>
    ''' Returns Nothing when the file cannot be opened or parsed. The error is shown in a message
    ''' box rather than thrown, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function Read(ByVal fn As String) As AECPayItems

        Try
            'Pass the filestream to the StreamReader()constructor
            Dim oSR = New StreamReader(fn)
            'Create an instance of the XmlSerializer specifying type and namespace.
            Dim oXml = New Xml.Serialization.XmlSerializer(GetType(AECPayItems))
            Try
                'Call the Deserialize method and cast to the object type.
                Return CType(oXml.Deserialize(New NamespaceIgnore(oSR)), AECPayItems)
            Catch ex As Exception
                MsgBox("Failed to stream data. Reason: " & ex.Message)
            Finally
                ' Closes the reader whether or not deserializing succeeded. Failures opening the
                ' file land in the outer Catch.
                oSR.Close()
            End Try
        Catch ex As Exception
            MsgBox("Failed to deserialize data. Reason: " & ex.Message)
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Overwrites any existing file. Errors are shown in a message box and not rethrown, so the
    ''' caller cannot tell whether the write succeeded.
    ''' </summary>
    Public Sub Write(fn As String)

        Try
            'Pass the filestream to the StreamWriter()constructor
            Dim oSW = New StreamWriter(fn, False) ' Do not Append
            Try
                'Create an instance of the XmlSerializer specifying type and namespace.
                Dim oXml = New Xml.Serialization.XmlSerializer(GetType(AECPayItems))
                'Serialize to stream
                oXml.Serialize(oSW, Me)
            Catch ex As Exception
                MsgBox("Failed to serialize data. Reason: " & ex.Message)
            Finally
                oSW.Close()
            End Try
        Catch ex As Exception
            MsgBox("Failed to open stream for data. Reason: " & ex.Message)
        End Try

    End Sub

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
    Public Class PayItem

        Private payItemIDField As PayItemReferencePayItemPayItemID = New PayItemReferencePayItemPayItemID()

        Private groupIdField As String

        Private groupCodeField As GroupCodeItem = New GroupCodeItem()

        Private specBookVersionField As String = ""

        Private payItemDescriptionField As String

        Private unitOfMeasureField As PayItemReferencePayItemUnitOfMeasure = New PayItemReferencePayItemUnitOfMeasure()

        Private lumpSumField As String

        Private foundField As Boolean = False

        Private supplementalDescriptionRequiredField As String

        Private computeMethodField As String

        Private computeMethodDescriptionField As String

        Private quantityFactorField As String

        Private roundingField As String

        Private roundUpField As String

        Private adhocs As AdhocGroup

        Private composites As CompositeGroup
        ''' <summary>
        ''' Builds a separate PayItem and new holder objects for ID, unit of measure and group code.
        ''' Found is not copied, so the clone starts with Found False.
        ''' </summary>
        Public Function Clone() As PayItem
            Dim payItem As New PayItem
            With payItem
                ' Assigning ID runs the ID setter's normalization again on the already normalized
                ' value. Type then overwrites the "SpecBook" default.
                .PayItemID = New PayItemReferencePayItemPayItemID
                .PayItemID.ID = PayItemID.ID
                .PayItemID.Type = PayItemID.Type
                .GroupId = GroupId
                ' The new item already holds its own default GroupCodeItem, so its members are
                ' filled in rather than the instance being shared.
                .GroupCode.Name = GroupCode.Name
                .GroupCode.Code = GroupCode.Code
                .GroupCode.Source = GroupCode.Source
                .GroupCode.Matches = GroupCode.Matches
                .SpecBookVersion = SpecBookVersion
                .PayItemDescription = PayItemDescription
                .UnitOfMeasure = New PayItemReferencePayItemUnitOfMeasure
                .UnitOfMeasure.units = UnitOfMeasure.units
                .LumpSum = LumpSum
                .SupplementalDescriptionRequired = SupplementalDescriptionRequired
                .ComputeMethod = ComputeMethod
                .ComputeMethodDescription = ComputeMethodDescription
                ' QuantityFactor has no public property. It is never written to XML and is carried
                ' over only here, straight from the field.
                .quantityFactorField = quantityFactorField
                .roundingField = roundingField
                .roundUpField = roundUpField


                ' The clone gets its own arrays, but the adhoc and composite entries are added as
                ' they are. A clone keeps Nothing where the source had no group.
                If Not AdhocGroup Is Nothing Then
                    .adhocs = New AdhocGroup
                    For Each item In If(AdhocGroup.Adhocs, New GEOPayItems.PayItem.AdhocClass() {})
                        .AdhocGroup.AddAdhoc(item)
                    Next
                End If

                If Not CompositeGroup Is Nothing Then
                    .composites = New CompositeGroup
                    For Each item In If(CompositeGroup.CompositePayitems, New CompositeGroup.CompositePayitemItem() {})
                        .CompositeGroup.AddCompositeItem(item)
                    Next
                End If

            End With
            Return payItem
        End Function

        ''' <summary>
        ''' Returns Nothing if no ID has been assigned.
        ''' </summary>
        Public Overrides Function ToString() As String

            Return PayItemID.ID

        End Function

        ''' <summary>
        ''' Writes this single item as its own XML document and overwrites the file. Errors only
        ''' reach a message box.
        ''' </summary>
        Public Sub Write(ByVal fn As String)

            Try
                'Pass the filestream to the StreamWriter()constructor
                Dim oSW = New StreamWriter(fn, False) ' Do not Append
                Try
                    'Create an instance of the XmlSerializer specifying type and namespace.
                    Dim oXml = New Xml.Serialization.XmlSerializer(GetType(PayItem))
                    'Serialize to stream
                    oXml.Serialize(oSW, Me)
                Catch ex As Exception
                    MsgBox("Failed to open stream for data. Reason: " & ex.Message)
                Finally
                    oSW.Close()
                End Try
            Catch ex As Exception
                MsgBox("Failed to serialize data. Reason: " & ex.Message)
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
        ''' Not part of the XML. After a read this holds the default GroupCodeItem created by the
        ''' field initializer.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property GroupCode() As GroupCodeItem
            Get
                Return Me.groupCodeField
            End Get
            Set(ByVal value As GroupCodeItem)
                Me.groupCodeField = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to "", so it is written as an empty element rather than left out when never
        ''' set.
        ''' </summary>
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
        ''' XmlIgnore keeps this out of the XML even though an element attribute is also present.
        ''' The value lives only in memory and in clones.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
        Public Property LumpSum() As String
            Get
                Return Me.lumpSumField
            End Get
            Set(ByVal value As String)
                Me.lumpSumField = value
            End Set
        End Property

        ''' <summary>
        ''' Not part of the XML. Starts False on every newly read or cloned item.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property Found() As Boolean
            Get
                Return Me.foundField
            End Get
            Set(ByVal value As Boolean)
                Me.foundField = value
            End Set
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

        'Compute Method
        <System.Xml.Serialization.XmlElementAttribute("ComputeMethod")> _
        Public Property ComputeMethod() As String
            Get
                Return computeMethodField
            End Get
            Set(ByVal value As String)
                computeMethodField = value
            End Set
        End Property

        'Compute Method Description
        <System.Xml.Serialization.XmlElementAttribute("ComputeMethodDescription")> _
        Public Property ComputeMethodDescription() As String
            Get
                Return computeMethodDescriptionField
            End Get
            Set(ByVal value As String)
                computeMethodDescriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' Ignored by the serializer like LumpSum. Kept in memory and copied by Clone.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        <System.Xml.Serialization.XmlElementAttribute("Rounding")> _
        Public Property Rounding() As String
            Get
                Return roundingField
            End Get
            Set(ByVal value As String)
                roundingField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        <System.Xml.Serialization.XmlElementAttribute("RoundUp")> _
        Public Property RoundUp() As String
            Get
                Return roundUpField
            End Get
            Set(ByVal value As String)
                roundUpField = value
            End Set
        End Property

        'Adhocs
        <System.Xml.Serialization.XmlElementAttribute("Adhocs", IsNullable:=False)> _
        Public Property AdhocGroup() As AdhocGroup
            Get
                Return adhocs
            End Get
            Set(value As AdhocGroup)
                adhocs = value
            End Set
        End Property

        'Composite items
        <System.Xml.Serialization.XmlElementAttribute("CompositeItems")> _
        Public Property CompositeGroup() As CompositeGroup
            Get
                Return composites
            End Get
            Set(value As CompositeGroup)
                composites = value
            End Set
        End Property


        <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
         System.SerializableAttribute(), _
         System.ComponentModel.DesignerCategoryAttribute("code"), _
         System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
        Public Class PayItemReferencePayItemPayItemID
            Private idField As String
            ''' <summary>
            ''' Kept as "SpecBook" when the XML has no Type element or the value is never assigned.
            ''' </summary>
            Private typeField As String = "SpecBook"

            <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
            Public Property ID() As String
                Get
                    Return Me.idField
                End Get
                Set(ByVal value As String)
                    ' Every value assigned, including during deserialization, is passed through
                    ' Normalize. The stored ID may therefore differ from the text in the file.
                    Me.idField = PayitemNormalizeCore.NormalizePayItem.Normalize(value)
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

        <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
         System.SerializableAttribute(), _
         System.ComponentModel.DesignerCategoryAttribute("code"), _
         System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
        Public Class PayItemReferencePayItemUnitOfMeasure

            Private unitsField As String

            ''' <summary>
            ''' Written as a units attribute on the UnitOfMeasure element, not as a child element.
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

        ''' <summary>
        ''' Used for matching. "ab 12" becomes "AB12". Fails if ID is Nothing. Being read-only, it
        ''' is not serialized.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return Me.PayItemID.ID.Replace(" ", "").ToUpper
            End Get
        End Property

    End Class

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

            If (Adhocs Is Nothing) Then Return 0
            Return Adhocs.Count

        End Function

        Public Sub AddAdhoc(ByVal value As GEOPayItems.PayItem.AdhocClass)

            ' Same resize pattern as AddItem. Count is taken before the resize, so the new last
            ' index is the old length.
            ReDim Preserve Adhocs(Count)
            Adhocs(Count - 1) = value

        End Sub

    End Class

    'CompositeGroup object used during serialization/deserialization of xml
    Public Class CompositeGroup

        Private CompositePayitemField() As CompositePayitemItem

        Private Function Count() As Integer

            If (CompositePayitems Is Nothing) Then
                Return 0
            End If
            Return CompositePayitems.Count

        End Function

        Public Sub AddCompositeItem(ByVal value As CompositePayitemItem)

            ' Count is evaluated before ReDim, so one slot is appended. The next line's Count sees
            ' the new length.
            ReDim Preserve CompositePayitems(Count)
            CompositePayitems(Count - 1) = value

        End Sub
        <Xml.Serialization.XmlElement("CompositeItem")>
        Public Property CompositePayitems() As CompositePayitemItem()
            Get
                Return CompositePayitemField
            End Get
            Set(ByVal value() As CompositePayitemItem)
                CompositePayitemField = value
            End Set
        End Property

        ''' <summary>
        ''' All four values are XML attributes of a CompositeItem element and are kept as text,
        ''' including Value.
        ''' </summary>
        Public Class CompositePayitemItem

            Private _Name As String
            Private _Units As String
            Private _Description As String
            Private _Value As String
            <System.Xml.Serialization.XmlAttribute("Name")>
            Public Property Name() As String
                Get
                    Return _Name
                End Get
                Set(ByVal value As String)
                    _Name = value
                End Set
            End Property
            <System.Xml.Serialization.XmlAttribute("Units")>
            Public Property Units() As String
                Get
                    Return _Units
                End Get
                Set(ByVal value As String)
                    _Units = value
                End Set
            End Property
            <System.Xml.Serialization.XmlAttribute("Description")>
            Public Property Description() As String
                Get
                    Return _Description
                End Get
                Set(ByVal value As String)
                    _Description = value
                End Set
            End Property
            <System.Xml.Serialization.XmlAttribute("Value")>
            Public Property Value() As String
                Get
                    Return _Value
                End Get
                Set(ByVal value As String)
                    _Value = value
                End Set
            End Property
        End Class

    End Class
End Class

