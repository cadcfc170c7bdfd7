Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler

' LandXML 1.2 schema classes that the other files of this library, 185_LandXMLConvertModules and
' 123_LandXMLConvertFrm use: the root LandXML element, the CgPoints groups with their CgPoint
' entries, Feature, SurveyHeader and the surface data lists. Every value stays the string that the
' file holds, as in the other generated classes. Documents are read through NamespaceIgnore, so the
' root carries no namespace. Child elements with no class of their own here (Units, Project,
' Application, Alignments, Parcels, ...) are kept whole in Any and written back unchanged.

''' <summary>
''' Root of a LandXML document. The typed lists hold the parts the converter reads and regroups;
''' every other child element is kept in Any, in document order after the typed lists.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True),
 XmlRootAttribute("LandXML", [Namespace]:="", IsNullable:=False)> _
Public Class LandXML

    ''' <summary>
    ''' Backing array of the CgPoints property. The getter hands back this same array, so changing
    ''' an entry through it changes what is written; a Nothing or empty array writes no CgPoints
    ''' element at all.
    ''' </summary>
    Private cgPointsField As CgPoints()

    Private planFeaturesField As PlanFeatures()

    Private surfacesField As Surface()

    Private pipeNetworksField As PipeNetworks()

    Private surveyField As Survey()

    ''' <summary>
    ''' Backing array of the Any property. It holds the root's child elements whose names no typed
    ''' property claims, as XmlElement nodes.
    ''' </summary>
    Private anyField As System.Xml.XmlElement()

    ''' <summary>
    ''' The root attributes below keep their text exactly as read: version="1.2" comes back as
    ''' "1.2", and no date, time or Boolean parsing happens, so an ill-formed value passes through
    ''' without error.
    ''' </summary>
    Private dateField As String

    Private timeField As String

    Private versionField As String

    Private languageField As String

    ''' <summary>
    ''' Text of the readOnly attribute. Nothing here turns it into a Boolean, so "true", "1" or any
    ''' other spelling is kept and written back as it was.
    ''' </summary>
    Private readOnlyField As String

    ''' <summary>
    ''' The XML attribute name comes from the property name, so this value is read from and written
    ''' to an attribute spelled LandXMLId.
    ''' </summary>
    Private landXMLIdField As String

    ''' <summary>
    ''' Each CgPoints child of the root becomes one array entry, in file order, with no wrapper
    ''' element between the root and the groups.
    ''' </summary>
    <XmlElementAttribute("CgPoints")> _
    Public Property CgPoints() As CgPoints()
        Get
            Return Me.cgPointsField
        End Get
        Set(ByVal value As CgPoints())
            Me.cgPointsField = value
        End Set
    End Property

    ''' <summary>
    ''' Same flat mapping as CgPoints: every PlanFeatures element directly under the root is one
    ''' entry, named by this attribute rather than by the property.
    ''' </summary>
    <XmlElementAttribute("PlanFeatures")> _
    Public Property PlanFeatures() As PlanFeatures()
        Get
            Return Me.planFeaturesField
        End Get
        Set(ByVal value As PlanFeatures())
            Me.planFeaturesField = value
        End Set
    End Property

    ''' <summary>
    ''' With only an array-item attribute, the array gets a wrapper element named after the
    ''' property, Surfaces, holding one Surface element per entry. Nothing writes no wrapper, while
    ''' an empty array writes an empty Surfaces element. IsNullable:=False means entries are not
    ''' written with xsi:nil.
    ''' </summary>
    <XmlArrayItemAttribute("Surface", GetType(Surface), IsNullable:=False)> _
    Public Property Surfaces() As Surface()
        Get
            Return Me.surfacesField
        End Get
        Set(ByVal value As Surface())
            Me.surfacesField = value
        End Set
    End Property

    ''' <summary>
    ''' Flat mapping again: each PipeNetworks element under the root is one entry, and an empty
    ''' array writes none.
    ''' </summary>
    <XmlElementAttribute("PipeNetworks")> _
    Public Property PipeNetworks() As PipeNetworks()
        Get
            Return Me.pipeNetworksField
        End Get
        Set(ByVal value As PipeNetworks())
            Me.pipeNetworksField = value
        End Set
    End Property

    ''' <summary>
    ''' The element name is the singular Survey, while the property holds every Survey element found
    ''' under the root.
    ''' </summary>
    <XmlElementAttribute("Survey")> _
    Public Property Survey() As Survey()
        Get
            Return Me.surveyField
        End Get
        Set(ByVal value As Survey())
            Me.surveyField = value
        End Set
    End Property

    ''' <summary>
    ''' Only names that no typed property above claims land here, so a CgPoints or Survey element
    ''' never appears in this array. Setting it to Nothing drops all of those elements from the next
    ''' write.
    ''' </summary>
    <XmlAnyElementAttribute()> _
    Public Property Any() As System.Xml.XmlElement()
        Get
            Return Me.anyField
        End Get
        Set(ByVal value As System.Xml.XmlElement())
            Me.anyField = value
        End Set
    End Property

    ''' <summary>
    ''' The square brackets are needed because Date is a Visual Basic keyword. The attribute name in
    ''' the XML is still date, taken from the property name.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property [date]() As String
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As String)
            Me.dateField = value
        End Set
    End Property

    ''' <summary>
    ''' Raw text of the time attribute. No format or time-zone conversion happens between reading
    ''' and writing.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property time() As String
        Get
            Return Me.timeField
        End Get
        Set(ByVal value As String)
            Me.timeField = value
        End Set
    End Property

    ''' <summary>
    ''' The document's version text. It is compared with nothing and parsed nowhere in this class.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property language() As String
        Get
            Return Me.languageField
        End Get
        Set(ByVal value As String)
            Me.languageField = value
        End Set
    End Property

    ''' <summary>
    ''' Brackets again because ReadOnly is a Visual Basic keyword; the XML attribute is spelled
    ''' readOnly.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property [readOnly]() As String
        Get
            Return Me.readOnlyField
        End Get
        Set(ByVal value As String)
            Me.readOnlyField = value
        End Set
    End Property

    ''' <summary>
    ''' A missing LandXMLId attribute leaves this property Nothing, and Nothing writes no attribute,
    ''' so its absence survives a round trip.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property LandXMLId() As String
        Get
            Return Me.landXMLIdField
        End Get
        Set(ByVal value As String)
            Me.landXMLIdField = value
        End Set
    End Property

End Class

''' <summary>
''' A named group of points. CgPoint, nested CgPoints groups and Feature share Items in document order.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class CgPoints

    ''' <summary>
    ''' Mixed array of CgPoint, CgPoints and Feature objects. Callers tell the entries apart by
    ''' runtime type, for example TypeOf item Is CgPoint.
    ''' </summary>
    Private itemsField As Object()

    Private nameField As String

    Private descField As String

    Private stateField As String

    Private pntRefField As String

    Private featureRefField As String

    ''' <summary>
    ''' On reading, the element name picks the type; on writing, the runtime type picks the name, so
    ''' a nested CgPoints object writes a CgPoints element. An entry of any other type makes
    ''' serialization fail with an InvalidOperationException. Groups can nest to any depth, so code
    ''' that wants every point must recurse into CgPoints entries.
    ''' </summary>
    <XmlElementAttribute("CgPoint", GetType(CgPoint)), _
     XmlElementAttribute("CgPoints", GetType(CgPoints)), _
     XmlElementAttribute("Feature", GetType(Feature))> _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Object())
            Me.itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' The group's name attribute text. Nothing here checks that names are unique among groups.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As String)
            Me.stateField = value
        End Set
    End Property

    ''' <summary>
    ''' pntRef and featureRef stay plain strings. Nothing here resolves them to the point or feature
    ''' they name.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property pntRef() As String
        Get
            Return Me.pntRefField
        End Get
        Set(ByVal value As String)
            Me.pntRefField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property featureRef() As String
        Get
            Return Me.featureRefField
        End Get
        Set(ByVal value As String)
            Me.featureRefField = value
        End Set
    End Property

End Class

''' <summary>
''' A coordinate geometry point. Value is the element text, the coordinates separated by spaces
''' (northing easting [elevation]); it is neither split nor parsed here.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class CgPoint

    ''' <summary>
    ''' Every CgPoint attribute is an optional string. An attribute missing from the file leaves its
    ''' property Nothing, and Nothing is not written back, so absent attributes stay absent after a
    ''' read and write.
    ''' </summary>
    Private nameField As String

    ''' <summary>
    ''' Text of the oID attribute, kept as read without any check for uniqueness.
    ''' </summary>
    Private oIDField As String

    Private codeField As String

    Private descField As String

    Private stateField As String

    Private pntRefField As String

    Private featureRefField As String

    ''' <summary>
    ''' pointGeometry text is kept as read. Nothing here interprets it or relates it to the
    ''' coordinate count in Value.
    ''' </summary>
    Private pointGeometryField As String

    Private dTMAttributeField As String

    Private timeStampField As String

    Private roleField As String

    Private determinedTimeStampField As String

    Private zoneNumberField As String

    Private surveyOrderField As String

    Private valueField As String

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property oID() As String
        Get
            Return Me.oIDField
        End Get
        Set(ByVal value As String)
            Me.oIDField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property code() As String
        Get
            Return Me.codeField
        End Get
        Set(ByVal value As String)
            Me.codeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As String)
            Me.stateField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property pntRef() As String
        Get
            Return Me.pntRefField
        End Get
        Set(ByVal value As String)
            Me.pntRefField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property featureRef() As String
        Get
            Return Me.featureRefField
        End Get
        Set(ByVal value As String)
            Me.featureRefField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property pointGeometry() As String
        Get
            Return Me.pointGeometryField
        End Get
        Set(ByVal value As String)
            Me.pointGeometryField = value
        End Set
    End Property

    ''' <summary>
    ''' Because the property is named DTMAttribute, the XML attribute uses that exact
    ''' capitalisation. The lower-case first letter of the backing field has no effect on the name.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property DTMAttribute() As String
        Get
            Return Me.dTMAttributeField
        End Get
        Set(ByVal value As String)
            Me.dTMAttributeField = value
        End Set
    End Property

    ''' <summary>
    ''' timeStamp and determinedTimeStamp are raw strings, so two spellings of the same instant stay
    ''' different values.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property timeStamp() As String
        Get
            Return Me.timeStampField
        End Get
        Set(ByVal value As String)
            Me.timeStampField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property role() As String
        Get
            Return Me.roleField
        End Get
        Set(ByVal value As String)
            Me.roleField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property determinedTimeStamp() As String
        Get
            Return Me.determinedTimeStampField
        End Get
        Set(ByVal value As String)
            Me.determinedTimeStampField = value
        End Set
    End Property

    ''' <summary>
    ''' zoneNumber is text too, so "12" and "012" are kept distinct.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property zoneNumber() As String
        Get
            Return Me.zoneNumberField
        End Get
        Set(ByVal value As String)
            Me.zoneNumberField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property surveyOrder() As String
        Get
            Return Me.surveyOrderField
        End Get
        Set(ByVal value As String)
            Me.surveyOrderField = value
        End Set
    End Property

    ''' <summary>
    ''' Element text of the point. For a CgPoint element with name "1" and the text "100.0 200.0
    ''' 5.0", name is "1" and Value is "100.0 200.0 5.0". A Nothing Value writes the element with no
    ''' text.
    ''' </summary>
    <XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class

''' <summary>
''' A user-defined feature. Its Property and other child elements are kept whole in Any.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Feature

    ''' <summary>
    ''' Feature carries its name, code and source as attributes and has no typed child properties.
    ''' </summary>
    Private nameField As String

    Private codeField As String

    Private sourceField As String

    ''' <summary>
    ''' Backing array of Feature's Any property, holding the feature's child elements as XmlElement
    ''' nodes.
    ''' </summary>
    Private anyField As System.Xml.XmlElement()

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property code() As String
        Get
            Return Me.codeField
        End Get
        Set(ByVal value As String)
            Me.codeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property source() As String
        Get
            Return Me.sourceField
        End Get
        Set(ByVal value As String)
            Me.sourceField = value
        End Set
    End Property

    ''' <summary>
    ''' With no typed child properties, every child element of a Feature lands here in file order.
    ''' Editing or replacing these XmlElement objects changes what is written.
    ''' </summary>
    <XmlAnyElementAttribute()> _
    Public Property Any() As System.Xml.XmlElement()
        Get
            Return Me.anyField
        End Get
        Set(ByVal value As System.Xml.XmlElement())
            Me.anyField = value
        End Set
    End Property

End Class

''' <summary>
''' Survey header attributes. Child elements (Annotation, Personnel, ...) are kept whole in Any.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class SurveyHeader

    ''' <summary>
    ''' SurveyHeader attributes are optional strings. A missing attribute stays Nothing and is not
    ''' written back.
    ''' </summary>
    Private nameField As String

    Private descField As String

    Private purposeField As String

    ''' <summary>
    ''' startTime and endTime are raw strings. Nothing checks that the start precedes the end, or
    ''' that either one parses.
    ''' </summary>
    Private startTimeField As String

    Private endTimeField As String

    Private surveyorField As String

    Private surveyorFirmField As String

    Private typeField As String

    Private jurisdictionField As String

    ''' <summary>
    ''' Backing array of SurveyHeader's Any property. Because no typed child property exists, it
    ''' receives every child element.
    ''' </summary>
    Private anyField As System.Xml.XmlElement()

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property purpose() As String
        Get
            Return Me.purposeField
        End Get
        Set(ByVal value As String)
            Me.purposeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property startTime() As String
        Get
            Return Me.startTimeField
        End Get
        Set(ByVal value As String)
            Me.startTimeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property endTime() As String
        Get
            Return Me.endTimeField
        End Get
        Set(ByVal value As String)
            Me.endTimeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property surveyor() As String
        Get
            Return Me.surveyorField
        End Get
        Set(ByVal value As String)
            Me.surveyorField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property surveyorFirm() As String
        Get
            Return Me.surveyorFirmField
        End Get
        Set(ByVal value As String)
            Me.surveyorFirmField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property jurisdiction() As String
        Get
            Return Me.jurisdictionField
        End Get
        Set(ByVal value As String)
            Me.jurisdictionField = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to Nothing writes the header with its attributes only and drops all of its
    ''' child elements.
    ''' </summary>
    <XmlAnyElementAttribute()> _
    Public Property Any() As System.Xml.XmlElement()
        Get
            Return Me.anyField
        End Get
        Set(ByVal value As System.Xml.XmlElement())
            Me.anyField = value
        End Set
    End Property

End Class

''' <summary>
''' A surface breakline; its point list stays one string.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Breakline

    ''' <summary>
    ''' Breakline attributes are plain text; brkType is stored as read and is not checked against
    ''' any list of values.
    ''' </summary>
    Private nameField As String

    Private descField As String

    Private brkTypeField As String

    Private stateField As String

    ''' <summary>
    ''' Backing fields of the two point-list child elements; either one, both or neither may be set.
    ''' </summary>
    Private pntList2DField As String

    Private pntList3DField As String

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property brkType() As String
        Get
            Return Me.brkTypeField
        End Get
        Set(ByVal value As String)
            Me.brkTypeField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As String)
            Me.stateField = value
        End Set
    End Property

    ''' <summary>
    ''' With no XML attribute, the property maps to a child element named PntList2D that holds the
    ''' whole list as text. For example, a PntList2D element with the text "100 200 110 210" gives
    ''' that one string.
    ''' </summary>
    Public Property PntList2D() As String
        Get
            Return Me.pntList2DField
        End Get
        Set(ByVal value As String)
            Me.pntList2DField = value
        End Set
    End Property

    ''' <summary>
    ''' PntList3D is mapped to a child element the same way. A Nothing value writes no element, so a
    ''' breakline can carry either list.
    ''' </summary>
    Public Property PntList3D() As String
        Get
            Return Me.pntList3DField
        End Get
        Set(ByVal value As String)
            Me.pntList3DField = value
        End Set
    End Property

End Class

''' <summary>
''' Surface source points; the point list stays one string.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class DataPoints

    ''' <summary>
    ''' DataPoints attributes are plain text; pointType is stored as read.
    ''' </summary>
    Private nameField As String

    Private descField As String

    Private pointTypeField As String

    Private pntList2DField As String

    Private pntList3DField As String

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property pointType() As String
        Get
            Return Me.pointTypeField
        End Get
        Set(ByVal value As String)
            Me.pointTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' As in Breakline, this maps to a PntList2D child element whose text is the list, and a
    ''' Nothing value writes no element.
    ''' </summary>
    Public Property PntList2D() As String
        Get
            Return Me.pntList2DField
        End Get
        Set(ByVal value As String)
            Me.pntList2DField = value
        End Set
    End Property

    Public Property PntList3D() As String
        Get
            Return Me.pntList3DField
        End Get
        Set(ByVal value As String)
            Me.pntList3DField = value
        End Set
    End Property

End Class

''' <summary>
''' One surface point: &lt;P id="1"&gt;northing easting elevation&lt;/P&gt;.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class PntsP

    ''' <summary>
    ''' Text of the id attribute. Nothing here checks that ids are unique or numeric.
    ''' </summary>
    Private idField As String

    Private valueField As String

    <XmlAttributeAttribute()> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    ''' <summary>
    ''' Element text of the point. For a P element with id "1" and the text "100 200 5", id is "1"
    ''' and Value is "100 200 5"; the text is not split.
    ''' </summary>
    <XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class

''' <summary>
''' One surface face: &lt;F&gt;1 2 3&lt;/F&gt;, the ids of its points; i marks an invisible face and n
''' lists the neighbouring faces.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class FacesF

    ''' <summary>
    ''' The i attribute is stored as text and read nowhere in this class.
    ''' </summary>
    Private iField As String

    Private nField As String

    ''' <summary>
    ''' The b attribute is kept as text and written back unchanged; nothing here reads it.
    ''' </summary>
    Private bField As String

    Private valueField As String

    <XmlAttributeAttribute()> _
    Public Property i() As String
        Get
            Return Me.iField
        End Get
        Set(ByVal value As String)
            Me.iField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property n() As String
        Get
            Return Me.nField
        End Get
        Set(ByVal value As String)
            Me.nField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property b() As String
        Get
            Return Me.bField
        End Get
        Set(ByVal value As String)
            Me.bField = value
        End Set
    End Property

    ''' <summary>
    ''' Text of the face element. For an F element with the text "1 2 3", Value is "1 2 3", and
    ''' nothing here checks that those ids exist among the PntsP entries.
    ''' </summary>
    <XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

End Class
