' Defines data classes that XmlSerializer maps onto survey XML. They cover target setups,
' backsights and raw observations with their target points and offsets. They also cover plan
' feature groups, whose CoordGeom holds an ordered mix of Line, Curve, Chain, IrregularLine and
' Spiral elements. Almost every value is kept as the raw attribute or text string, so numbers,
' angles and timestamps pass through reading and writing unparsed and unchecked. Several
' containers grow their arrays one slot at a time through AddFeature or AddChain, using a private
' Count helper that treats a missing array as empty. NamespaceIgnore and XTWFND wrap the reader
' and writer given to the serializer, so namespaces are stripped on input and output is indented
' without an XML declaration.
Option Explicit On
Imports System.Xml.Serialization
''' <summary>
''' Holds the id, targetHeight and prismConstant attributes of one target setup as strings.
''' AnonymousType with no namespace means the XML element name comes from the property that refers
''' to the class, not from the class name. DebuggerStepThrough makes the debugger step over these
''' accessors, and Serializable also allows runtime serialization outside XML. These attributes are
''' repeated on every class below.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class TargetSetup
    
    Private idField As String
    
    Private targetHeightField As String
    
    Private prismConstantField As String
    
    ''' <summary>
    ''' Properties marked XmlAttribute are read and written as XML attributes named exactly like the
    ''' property, including its lower-case spelling. Renaming a property therefore changes the XML
    ''' it accepts and produces. A property left at Nothing is omitted from the output rather than
    ''' written as an empty attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set
            Me.idField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetHeight() As String
        Get
            Return Me.targetHeightField
        End Get
        Set
            Me.targetHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property prismConstant() As String
        Get
            Return Me.prismConstantField
        End Get
        Set
            Me.prismConstantField = value
        End Set
    End Property
End Class

''' <summary>
''' One backsight: a list of BacksightPoint children plus azimuth, targetHeight, circle and setupID
''' attributes. setupID is a plain string, and nothing here checks that it names an existing setup.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class Backsight
    
    ''' <summary>
    ''' Stays Nothing when the element has no BacksightPoint children, so callers must test for
    ''' Nothing before reading Length or indexing.
    ''' </summary>
    Private backsightPointField() As BacksightPoint
    
    Private azimuthField As String
    
    Private targetHeightField As String
    
    Private circleField As String
    
    Private setupIDField As String
    
    ''' <summary>
    ''' Each array entry becomes one repeated BacksightPoint element directly under Backsight, with
    ''' no wrapping list element. IsNullable makes a Nothing entry write as an empty element marked
    ''' xsi:nil instead of being skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("BacksightPoint", IsNullable:=true)>  _
    Public Property BacksightPoint() As BacksightPoint()
        Get
            Return Me.backsightPointField
        End Get
        Set
            Me.backsightPointField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property azimuth() As String
        Get
            Return Me.azimuthField
        End Get
        Set
            Me.azimuthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetHeight() As String
        Get
            Return Me.targetHeightField
        End Get
        Set
            Me.targetHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property circle() As String
        Get
            Return Me.circleField
        End Get
        Set
            Me.circleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property setupID() As String
        Get
            Return Me.setupIDField
        End Get
        Set
            Me.setupIDField = value
        End Set
    End Property
End Class

''' <summary>
''' A point reference whose element text is kept in Value, alongside name, pntRef, timeStamp and
''' role attributes. timeStamp is stored as text and is not parsed into a date here.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class BacksightPoint
    
    Private nameField As String
    
    Private pntRefField As String
    
    Private timeStampField As String
    
    Private roleField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property pntRef() As String
        Get
            Return Me.pntRefField
        End Get
        Set
            Me.pntRefField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property timeStamp() As String
        Get
            Return Me.timeStampField
        End Get
        Set
            Me.timeStampField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property role() As String
        Get
            Return Me.roleField
        End Get
        Set
            Me.roleField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlText binds the element's inner text to Value. The attributes and the text are
    ''' independent, and either may be Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' One raw instrument measurement, with TargetPoint, OffsetVals and Feature children and attribute
''' strings for identifiers, angles and distances. Values such as horizDistance are stored exactly
''' as given. They are not computed from slopeDistance and zenithAngle here, so nothing keeps them
''' consistent.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class RawObservation
    
    ''' <summary>
    ''' All three child arrays stay Nothing when their elements are absent. RawObservation has no
    ''' Add helper, so callers build and assign whole arrays.
    ''' </summary>
    Private targetPointField() As TargetPoint
    
    Private offsetValsField() As OffsetVals
    
    Private featureField() As Feature
    
    Private setupIDField As String
    
    Private targetSetupIDField As String
    
    Private purposeField As String
    
    Private targetHeightField As String
    
    Private horizAngleField As String
    
    Private slopeDistanceField As String
    
    Private zenithAngleField As String
    
    Private horizDistanceField As String
    
    Private azimuthField As String
    
    Private directFaceField As String
    
    Private timeStampField As String
    
    ''' <summary>
    ''' IsNullable lets a Nothing entry in TargetPoint be written as a nil-marked TargetPoint
    ''' element, keeping its position in the sequence.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TargetPoint", IsNullable:=true)>  _
    Public Property TargetPoint() As TargetPoint()
        Get
            Return Me.targetPointField
        End Get
        Set
            Me.targetPointField = value
        End Set
    End Property
    
    ''' <summary>
    ''' OffsetVals is not marked nullable, so a Nothing entry in this array is left out of the
    ''' output.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("OffsetVals")>  _
    Public Property OffsetVals() As OffsetVals()
        Get
            Return Me.offsetValsField
        End Get
        Set
            Me.offsetValsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Repeated Feature children of the observation, written in array order after the TargetPoint
    ''' and OffsetVals elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
    Public Property Feature() As Feature()
        Get
            Return Me.featureField
        End Get
        Set
            Me.featureField = value
        End Set
    End Property
    
    ''' <summary>
    ''' setupID and targetSetupID are free strings that link the observation to setups by id.
    ''' Nothing in this class resolves or validates them.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property setupID() As String
        Get
            Return Me.setupIDField
        End Get
        Set
            Me.setupIDField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetSetupID() As String
        Get
            Return Me.targetSetupIDField
        End Get
        Set
            Me.targetSetupIDField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property purpose() As String
        Get
            Return Me.purposeField
        End Get
        Set
            Me.purposeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetHeight() As String
        Get
            Return Me.targetHeightField
        End Get
        Set
            Me.targetHeightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property horizAngle() As String
        Get
            Return Me.horizAngleField
        End Get
        Set
            Me.horizAngleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property slopeDistance() As String
        Get
            Return Me.slopeDistanceField
        End Get
        Set
            Me.slopeDistanceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property zenithAngle() As String
        Get
            Return Me.zenithAngleField
        End Get
        Set
            Me.zenithAngleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property horizDistance() As String
        Get
            Return Me.horizDistanceField
        End Get
        Set
            Me.horizDistanceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property azimuth() As String
        Get
            Return Me.azimuthField
        End Get
        Set
            Me.azimuthField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property directFace() As String
        Get
            Return Me.directFaceField
        End Get
        Set
            Me.directFaceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property timeStamp() As String
        Get
            Return Me.timeStampField
        End Get
        Set
            Me.timeStampField = value
        End Set
    End Property
End Class

''' <summary>
''' A target point like BacksightPoint, but with extra per-axis standard errors and desc and code
''' attributes. Because every value is a string, a figure such as 0.005 is written back with exactly
''' the same digits it was read with.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class TargetPoint
    
    Private nameField As String
    
    Private pntRefField As String
    
    Private timeStampField As String
    
    Private roleField As String
    
    Private northingStdErrorField As String
    
    Private eastingStdErrorField As String
    
    Private elevationStdErrorField As String
    
    Private descField As String
    
    Private codeField As String
    
    Private valueField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property pntRef() As String
        Get
            Return Me.pntRefField
        End Get
        Set
            Me.pntRefField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property timeStamp() As String
        Get
            Return Me.timeStampField
        End Get
        Set
            Me.timeStampField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property role() As String
        Get
            Return Me.roleField
        End Get
        Set
            Me.roleField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The standard errors are separate strings for northing, easting and elevation, and any of
    ''' them may be absent independently.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property northingStdError() As String
        Get
            Return Me.northingStdErrorField
        End Get
        Set
            Me.northingStdErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property eastingStdError() As String
        Get
            Return Me.eastingStdErrorField
        End Get
        Set
            Me.eastingStdErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property elevationStdError() As String
        Get
            Return Me.elevationStdErrorField
        End Get
        Set
            Me.elevationStdErrorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set
            Me.descField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property code() As String
        Get
            Return Me.codeField
        End Get
        Set
            Me.codeField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Inner text of the TargetPoint element, kept separately from all attributes, in the same way
    ''' as BacksightPoint.Value.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Three offset attributes kept as strings. Any that is Nothing is omitted from the output, and
''' reading a missing attribute leaves its property Nothing.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class OffsetVals
    
    Private offsetInOutField As String
    
    Private offsetLeftRightField As String
    
    Private offsetUpDownField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property offsetInOut() As String
        Get
            Return Me.offsetInOutField
        End Get
        Set
            Me.offsetInOutField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property offsetLeftRight() As String
        Get
            Return Me.offsetLeftRightField
        End Get
        Set
            Me.offsetLeftRightField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property offsetUpDown() As String
        Get
            Return Me.offsetUpDownField
        End Get
        Set
            Me.offsetUpDownField = value
        End Set
    End Property
End Class

''' <summary>
''' A named group of PlanFeature children plus three runtime-only settings. Only name, desc and the
''' PlanFeature elements reach the XML.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class PlanFeatures
    
    Private nameField As String
    
    Private descField As String
    
    ''' <summary>
    ''' lockedField and sourceField start False and are marked XmlIgnore through their properties.
    ''' Deserialization never restores them, so a freshly read group is unlocked and not a source
    ''' until code sets them.
    ''' </summary>
    Private lockedField As Boolean = False
    
    Private sourceField As Boolean = False
    
    ''' <summary>
    ''' Like the two flags, groupTypeField is not serialized, so it is Nothing after a group is read
    ''' from XML.
    ''' </summary>
    Private groupTypeField As String
    
    Private planFeatureField() As PlanFeature
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set
            Me.descField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Repeated PlanFeature elements directly under the group, in array order. The array is Nothing
    ''' when the group has none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PlanFeature")>  _
    Public Property PlanFeature() As PlanFeature()
        Get
            Return Me.planFeatureField
        End Get
        Set
            Me.planFeatureField = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the length of the array passed in, or 0 for Nothing. Length is read late-bound
    ''' through Object, so an argument that is not an array fails at run time.
    ''' </summary>
    Private Function Count(obj As Object) As Integer
        Return If(obj Is Nothing, 0, obj.Length)
    End Function
    
    ''' <summary>
    ''' Grows PlanFeature by one slot, stores value in the new last slot and returns it. The ReDim
    ''' reads the current array through the property getter, copies it into an array one slot longer
    ''' and assigns that back through the setter. Example: starting from Nothing, Count is 0, ReDim
    ''' Preserve PlanFeature(0) makes a one-slot array, and value lands at index 0. With three
    ''' features already present, value lands at index 3. Each call copies the whole array.
    ''' </summary>
    Public Function AddFeature(ByVal value As PlanFeature)
        ' The upper bound given to ReDim equals the old count, so the new length is the old count
        ' plus one.
        ReDim Preserve Me.PlanFeature(Count(Me.PlanFeature))
        ' Count is read again after the ReDim, so Count minus one now indexes the fresh empty
        ' slot.
        Me.PlanFeature(Count(Me.PlanFeature) - 1) = value
        ' Returns the stored element rather than the argument; the two are the same reference.
        Return Me.PlanFeature(Count(Me.PlanFeature) - 1)
    End Function
    
    ''' <summary>
    ''' XmlIgnore keeps these settings out of both reading and writing, which is why they lack
    ''' attribute or element names.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property isLocked() As Boolean
        Get
            Return Me.lockedField
        End Get
        Set
            Me.lockedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property isSource() As Boolean
        Get
            Return Me.sourceField
        End Get
        Set
            Me.sourceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property GroupType() As String
        Get
            Return Me.groupTypeField
        End Get
        Set
            Me.groupTypeField = value
        End Set
    End Property
End Class

''' <summary>
''' One named plan feature, made of optional FieldNote text, a single CoordGeom, Feature children
''' and name, desc, code and state attributes. Its desc setter also splits the text into DS and CM.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class PlanFeature
    
    Private nameField As String
    
    Private descField As String
    
    Private fieldNoteField As String
    
    Private coordGeomField As CoordGeom
    
    Private stateField As String
    
    ''' <summary>
    ''' First tab-separated part of desc. It changes only when the desc setter runs and is Nothing
    ''' until desc is first assigned.
    ''' </summary>
    Private _ds As String
    
    ''' <summary>
    ''' Second tab-separated part of desc, or empty when desc has no tab. It is Nothing until desc
    ''' is first assigned.
    ''' </summary>
    Private _cm As String
    
    Private codeField As String
    
    Private featureField() As Feature
    
    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create instances while reading.
    ''' Because another constructor is declared, this one must be written out explicitly.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    
    ''' <summary>
    ''' Sets only name through its property; desc, DS and CM stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Name As String)
        MyBase.New()
        Me.name = Name
    End Sub
    
    ''' <summary>
    ''' FieldNote has no XML attribute, so it is written as a child element named FieldNote whose
    ''' text is the note.
    ''' </summary>
    Public Property FieldNote() As String
        Get
            Return Me.fieldNoteField
        End Get
        Set
            Me.fieldNoteField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Single CoordGeom child. When it is Nothing the element is simply absent and no geometry is
    ''' written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CoordGeom")>  _
    Public Property CoordGeom() As CoordGeom
        Get
            Return Me.coordGeomField
        End Get
        Set
            Me.coordGeomField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Stored and serialized as the full string. Only DS and CM see the split parts, so reading
    ''' desc back returns the original tab-joined text.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set
            Me.descField = value
            ' The fallbacks are set before the split. If the split throws, DS keeps the whole text
            ' and CM stays empty.
            _ds = Me.descField
            _cm = ""
            ' Any exception raised during the split is swallowed, leaving the fallback values set
            ' just above.
            Try
                ' Example: "Fence" & vbTab & "north side" gives a = {"Fence", "north side"}, so DS
                ' is "Fence" and CM is "north side". Plain "Fence" gives DS "Fence" and CM empty.
                ' Text after a second tab is dropped from both.
                Dim a() As String = Split(Me.descField, vbTab)
                _ds = a(0)
                If a.Length > 1 Then _cm = a(1)
            Catch
            End Try
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property code() As String
        Get
            Return Me.codeField
        End Get
        Set
            Me.codeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set
            Me.stateField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer skips read-only properties, so DS and CM never appear in the XML. During
    ''' deserialization desc is assigned through its setter, which rebuilds both values.
    ''' </summary>
    Public ReadOnly Property DS() As String
        Get
            Return _ds
        End Get
    End Property
    
    Public ReadOnly Property CM() As String
        Get
            Return _cm
        End Get
    End Property
    ''' <summary>
    ''' Same helper as in PlanFeatures: the length of the array, or 0 for Nothing.
    ''' </summary>
    Private Function Count(obj As Object) As Integer
        Return If(obj Is Nothing, 0, obj.Length)
    End Function
    
    ''' <summary>
    ''' The property is named Features but maps to repeated elements named Feature, so the XML name
    ''' and the code name differ here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
    Public Property Features() As Feature()
        Get
            Return featureField
        End Get
        Set
            featureField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Appends value to Features using the grow-by-one pattern shown in PlanFeatures.AddFeature,
    ''' and returns it typed as Feature. Example: with two features already present, value is stored
    ''' at index 2.
    ''' </summary>
    Public Function AddFeature(ByVal value As Feature) As Feature
        ReDim Preserve Features(Count(Features))
        Features(Count(Features) - 1) = value
        Return Features(Count(Features) - 1)
    End Function
End Class

''' <summary>
''' Ordered geometry container. Items holds Line, Curve, Chain, IrregularLine and Spiral elements
''' mixed together in document order, and Feature children are kept in their own array. The five
''' geometry classes are nested here, so outside code names them CoordGeom.Line and so on.
''' </summary>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CoordGeom
    
    ''' <summary>
    ''' Element order in the XML follows this array. Reordering entries reorders the geometry, and
    ''' mixed element types are preserved in sequence.
    ''' </summary>
    Private itemsField() As Object
    
    Private featureField() As Feature
    
    ''' <summary>
    ''' The serializer chooses each item's element name from its runtime type, and on reading
    ''' chooses the type from the element name. An item of any type outside these five cannot be
    ''' serialized. Unqualified form writes these child elements without namespace qualification.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Line", GetType(Line), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("Curve", GetType(Curve), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("Chain", GetType(Chain), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("IrregularLine", GetType(IrregularLine), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlElementAttribute("Spiral", GetType(Spiral), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Feature children of the whole geometry, separate from the Feature arrays held by individual
    ''' segments.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
    Public Property Feature() As Feature()
        Get
            Return Me.featureField
        End Get
        Set
            Me.featureField = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the length of the array passed in, or 0 for Nothing, the same as the other copies of
    ''' this helper.
    ''' </summary>
    Private Function Count(obj As Object) As Integer
        Return If(obj Is Nothing, 0, obj.Length)
    End Function
    
    ''' <summary>
    ''' Appends to the Feature array with the same grow-by-one ReDim pattern. It returns the value
    ''' now in the last slot.
    ''' </summary>
    Public Function AddFeature(ByVal value As Feature) As Feature
        ReDim Preserve Me.Feature(Count(Me.Feature))
        Me.Feature(Count(Me.Feature) - 1) = value
        Return Me.Feature(Count(Me.Feature) - 1)
    End Function
    
    ''' <summary>
    ''' Appends value to Items, so a chain added after existing lines and curves is written after
    ''' them. The result comes back typed as Object, because no return type is declared.
    ''' </summary>
    Public Function AddChain(ByVal value As Chain)
        ReDim Preserve Me.Items(Count(Me.Items))
        Me.Items(Count(Me.Items) - 1) = value
        Return Me.Items(Count(Me.Items) - 1)
    End Function
    
    ''' <summary>
    ''' A straight segment with Start and End points, dir and length attributes and Feature
    ''' children. dir and length are stored as given and are not derived from the two points.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class Line
        
        Private startField As CgPoint
        
        Private endField As CgPoint
        
        Private dirField As String
        
        Private lengthField As String
        
        Private featureField() As Feature
        
        ''' <summary>
        ''' With IsNullable, a Start left at Nothing is written as an empty Start element marked nil
        ''' instead of being omitted.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Start", IsNullable:=true)>  _
        Public Property Start() As CgPoint
            Get
                Return Me.startField
            End Get
            Set
                Me.startField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The brackets are needed because End is a Visual Basic keyword. The XML element name is
        ''' still End.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("End", IsNullable:=true)>  _
        Public Property [End]() As CgPoint
            Get
                Return Me.endField
            End Get
            Set
                Me.endField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dir() As String
            Get
                Return Me.dirField
            End Get
            Set
                Me.dirField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property length() As String
            Get
                Return Me.lengthField
            End Get
            Set
                Me.lengthField = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the array length, or 0 for Nothing.
        ''' </summary>
        Private Function Count(obj As Object) As Integer
            Return If(obj Is Nothing, 0, obj.Length)
        End Function
        
        <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
        Public Property Feature() As Feature()
            Get
                Return Me.featureField
            End Get
            Set
                Me.featureField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same append pattern as CoordGeom.AddFeature. With an empty Feature array the value lands
        ''' at index 0.
        ''' </summary>
        Public Function AddFeature(ByVal value As Feature) As Feature
            ReDim Preserve Me.Feature(Count(Me.Feature))
            Me.Feature(Count(Me.Feature) - 1) = value
            Return Me.Feature(Count(Me.Feature) - 1)
        End Function
    End Class
    
    ''' <summary>
    ''' A circular curve with Start, Center and End points, Feature children and attribute strings
    ''' describing the arc.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class Curve
        
        Private startField As CgPoint
        
        Private centerField As CgPoint
        
        Private endField As CgPoint
        
        Private featureField() As Feature
        
        Private piField As String
        
        Private rotField As String
        
        ''' <summary>
        ''' radius, chord, delta, length, tangent, external, midOrd and the directions are
        ''' independent strings. Nothing here keeps them consistent with each other or with the
        ''' three points.
        ''' </summary>
        Private chordField As String
        
        Private crvTypeField As String
        
        Private deltaField As String
        
        Private dirEndField As String
        
        Private dirStartField As String
        
        Private externalField As String
        
        Private lengthField As String
        
        Private midOrdField As String
        
        Private radiusField As String
        
        Private tangentField As String
        
        ''' <summary>
        ''' Start, Center and End are all nullable elements, so a missing point is written as a
        ''' nil-marked element rather than being dropped.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Start", IsNullable:=true)>  _
        Public Property Start() As CgPoint
            Get
                Return Me.startField
            End Get
            Set
                Me.startField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("Center", IsNullable:=true)>  _
        Public Property Center() As CgPoint
            Get
                Return Me.centerField
            End Get
            Set
                Me.centerField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("End", IsNullable:=true)>  _
        Public Property [End]() As CgPoint
            Get
                Return Me.endField
            End Get
            Set
                Me.endField = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the array length, or 0 for Nothing.
        ''' </summary>
        Private Function Count(obj As Object) As Integer
            Return If(obj Is Nothing, 0, obj.Length)
        End Function
        
        <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
        Public Property Feature() As Feature()
            Get
                Return Me.featureField
            End Get
            Set
                Me.featureField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same grow-by-one append as the other AddFeature methods, returning the stored value.
        ''' </summary>
        Public Function AddFeature(ByVal value As Feature) As Feature
            ReDim Preserve Me.Feature(Count(Me.Feature))
            Me.Feature(Count(Me.Feature) - 1) = value
            Return Me.Feature(Count(Me.Feature) - 1)
        End Function
        
        ''' <summary>
        ''' PI has no XML attribute, so it is written as a child element named PI holding text. The
        ''' other curve values are attributes.
        ''' </summary>
        Public Property PI() As String
            Get
                Return Me.piField
            End Get
            Set
                Me.piField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property rot() As String
            Get
                Return Me.rotField
            End Get
            Set
                Me.rotField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property chord() As String
            Get
                Return Me.chordField
            End Get
            Set
                Me.chordField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property crvType() As String
            Get
                Return Me.crvTypeField
            End Get
            Set
                Me.crvTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property delta() As String
            Get
                Return Me.deltaField
            End Get
            Set
                Me.deltaField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dirEnd() As String
            Get
                Return Me.dirEndField
            End Get
            Set
                Me.dirEndField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dirStart() As String
            Get
                Return Me.dirStartField
            End Get
            Set
                Me.dirStartField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property external() As String
            Get
                Return Me.externalField
            End Get
            Set
                Me.externalField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property length() As String
            Get
                Return Me.lengthField
            End Get
            Set
                Me.lengthField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property midOrd() As String
            Get
                Return Me.midOrdField
            End Get
            Set
                Me.midOrdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property radius() As String
            Get
                Return Me.radiusField
            End Get
            Set
                Me.radiusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property tangent() As String
            Get
                Return Me.tangentField
            End Get
            Set
                Me.tangentField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A Chain element whose text content is held in Value, with station, DTMAttribute, zone, code
    ''' and desc attributes. CoordGeom.AddChain places it in Items.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class Chain
        
        Private stationField As String
        
        Private dTMAttributeField As String
        
        Private zoneField As String
        
        Private codeField As String
        
        Private descField As String
        
        Private valueField As String
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property station() As String
            Get
                Return Me.stationField
            End Get
            Set
                Me.stationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The attribute name follows the property name, so it is written as DTMAttribute with that
        ''' capitalisation.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property DTMAttribute() As String
            Get
                Return Me.dTMAttributeField
            End Get
            Set
                Me.dTMAttributeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property zone() As String
            Get
                Return Me.zoneField
            End Get
            Set
                Me.zoneField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property code() As String
            Get
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property desc() As String
            Get
                Return Me.descField
            End Get
            Set
                Me.descField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Inner text of the Chain element, independent of its attributes.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An irregular segment. PntList2D and PntList3D hold whole point lists as single strings and
    ''' are not parsed into coordinates here. Start and End are nullable points.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class IrregularLine
        
        Private pntList2DField As String
        
        Private pntList3DField As String
        
        Private startField As CgPoint
        
        Private endField As CgPoint
        
        ''' <summary>
        ''' With no XML attribute, each point list becomes a child element named after the property,
        ''' with the list as its text.
        ''' </summary>
        Public Property PntList2D() As String
            Get
                Return Me.pntList2DField
            End Get
            Set
                Me.pntList2DField = value
            End Set
        End Property
        
        Public Property PntList3D() As String
            Get
                Return Me.pntList3DField
            End Get
            Set
                Me.pntList3DField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("Start", IsNullable:=true)>  _
        Public Property Start() As CgPoint
            Get
                Return Me.startField
            End Get
            Set
                Me.startField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("End", IsNullable:=true)>  _
        Public Property [End]() As CgPoint
            Get
                Return Me.endField
            End Get
            Set
                Me.endField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A transition spiral made of attribute strings for lengths, radii, directions, stationing and
    ''' derived terms. It also has nullable Start, PI and End points and Feature children.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
    Public Class Spiral
        
        Private lengthField As String
        
        Private radiusEndField As String
        
        Private radiusStartField As String
        
        Private rotField As String
        
        Private spiTypeField As String
        
        Private dirStartField As String
        
        Private dirEndField As String
        
        Private staStartField As String
        
        Private constantField As String
        
        ''' <summary>
        ''' theta, totalX, totalY, tanLong and tanShort are stored as given. None of them is
        ''' computed from length or the radii here.
        ''' </summary>
        Private thetaField As String
        
        Private totalYField As String
        
        Private totalXField As String
        
        Private tanLongField As String
        
        Private tanShortField As String
        
        Private codeField As String
        
        Private descField As String
        
        Private valueField As String
        
        Private startField As CgPoint
        
        Private PIField As CgPoint
        
        Private endField As CgPoint
        
        Private featureField() As Feature
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property length() As String
            Get
                Return Me.lengthField
            End Get
            Set
                Me.lengthField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property radiusEnd() As String
            Get
                Return Me.radiusEndField
            End Get
            Set
                Me.radiusEndField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property radiusStart() As String
            Get
                Return Me.radiusStartField
            End Get
            Set
                Me.radiusStartField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property rot() As String
            Get
                Return Me.rotField
            End Get
            Set
                Me.rotField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property spiType() As String
            Get
                Return Me.spiTypeField
            End Get
            Set
                Me.spiTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dirStart() As String
            Get
                Return Me.dirStartField
            End Get
            Set
                Me.dirStartField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dirEnd() As String
            Get
                Return Me.dirEndField
            End Get
            Set
                Me.dirEndField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property staStart() As String
            Get
                Return Me.staStartField
            End Get
            Set
                Me.staStartField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property constant() As String
            Get
                Return Me.constantField
            End Get
            Set
                Me.constantField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property theta() As String
            Get
                Return Me.thetaField
            End Get
            Set
                Me.thetaField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property totalY() As String
            Get
                Return Me.totalYField
            End Get
            Set
                Me.totalYField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property totalX() As String
            Get
                Return Me.totalXField
            End Get
            Set
                Me.totalXField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property tanLong() As String
            Get
                Return Me.tanLongField
            End Get
            Set
                Me.tanLongField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property tanShort() As String
            Get
                Return Me.tanShortField
            End Get
            Set
                Me.tanShortField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property code() As String
            Get
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property desc() As String
            Get
                Return Me.descField
            End Get
            Set
                Me.descField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Unlike Chain.Value, this value is written as an attribute named value, not as element
        ''' text.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property value() As String
            Get
                Return Me.valueField
            End Get
            Set
                ' Inside the setter, value names the implicit setter parameter, which shadows the
                ' property of the same name regardless of case.
                Me.valueField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("Start", IsNullable:=true)>  _
        Public Property Start() As CgPoint
            Get
                Return Me.startField
            End Get
            Set
                Me.startField = value
            End Set
        End Property
        
        ''' <summary>
        ''' PI here is a nullable point element, unlike Curve.PI, which is a string.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("PI", IsNullable:=true)>  _
        Public Property PI() As CgPoint
            Get
                Return Me.PIField
            End Get
            Set
                Me.PIField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("End", IsNullable:=true)>  _
        Public Property [End]() As CgPoint
            Get
                Return Me.endField
            End Get
            Set
                Me.endField = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the array length, or 0 for Nothing.
        ''' </summary>
        Private Function Count(obj As Object) As Integer
            Return If(obj Is Nothing, 0, obj.Length)
        End Function
        
        <System.Xml.Serialization.XmlElementAttribute("Feature")>  _
        Public Property Feature() As Feature()
            Get
                Return Me.featureField
            End Get
            Set
                Me.featureField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same grow-by-one append as the other AddFeature methods. With two features present the
        ''' new one goes to index 2.
        ''' </summary>
        Public Function AddFeature(ByVal value As Feature) As Feature
            ReDim Preserve Me.Feature(Count(Me.Feature))
            Me.Feature(Count(Me.Feature) - 1) = value
            Return Me.Feature(Count(Me.Feature) - 1)
        End Function
    End Class
End Class

''' <summary>
''' Reader for XmlSerializer that reports every node as having no namespace. XML written with or
''' without a namespace then matches these classes, which declare none.
''' </summary>
Public Class NamespaceIgnore
    Inherits System.Xml.XmlTextReader
    Public Sub New(ByVal reader As System.IO.TextReader)
        MyBase.New(reader)
        ' With no resolver, external references such as a DTD are not fetched while reading.
        Me.XmlResolver = Nothing
    End Sub
    ' intercept and throw away the NS
    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            ' Every element and attribute reports an empty namespace, whatever its prefix or xmlns
            ' declaration.
            Return ""
        End Get
    End Property
End Class

''' <summary>
''' Writer for serializer output that indents the XML and leaves out the XML declaration.
''' </summary>
Public Class XTWFND
    Inherits System.Xml.XmlTextWriter
    Public Sub New(ByVal w As System.IO.TextWriter)
        MyBase.New(w)
        ' Indented formatting puts each element on its own line with nested indentation.
        Me.Formatting = System.Xml.Formatting.Indented
    End Sub
    ''' <summary>
    ''' The parameterless WriteStartDocument does nothing here, so no XML declaration is written
    ''' when the serializer or any caller invokes it. The overload that takes a standalone flag is
    ''' not replaced and still writes a declaration.
    ''' </summary>
    Public Overrides Sub WriteStartDocument()
    End Sub
End Class
