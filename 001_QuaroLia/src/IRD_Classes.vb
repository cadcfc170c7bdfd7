' Defines plain data classes that XmlSerializer maps to and from XML, one class per element shape.
' Every scalar is held as an unparsed String and every repeated child as an array. Container
' classes hold leaf classes: a corridor transition holds transition lines and templates, and a
' target alias holds alias entries. A super section holds wrapped lists of points and components;
' each point holds constraints, and each component holds vertices, end-condition targets and
' curve-set controls. The classes share no state and need no call order, because each property
' only stores or returns its backing field, so parsing, validation and defaulting happen in the
' code that consumes these objects.
#Region " Classes "

''' <summary>
''' The same attribute block is repeated on every class here. Serializable allows runtime binary
''' serialization, and DebuggerStepThrough makes the debugger skip the one-line accessors.
''' DesignerCategory("code") keeps the IDE from opening the class in a designer. AnonymousType:=True
''' maps the class to an unnamed schema type, so its XML element name comes from the member that
''' refers to it. This class holds two repeated child elements and six text attributes, and it reads
''' only the attributes it declares.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorTransition

    ''' <summary>
    ''' Holds the TransitionLine children in document order. The field is Nothing until something
    ''' assigns it, so loops over TransitionLine need a Nothing check first.
    ''' </summary>
    Private transitionLineField() As InRoadsRoadwayDesignerCorridorTransitionTransitionLine

    ''' <summary>
    ''' Template children are kept in the same array form as TransitionLine, one entry per element
    ''' and in document order.
    ''' </summary>
    Private templateField() As Template

    Private templateDropOID1Field As String

    Private templateDropOID2Field As String

    Private templateOID1Field As String

    Private templateOID2Field As String

    Private reviewedField As String

    Private enabledField As String

    ''' <summary>
    ''' Because XmlElementAttribute is placed on an array, each item is written as a sibling
    ''' TransitionLine element directly under the parent, with no wrapper element. Form Unqualified
    ''' writes these elements without a namespace.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("TransitionLine", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TransitionLine() As InRoadsRoadwayDesignerCorridorTransitionTransitionLine()
        Get
            ' Returns the stored array itself, not a copy, so changing an element through the
            ' returned array changes this object as well.
            Return Me.transitionLineField
        End Get
        Set(ByVal value As InRoadsRoadwayDesignerCorridorTransitionTransitionLine())
            ' Stores the caller's array reference, so the caller's later edits to that array show
            ' up here. Assigning Nothing means no TransitionLine elements are written.
            Me.transitionLineField = value
        End Set
    End Property

    ''' <summary>
    ''' This element has no Form setting, so unlike TransitionLine its items take the serializer's
    ''' default form for the containing namespace. As with TransitionLine, there is no wrapper
    ''' element around the items.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("Template")> _
    Public Property Template() As Template()
        Get
            Return Me.templateField
        End Get
        Set(ByVal value As Template())
            Me.templateField = value
        End Set
    End Property

    ''' <summary>
    ''' No attribute name is given, so XmlSerializer uses the property name as written. Renaming
    ''' templateDropOID1 or any sibling property therefore changes which XML attribute is read and
    ''' written, and XML names are case-sensitive.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property templateDropOID1() As String
        Get
            Return Me.templateDropOID1Field
        End Get
        Set(ByVal value As String)
            Me.templateDropOID1Field = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property templateDropOID2() As String
        Get
            Return Me.templateDropOID2Field
        End Get
        Set(ByVal value As String)
            Me.templateDropOID2Field = value
        End Set
    End Property

    ''' <summary>
    ''' templateOID1 and templateOID2 are opaque text with no link to the Template array. Any match
    ''' between an OID and a template entry is made by the calling code.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property templateOID1() As String
        Get
            Return Me.templateOID1Field
        End Get
        Set(ByVal value As String)
            Me.templateOID1Field = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property templateOID2() As String
        Get
            Return Me.templateOID2Field
        End Get
        Set(ByVal value As String)
            Me.templateOID2Field = value
        End Set
    End Property

    ''' <summary>
    ''' reviewed and enabled are text rather than Boolean, so the literal spelling in the file
    ''' survives a read and write unchanged. Nothing here rejects values other than true or false.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property reviewed() As String
        Get
            Return Me.reviewedField
        End Get
        Set(ByVal value As String)
            Me.reviewedField = value
        End Set
    End Property

    ''' <summary>
    ''' A missing enabled attribute leaves this property Nothing, which is different from an empty
    ''' string. A test against "" alone will treat a missing attribute as present.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property enabled() As String
        Get
            Return Me.enabledField
        End Get
        Set(ByVal value As String)
            Me.enabledField = value
        End Set
    End Property
End Class

''' <summary>
''' One TransitionLine entry with three attributes and no child elements. For example, an element
''' with attributes point1="A" point2="B" gives point1 "A" and point2 "B", with usePoint1Style left
''' Nothing if that attribute is absent.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorTransitionTransitionLine

    Private point1Field As String

    Private point2Field As String

    Private usePoint1StyleField As String

    ''' <summary>
    ''' point1 and point2 are stored as plain text, and no link to any PointsPoint object is kept.
    ''' Resolving these names to points is done by the caller.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property point1() As String
        Get
            Return Me.point1Field
        End Get
        Set(ByVal value As String)
            Me.point1Field = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property point2() As String
        Get
            Return Me.point2Field
        End Get
        Set(ByVal value As String)
            Me.point2Field = value
        End Set
    End Property

    ''' <summary>
    ''' usePoint1Style is kept as text. A caller that converts it with Boolean.Parse accepts "true"
    ''' or "True" but throws on "1", even though XML Schema booleans allow "1".
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property usePoint1Style() As String
        Get
            Return Me.usePoint1StyleField
        End Get
        Set(ByVal value As String)
            Me.usePoint1StyleField = value
        End Set
    End Property
End Class

''' <summary>
''' A leaf element made only of attributes: type, oid, name, displayAsROW and useStationLimits, all
''' held as unconverted text.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorDisplayReference

    Private typeField As String

    Private oidField As String

    Private nameField As String

    Private displayAsROWField As String

    Private useStationLimitsField As String

    ''' <summary>
    ''' The property names are lowercase, so the XML attributes are matched in lowercase as well.
    ''' Because XML names are case-sensitive, an attribute spelled Type would not fill this
    ''' property.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property oid() As String
        Get
            Return Me.oidField
        End Get
        Set(ByVal value As String)
            Me.oidField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' The mixed case inside the name is part of the match, so the attribute must be spelled
    ''' displayAsROW exactly.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property displayAsROW() As String
        Get
            Return Me.displayAsROWField
        End Get
        Set(ByVal value As String)
            Me.displayAsROWField = value
        End Set
    End Property

    ''' <summary>
    ''' useStationLimits is a text flag. No station range is stored on this class, so any limits it
    ''' refers to come from elsewhere in the data the caller holds.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property useStationLimits() As String
        Get
            Return Me.useStationLimitsField
        End Get
        Set(ByVal value As String)
            Me.useStationLimitsField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds two repeated element arrays, StartStation and StopStation, plus eighteen text attributes.
''' Every attribute is optional on read and is left Nothing when absent.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorHVControl

    ''' <summary>
    ''' StartStation and StopStation are separate arrays, and no pairing between their indexes is
    ''' enforced. Two StartStation elements and one StopStation element produce arrays of length 2
    ''' and 1, and nothing here reconciles the difference.
    ''' </summary>
    Private startStationField() As StartStation

    Private stopStationField() As StopStation

    Private enabledField As String

    Private priorityField As String

    Private controlDescriptionField As String

    Private pointNameField As String

    Private oidControlField As String

    Private oidControlParentField As String

    Private controlNameField As String

    Private controlParentNameField As String

    Private controlTypeField As String

    Private modeField As String

    Private offsetStartField As String

    Private offsetStopField As String

    Private verticalOffsetStartField As String

    Private verticalOffsetStopField As String

    Private useAsSecondaryField As String

    Private superReferencePointNameField As String

    Private elevationField As String

    Private gradeField As String

    ''' <summary>
    ''' Written as repeated sibling StartStation elements with no wrapper, in the same way as
    ''' StopStation below.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("StartStation")> _
    Public Property StartStation() As StartStation()
        Get
            Return Me.startStationField
        End Get
        Set(ByVal value As StartStation())
            Me.startStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlElementAttribute("StopStation")> _
    Public Property StopStation() As StopStation()
        Get
            Return Me.stopStationField
        End Get
        Set(ByVal value As StopStation())
            Me.stopStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property enabled() As String
        Get
            Return Me.enabledField
        End Get
        Set(ByVal value As String)
            Me.enabledField = value
        End Set
    End Property

    ''' <summary>
    ''' priority is held as text, so ordering controls by priority requires parsing it first. A
    ''' plain string comparison puts "10" before "9".
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property priority() As String
        Get
            Return Me.priorityField
        End Get
        Set(ByVal value As String)
            Me.priorityField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property controlDescription() As String
        Get
            Return Me.controlDescriptionField
        End Get
        Set(ByVal value As String)
            Me.controlDescriptionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property pointName() As String
        Get
            Return Me.pointNameField
        End Get
        Set(ByVal value As String)
            Me.pointNameField = value
        End Set
    End Property

    ''' <summary>
    ''' oidControl and oidControlParent are opaque identifiers. Nothing here resolves
    ''' oidControlParent to another HVControl instance.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property oidControl() As String
        Get
            Return Me.oidControlField
        End Get
        Set(ByVal value As String)
            Me.oidControlField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property oidControlParent() As String
        Get
            Return Me.oidControlParentField
        End Get
        Set(ByVal value As String)
            Me.oidControlParentField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property controlName() As String
        Get
            Return Me.controlNameField
        End Get
        Set(ByVal value As String)
            Me.controlNameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property controlParentName() As String
        Get
            Return Me.controlParentNameField
        End Get
        Set(ByVal value As String)
            Me.controlParentNameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property controlType() As String
        Get
            Return Me.controlTypeField
        End Get
        Set(ByVal value As String)
            Me.controlTypeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal value As String)
            Me.modeField = value
        End Set
    End Property

    ''' <summary>
    ''' The offset attributes look numeric but are kept as text. A culture-sensitive Double.Parse
    ''' under a locale with a comma decimal separator reads "1.5" as 15, so the conversion culture
    ''' matters wherever these values are parsed.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property offsetStart() As String
        Get
            Return Me.offsetStartField
        End Get
        Set(ByVal value As String)
            Me.offsetStartField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property offsetStop() As String
        Get
            Return Me.offsetStopField
        End Get
        Set(ByVal value As String)
            Me.offsetStopField = value
        End Set
    End Property

    ''' <summary>
    ''' verticalOffsetStart and verticalOffsetStop are separate from the horizontal pair, and
    ''' setting one pair leaves the other unchanged.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property verticalOffsetStart() As String
        Get
            Return Me.verticalOffsetStartField
        End Get
        Set(ByVal value As String)
            Me.verticalOffsetStartField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property verticalOffsetStop() As String
        Get
            Return Me.verticalOffsetStopField
        End Get
        Set(ByVal value As String)
            Me.verticalOffsetStopField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property useAsSecondary() As String
        Get
            Return Me.useAsSecondaryField
        End Get
        Set(ByVal value As String)
            Me.useAsSecondaryField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superReferencePointName() As String
        Get
            Return Me.superReferencePointNameField
        End Get
        Set(ByVal value As String)
            Me.superReferencePointNameField = value
        End Set
    End Property

    ''' <summary>
    ''' elevation and grade are independent text values, and nothing derives one from the other. An
    ''' absent attribute stays Nothing rather than becoming zero.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property elevation() As String
        Get
            Return Me.elevationField
        End Get
        Set(ByVal value As String)
            Me.elevationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property grade() As String
        Get
            Return Me.gradeField
        End Get
        Set(ByVal value As String)
            Me.gradeField = value
        End Set
    End Property
End Class

''' <summary>
''' Declares the same five attributes as InRoadsRoadwayDesignerCorridorKeyStation, but it is a
''' distinct class. An instance of one cannot be used where the other is expected, so code that
''' handles both must copy the fields across or treat each type separately.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorSuperStationEvent

    Private internalStationField As String

    Private externalStationField As String

    Private externalStationNameField As String

    Private xLocationField As String

    Private yLocationField As String

    ''' <summary>
    ''' internalStation and externalStation are stored independently, and no conversion between them
    ''' happens here. Setting one leaves the other as it was.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property internalStation() As String
        Get
            Return Me.internalStationField
        End Get
        Set(ByVal value As String)
            Me.internalStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property externalStation() As String
        Get
            Return Me.externalStationField
        End Get
        Set(ByVal value As String)
            Me.externalStationField = value
        End Set
    End Property

    ''' <summary>
    ''' externalStationName is separate text, and it may be Nothing even when externalStation is
    ''' set.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property externalStationName() As String
        Get
            Return Me.externalStationNameField
        End Get
        Set(ByVal value As String)
            Me.externalStationNameField = value
        End Set
    End Property

    ''' <summary>
    ''' Coordinates are kept as text. An element written with xLocation="100.25" yLocation="200.5"
    ''' comes back as exactly those strings, with no rounding, because no numeric conversion is
    ''' made.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property xLocation() As String
        Get
            Return Me.xLocationField
        End Get
        Set(ByVal value As String)
            Me.xLocationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property yLocation() As String
        Get
            Return Me.yLocationField
        End Get
        Set(ByVal value As String)
            Me.yLocationField = value
        End Set
    End Property
End Class

''' <summary>
''' An element with a repeated Alias child and three attributes: name, type and useClosest.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorTargetAlias

    ''' <summary>
    ''' One array entry for each Alias child, in document order, and Nothing until assigned.
    ''' </summary>
    Private aliasField() As InRoadsRoadwayDesignerCorridorTargetAliasAlias

    Private nameField As String

    Private typeField As String

    Private useClosestField As String

    ''' <summary>
    ''' Alias is a VB keyword, so the property name is bracketed. The element name is set explicitly
    ''' to Alias, so the brackets play no part in serialization.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("Alias", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property [Alias]() As InRoadsRoadwayDesignerCorridorTargetAliasAlias()
        Get
            Return Me.aliasField
        End Get
        Set(ByVal value As InRoadsRoadwayDesignerCorridorTargetAliasAlias())
            Me.aliasField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' useClosest is a text flag and is not interpreted here. Choosing between the alias entries is
    ''' up to the caller.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property useClosest() As String
        Get
            Return Me.useClosestField
        End Get
        Set(ByVal value As String)
            Me.useClosestField = value
        End Set
    End Property
End Class

''' <summary>
''' One Alias entry with a name and an isCorridor text flag, and no child elements.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorTargetAliasAlias

    Private nameField As String

    Private isCorridorField As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' isCorridor is kept as text. Boolean.Parse accepts "True" or "false" but throws on "1" or
    ''' "0", which XML Schema booleans permit.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property isCorridor() As String
        Get
            Return Me.isCorridorField
        End Get
        Set(ByVal value As String)
            Me.isCorridorField = value
        End Set
    End Property
End Class

''' <summary>
''' The richest container in this group. StartStation and StopStation are repeated sibling elements,
''' Points and Components are wrapped lists, and fifteen attributes hold the remaining values as
''' text.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorSuperSection

    ''' <summary>
    ''' Start and stop station arrays behave as in HVControl: they are independent lengths with no
    ''' pairing enforced.
    ''' </summary>
    Private startStationField() As StartStation

    Private stopStationField() As StopStation

    ''' <summary>
    ''' Each entry is one PointsPoint read from inside the Points wrapper element. The field is
    ''' Nothing until the list is read or assigned.
    ''' </summary>
    Private pointsField() As PointsPoint

    ''' <summary>
    ''' Each entry is one ComponentsComponent, taken from the Components wrapper in the same way as
    ''' Points.
    ''' </summary>
    Private componentsField() As ComponentsComponent

    Private crownField As String

    Private leftRangeField As String

    Private rightRangeField As String

    Private pivotFromField As String

    Private pivotByField As String

    Private nonLinearCurveLengthField As String

    Private nameField As String

    Private dragPointField As String

    Private descriptionField As String

    Private oidField As String

    Private translationDXField As String

    Private translationDYField As String

    Private lastRevisedDateField As String

    Private lastRevisedByField As String

    Private revisedInIRDField As String

    <Global.System.Xml.Serialization.XmlElementAttribute("StartStation")> _
    Public Property StartStation() As StartStation()
        Get
            Return Me.startStationField
        End Get
        Set(ByVal value As StartStation())
            Me.startStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlElementAttribute("StopStation")> _
    Public Property StopStation() As StopStation()
        Get
            Return Me.stopStationField
        End Get
        Set(ByVal value As StopStation())
            Me.stopStationField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayItemAttribute makes XmlSerializer expect a wrapper element named after the property,
    ''' Points, containing Point items. A Points element with three Point children gives an array of
    ''' length 3. IsNullable:=False means a Nothing item is not written as an xsi:nil element.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlArrayItemAttribute("Point", GetType(PointsPoint), Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property Points() As PointsPoint()
        Get
            Return Me.pointsField
        End Get
        Set(ByVal value As PointsPoint())
            Me.pointsField = value
        End Set
    End Property

    ''' <summary>
    ''' Works like Points: a Components wrapper holds one Component element per array entry, and the
    ''' item element names are unqualified.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlArrayItemAttribute("Component", GetType(ComponentsComponent), Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property Components() As ComponentsComponent()
        Get
            Return Me.componentsField
        End Get
        Set(ByVal value As ComponentsComponent())
            Me.componentsField = value
        End Set
    End Property

    ''' <summary>
    ''' crown, leftRange and rightRange are unparsed text. Any range check, such as leftRange not
    ''' exceeding rightRange, is left to the caller.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property crown() As String
        Get
            Return Me.crownField
        End Get
        Set(ByVal value As String)
            Me.crownField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property leftRange() As String
        Get
            Return Me.leftRangeField
        End Get
        Set(ByVal value As String)
            Me.leftRangeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property rightRange() As String
        Get
            Return Me.rightRangeField
        End Get
        Set(ByVal value As String)
            Me.rightRangeField = value
        End Set
    End Property

    ''' <summary>
    ''' pivotFrom and pivotBy are independent text attributes. Nothing here ties pivotFrom to a
    ''' PointsPoint.name in the same section.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property pivotFrom() As String
        Get
            Return Me.pivotFromField
        End Get
        Set(ByVal value As String)
            Me.pivotFromField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property pivotBy() As String
        Get
            Return Me.pivotByField
        End Get
        Set(ByVal value As String)
            Me.pivotByField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property nonLinearCurveLength() As String
        Get
            Return Me.nonLinearCurveLengthField
        End Get
        Set(ByVal value As String)
            Me.nonLinearCurveLengthField = value
        End Set
    End Property

    ''' <summary>
    ''' name and oid are separate attributes, and either may be absent. Lookups that key on one of
    ''' them must handle Nothing.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property dragPoint() As String
        Get
            Return Me.dragPointField
        End Get
        Set(ByVal value As String)
            Me.dragPointField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property oid() As String
        Get
            Return Me.oidField
        End Get
        Set(ByVal value As String)
            Me.oidField = value
        End Set
    End Property

    ''' <summary>
    ''' translationDX and translationDY are kept as text, so no offset is applied to the stored
    ''' points when these values change.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property translationDX() As String
        Get
            Return Me.translationDXField
        End Get
        Set(ByVal value As String)
            Me.translationDXField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property translationDY() As String
        Get
            Return Me.translationDYField
        End Get
        Set(ByVal value As String)
            Me.translationDYField = value
        End Set
    End Property

    ''' <summary>
    ''' lastRevisedDate is text, not DateTime, so whatever format the XML holds is kept as is, and
    ''' no date parsing or time-zone handling happens on read.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lastRevisedDate() As String
        Get
            Return Me.lastRevisedDateField
        End Get
        Set(ByVal value As String)
            Me.lastRevisedDateField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property lastRevisedBy() As String
        Get
            Return Me.lastRevisedByField
        End Get
        Set(ByVal value As String)
            Me.lastRevisedByField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property revisedInIRD() As String
        Get
            Return Me.revisedInIRDField
        End Get
        Set(ByVal value As String)
            Me.revisedInIRDField = value
        End Set
    End Property
End Class

''' <summary>
''' Item type for SuperSection.Points. It holds a repeated Constraint child and eighteen text
''' attributes, none of which are required by this class.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class PointsPoint

    ''' <summary>
    ''' Constraint elements sit directly under each Point element with no wrapper, unlike the Points
    ''' list itself, which needs its wrapper.
    ''' </summary>
    Private constraintField() As PointsPointConstraint

    Private nameField As String

    Private featureNameField As String

    Private styleField As String

    Private includeInSubgradeField As String

    Private subgradeNameField As String

    Private xField As String

    Private yField As String

    Private infinteWidthField As String

    Private placePointAtIntersectionField As String

    Private seekIntersectionField As String

    Private doNotConstructField As String

    Private superTypeField As String

    Private superNonLinearLengthField As String

    Private transitionXField As String

    Private transitionYField As String

    Private styleConstraintNameField As String

    Private styleConstraintModeField As String

    Private styleConstraintRangeField As String

    ''' <summary>
    ''' Form Unqualified writes each Constraint element without a namespace, the same as the Point
    ''' items that contain it.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("Constraint", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Constraint() As PointsPointConstraint()
        Get
            Return Me.constraintField
        End Get
        Set(ByVal value As PointsPointConstraint())
            Me.constraintField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property featureName() As String
        Get
            Return Me.featureNameField
        End Get
        Set(ByVal value As String)
            Me.featureNameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property style() As String
        Get
            Return Me.styleField
        End Get
        Set(ByVal value As String)
            Me.styleField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property includeInSubgrade() As String
        Get
            Return Me.includeInSubgradeField
        End Get
        Set(ByVal value As String)
            Me.includeInSubgradeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property subgradeName() As String
        Get
            Return Me.subgradeNameField
        End Get
        Set(ByVal value As String)
            Me.subgradeNameField = value
        End Set
    End Property

    ''' <summary>
    ''' x and y are kept as text. A point read with x="-3.5" y="0.02" is written back with exactly
    ''' those strings.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property x() As String
        Get
            Return Me.xField
        End Get
        Set(ByVal value As String)
            Me.xField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property y() As String
        Get
            Return Me.yField
        End Get
        Set(ByVal value As String)
            Me.yField = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute is matched using this exact spelling, so renaming the property changes which
    ''' attribute is read and leaves existing values unread.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property infinteWidth() As String
        Get
            Return Me.infinteWidthField
        End Get
        Set(ByVal value As String)
            Me.infinteWidthField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property placePointAtIntersection() As String
        Get
            Return Me.placePointAtIntersectionField
        End Get
        Set(ByVal value As String)
            Me.placePointAtIntersectionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property seekIntersection() As String
        Get
            Return Me.seekIntersectionField
        End Get
        Set(ByVal value As String)
            Me.seekIntersectionField = value
        End Set
    End Property

    ''' <summary>
    ''' doNotConstruct, like the other flag-style attributes on this class, is text. Its meaning is
    ''' decided by whoever reads it.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property doNotConstruct() As String
        Get
            Return Me.doNotConstructField
        End Get
        Set(ByVal value As String)
            Me.doNotConstructField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superType() As String
        Get
            Return Me.superTypeField
        End Get
        Set(ByVal value As String)
            Me.superTypeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superNonLinearLength() As String
        Get
            Return Me.superNonLinearLengthField
        End Get
        Set(ByVal value As String)
            Me.superNonLinearLengthField = value
        End Set
    End Property

    ''' <summary>
    ''' transitionX and transitionY are stored separately from x and y, and neither pair is derived
    ''' from the other here.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property transitionX() As String
        Get
            Return Me.transitionXField
        End Get
        Set(ByVal value As String)
            Me.transitionXField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property transitionY() As String
        Get
            Return Me.transitionYField
        End Get
        Set(ByVal value As String)
            Me.transitionYField = value
        End Set
    End Property

    ''' <summary>
    ''' The three styleConstraint attributes are independent text values. Setting
    ''' styleConstraintName does not fill styleConstraintMode or styleConstraintRange.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property styleConstraintName() As String
        Get
            Return Me.styleConstraintNameField
        End Get
        Set(ByVal value As String)
            Me.styleConstraintNameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property styleConstraintMode() As String
        Get
            Return Me.styleConstraintModeField
        End Get
        Set(ByVal value As String)
            Me.styleConstraintModeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property styleConstraintRange() As String
        Get
            Return Me.styleConstraintRangeField
        End Get
        Set(ByVal value As String)
            Me.styleConstraintRangeField = value
        End Set
    End Property
End Class

''' <summary>
''' A leaf element made only of attributes. A point can carry several of these in its Constraint
''' array, each keeping type, value and its parent references as text.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class PointsPointConstraint

    Private typeField As String

    Private valueField As String

    Private parentField As String

    Private parametricLabelField As String

    Private parent2Field As String

    Private equationField As String

    Private surfaceField As String

    Private surfaceProjectionDirectionField As String

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' The setter parameter is named newValue rather than value so that it does not share the
    ''' property's own name, since VB identifiers ignore case.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal newValue As String)
            Me.valueField = newValue
        End Set
    End Property

    ''' <summary>
    ''' parent and parent2 are references held as text. Nothing here checks that they match any
    ''' PointsPoint.name.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property parent() As String
        Get
            Return Me.parentField
        End Get
        Set(ByVal value As String)
            Me.parentField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property parametricLabel() As String
        Get
            Return Me.parametricLabelField
        End Get
        Set(ByVal value As String)
            Me.parametricLabelField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property parent2() As String
        Get
            Return Me.parent2Field
        End Get
        Set(ByVal value As String)
            Me.parent2Field = value
        End Set
    End Property

    ''' <summary>
    ''' equation is stored verbatim and is not evaluated or parsed here.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property equation() As String
        Get
            Return Me.equationField
        End Get
        Set(ByVal value As String)
            Me.equationField = value
        End Set
    End Property

    ''' <summary>
    ''' surface and surfaceProjectionDirection are independent text, and either may be Nothing.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property surface() As String
        Get
            Return Me.surfaceField
        End Get
        Set(ByVal value As String)
            Me.surfaceField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property surfaceProjectionDirection() As String
        Get
            Return Me.surfaceProjectionDirectionField
        End Get
        Set(ByVal value As String)
            Me.surfaceProjectionDirectionField = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same attribute set as InRoadsRoadwayDesignerCorridorSuperStationEvent but is a separate
''' type, so the two cannot be assigned to each other.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class InRoadsRoadwayDesignerCorridorKeyStation

    Private internalStationField As String

    Private externalStationField As String

    Private externalStationNameField As String

    Private xLocationField As String

    Private yLocationField As String

    ''' <summary>
    ''' The station values are text, so sorting key stations numerically requires parsing them. A
    ''' string comparison orders "1000" before "200".
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property internalStation() As String
        Get
            Return Me.internalStationField
        End Get
        Set(ByVal value As String)
            Me.internalStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property externalStation() As String
        Get
            Return Me.externalStationField
        End Get
        Set(ByVal value As String)
            Me.externalStationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property externalStationName() As String
        Get
            Return Me.externalStationNameField
        End Get
        Set(ByVal value As String)
            Me.externalStationNameField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property xLocation() As String
        Get
            Return Me.xLocationField
        End Get
        Set(ByVal value As String)
            Me.xLocationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property yLocation() As String
        Get
            Return Me.yLocationField
        End Get
        Set(ByVal value As String)
            Me.yLocationField = value
        End Set
    End Property
End Class

''' <summary>
''' Item type for SuperSection.Components. It holds three repeated children that appear without
''' wrappers (Vertex, EndConditionTarget and CurveSetControl), two single text elements, and
''' twenty-four attributes.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 Global.System.SerializableAttribute(), _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"), _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class ComponentsComponent

    ''' <summary>
    ''' One entry for each Vertex child, in document order, and Nothing until assigned.
    ''' </summary>
    Private vertexField() As ComponentsComponentVertex

    Private topStrippingPointsField As String

    Private bottomStrippingPointsField As String

    ''' <summary>
    ''' EndConditionTarget and CurveSetControl arrays follow the same rule as Vertex: sibling
    ''' elements with no wrapper, and Nothing until assigned.
    ''' </summary>
    Private endConditionTargetField() As ComponentsComponentEndConditionTarget

    Private curveSetControlField() As ComponentsComponentCurveSetControl

    Private nameField As String

    Private nameOverrideField As String

    Private descriptionField As String

    Private materialField As String

    Private isClosedField As String

    Private excludeFromTriangulationField As String

    Private typeField As String

    Private useSuperNonLinearLengthField As String

    Private displayExpressionField As String

    Private parentComponentField As String

    Private strippingComponentDepthField As String

    Private strippingSurfaceDepthField As String

    Private strippingComponentDepthLabelField As String

    Private strippingSurfaceDepthLabelField As String

    Private strippingTopOptionField As String

    Private strippingBottomOptionField As String

    Private strippingTypeRemovalField As String

    Private strippingSurfaceField As String

    Private alternateSurfaceField As String

    Private superPointField As String

    Private superPivotField As String

    Private superInitialSlopeField As String

    Private superPointOffsetField As String

    Private superTurnTypeField As String

    <Global.System.Xml.Serialization.XmlElementAttribute("Vertex", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Vertex() As ComponentsComponentVertex()
        Get
            Return Me.vertexField
        End Get
        Set(ByVal value As ComponentsComponentVertex())
            Me.vertexField = value
        End Set
    End Property

    ''' <summary>
    ''' This is mapped as a single child element rather than an attribute, and its whole text
    ''' content becomes one unsplit string. A Nothing value omits the element on write, while an
    ''' empty string writes an empty element.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TopStrippingPoints() As String
        Get
            Return Me.topStrippingPointsField
        End Get
        Set(ByVal value As String)
            Me.topStrippingPointsField = value
        End Set
    End Property

    ''' <summary>
    ''' BottomStrippingPoints follows the same element-and-text rule as TopStrippingPoints, and the
    ''' two are independent of each other.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BottomStrippingPoints() As String
        Get
            Return Me.bottomStrippingPointsField
        End Get
        Set(ByVal value As String)
            Me.bottomStrippingPointsField = value
        End Set
    End Property

    ''' <summary>
    ''' Repeated EndConditionTarget elements become this array in document order, with no wrapper
    ''' element around them.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlElementAttribute("EndConditionTarget", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property EndConditionTarget() As ComponentsComponentEndConditionTarget()
        Get
            Return Me.endConditionTargetField
        End Get
        Set(ByVal value As ComponentsComponentEndConditionTarget())
            Me.endConditionTargetField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlElementAttribute("CurveSetControl", Form:=Global.System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CurveSetControl() As ComponentsComponentCurveSetControl()
        Get
            Return Me.curveSetControlField
        End Get
        Set(ByVal value As ComponentsComponentCurveSetControl())
            Me.curveSetControlField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' nameOverride is kept separately from name, and nothing here chooses between the two.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property nameOverride() As String
        Get
            Return Me.nameOverrideField
        End Get
        Set(ByVal value As String)
            Me.nameOverrideField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property material() As String
        Get
            Return Me.materialField
        End Get
        Set(ByVal value As String)
            Me.materialField = value
        End Set
    End Property

    ''' <summary>
    ''' isClosed and excludeFromTriangulation are text flags. Converting them with Boolean.Parse
    ''' throws on values such as "1".
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property isClosed() As String
        Get
            Return Me.isClosedField
        End Get
        Set(ByVal value As String)
            Me.isClosedField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property excludeFromTriangulation() As String
        Get
            Return Me.excludeFromTriangulationField
        End Get
        Set(ByVal value As String)
            Me.excludeFromTriangulationField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property useSuperNonLinearLength() As String
        Get
            Return Me.useSuperNonLinearLengthField
        End Get
        Set(ByVal value As String)
            Me.useSuperNonLinearLengthField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property displayExpression() As String
        Get
            Return Me.displayExpressionField
        End Get
        Set(ByVal value As String)
            Me.displayExpressionField = value
        End Set
    End Property

    ''' <summary>
    ''' parentComponent is a reference held as text. Nothing here checks that it names another
    ''' component in the same Components list.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property parentComponent() As String
        Get
            Return Me.parentComponentField
        End Get
        Set(ByVal value As String)
            Me.parentComponentField = value
        End Set
    End Property

    ''' <summary>
    ''' The stripping depth and its label are separate attributes, so setting one leaves the other
    ''' unchanged. Edits that change a depth must update its label separately if the two are meant
    ''' to agree.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingComponentDepth() As String
        Get
            Return Me.strippingComponentDepthField
        End Get
        Set(ByVal value As String)
            Me.strippingComponentDepthField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingSurfaceDepth() As String
        Get
            Return Me.strippingSurfaceDepthField
        End Get
        Set(ByVal value As String)
            Me.strippingSurfaceDepthField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingComponentDepthLabel() As String
        Get
            Return Me.strippingComponentDepthLabelField
        End Get
        Set(ByVal value As String)
            Me.strippingComponentDepthLabelField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingSurfaceDepthLabel() As String
        Get
            Return Me.strippingSurfaceDepthLabelField
        End Get
        Set(ByVal value As String)
            Me.strippingSurfaceDepthLabelField = value
        End Set
    End Property

    ''' <summary>
    ''' strippingTopOption and strippingBottomOption are independent text options, and
    ''' strippingTypeRemoval is stored alongside them without any checks.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingTopOption() As String
        Get
            Return Me.strippingTopOptionField
        End Get
        Set(ByVal value As String)
            Me.strippingTopOptionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingBottomOption() As String
        Get
            Return Me.strippingBottomOptionField
        End Get
        Set(ByVal value As String)
            Me.strippingBottomOptionField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingTypeRemoval() As String
        Get
            Return Me.strippingTypeRemovalField
        End Get
        Set(ByVal value As String)
            Me.strippingTypeRemovalField = value
        End Set
    End Property

    ''' <summary>
    ''' strippingSurface and alternateSurface hold surface references as text, and either may be
    ''' Nothing.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property strippingSurface() As String
        Get
            Return Me.strippingSurfaceField
        End Get
        Set(ByVal value As String)
            Me.strippingSurfaceField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property alternateSurface() As String
        Get
            Return Me.alternateSurfaceField
        End Get
        Set(ByVal value As String)
            Me.alternateSurfaceField = value
        End Set
    End Property

    ''' <summary>
    ''' The super attributes (point, pivot, initial slope, offset and turn type) are independent
    ''' text. Numeric ones such as superInitialSlope must be parsed by the caller, with the same
    ''' culture concerns as the other numeric attributes.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superPoint() As String
        Get
            Return Me.superPointField
        End Get
        Set(ByVal value As String)
            Me.superPointField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superPivot() As String
        Get
            Return Me.superPivotField
        End Get
        Set(ByVal value As String)
            Me.superPivotField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superInitialSlope() As String
        Get
            Return Me.superInitialSlopeField
        End Get
        Set(ByVal value As String)
            Me.superInitialSlopeField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superPointOffset() As String
        Get
            Return Me.superPointOffsetField
        End Get
        Set(ByVal value As String)
            Me.superPointOffsetField = value
        End Set
    End Property

    ''' <summary>
    ''' superTurnType is the last attribute of the class. Like every other member here, it is
    ''' Nothing when the attribute is absent and is not written when it is left Nothing.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property superTurnType() As String
        Get
            Return Me.superTurnTypeField
        End Get
        Set(ByVal value As String)
            Me.superTurnTypeField = value
        End Set
    End Property
End Class

#End Region
