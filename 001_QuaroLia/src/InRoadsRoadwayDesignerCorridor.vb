' Describes one corridor for XmlSerializer. Fourteen child-element arrays, such as template drops,
' start and stop stations and transitions, are written flat: each entry is a repeated element
' directly under the corridor, with no wrapper. Eleven string attributes carry its name, style,
' source type, two parent name and oid pairs, and revision data. Reading fills each array from the
' matching repeated elements through the setters, and writing walks the getters. No member
' validates, converts or cross-checks its value, so the consumer owns parsing numbers and flags
' and resolving names.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridor
    
    ''' <summary>
    ''' Each array field stays Nothing when the XML has no element of its kind, because
    ''' XmlSerializer only creates the array once it reads a matching element. Any code that loops
    ''' over these must test for Nothing first.
    ''' </summary>
    Private templateDropField() As InRoadsRoadwayDesignerCorridorTemplateDrop
    
    ''' <summary>
    ''' StartStation and StopStation use their own root-capable types rather than corridor-prefixed
    ''' nested types, so the same classes can also be serialized as standalone documents.
    ''' </summary>
    Private startStationField() As StartStation
    
    Private stopStationField() As StopStation
    
    Private transitionField() As InRoadsRoadwayDesignerCorridorTransition
    
    Private displayReferenceField() As InRoadsRoadwayDesignerCorridorDisplayReference
    
    Private hVControlField() As InRoadsRoadwayDesignerCorridorHVControl
    
    ''' <summary>
    ''' The fields are declared in a different order from the properties below. XmlSerializer
    ''' ignores private fields, so field order has no effect on the XML.
    ''' </summary>
    Private endConditionExceptionField() As InRoadsRoadwayDesignerCorridorEndConditionException
    
    Private superSectionField() As InRoadsRoadwayDesignerCorridorSuperSection
    
    Private keyStationField() As InRoadsRoadwayDesignerCorridorKeyStation
    
    Private criticalStationField() As InRoadsRoadwayDesignerCorridorCriticalStation
    
    Private superStationEventField() As InRoadsRoadwayDesignerCorridorSuperStationEvent
    
    Private targetAliasField() As InRoadsRoadwayDesignerCorridorTargetAlias
    
    Private labeledConstraintField() As InRoadsRoadwayDesignerCorridorLabeledConstraint
    
    Private clippingOptionField() As InRoadsRoadwayDesignerCorridorClippingOption
    
    ''' <summary>
    ''' The string fields from here on back XmlAttribute properties, so each is written as an
    ''' attribute of the Corridor element. A field left Nothing produces no attribute.
    ''' </summary>
    Private nameField As String
    
    Private surfaceStyleField As String
    
    Private sourceTypeField As String
    
    ''' <summary>
    ''' parent1Name and oid1 form one pair, and parent2Name and oid2 another. Each member is set on
    ''' its own, so nothing keeps the two halves of a pair in step.
    ''' </summary>
    Private parent1NameField As String
    
    Private oid1Field As String
    
    Private parent2NameField As String
    
    Private oid2Field As String
    
    ''' <summary>
    ''' maxRoundingTangent is kept as text, so a value such as 0.50 round-trips exactly as written,
    ''' with no rounding or culture conversion.
    ''' </summary>
    Private maxRoundingTangentField As String
    
    ''' <summary>
    ''' useStationLimits is text, not Boolean, so code that treats it as a flag must decide which
    ''' spellings count as true.
    ''' </summary>
    Private useStationLimitsField As String
    
    Private lastRevisedDateField As String
    
    Private lastRevisedByField As String
    
    ''' <summary>
    ''' Each XmlElement array here is flattened: a corridor with two template drops is written as
    ''' two sibling TemplateDrop elements, and reading them back yields an array of length two.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TemplateDrop", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TemplateDrop() As InRoadsRoadwayDesignerCorridorTemplateDrop()
        Get
            Return Me.templateDropField
        End Get
        Set
            ' The setter keeps the given array reference without copying it, so changes made later
            ' through the caller's array are visible through this property.
            Me.templateDropField = value
        End Set
    End Property
    
    ''' <summary>
    ''' StartStation and StopStation carry no explicit Form setting, unlike the other element arrays
    ''' here, so they use the serializer's default form for their element names.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("StartStation")>  _
    Public Property StartStation() As StartStation()
        Get
            Return Me.startStationField
        End Get
        Set
            Me.startStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("StopStation")>  _
    Public Property StopStation() As StopStation()
        Get
            Return Me.stopStationField
        End Get
        Set
            Me.stopStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Transition", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Transition() As InRoadsRoadwayDesignerCorridorTransition()
        Get
            Return Me.transitionField
        End Get
        Set
            Me.transitionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("DisplayReference", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property DisplayReference() As InRoadsRoadwayDesignerCorridorDisplayReference()
        Get
            Return Me.displayReferenceField
        End Get
        Set
            Me.displayReferenceField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("HVControl", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property HVControl() As InRoadsRoadwayDesignerCorridorHVControl()
        Get
            Return Me.hVControlField
        End Get
        Set
            Me.hVControlField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer writes child elements in the order the properties are declared, so
    ''' SuperSection comes out before KeyStation and EndConditionException. Moving a property
    ''' changes where its elements appear in the written XML.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SuperSection", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SuperSection() As InRoadsRoadwayDesignerCorridorSuperSection()
        Get
            Return Me.superSectionField
        End Get
        Set
            Me.superSectionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("KeyStation", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property KeyStation() As InRoadsRoadwayDesignerCorridorKeyStation()
        Get
            Return Me.keyStationField
        End Get
        Set
            Me.keyStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("EndConditionException", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property EndConditionException() As InRoadsRoadwayDesignerCorridorEndConditionException()
        Get
            Return Me.endConditionExceptionField
        End Get
        Set
            Me.endConditionExceptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("CriticalStation", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property CriticalStation() As InRoadsRoadwayDesignerCorridorCriticalStation()
        Get
            Return Me.criticalStationField
        End Get
        Set
            Me.criticalStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SuperStationEvent", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property SuperStationEvent() As InRoadsRoadwayDesignerCorridorSuperStationEvent()
        Get
            Return Me.superStationEventField
        End Get
        Set
            Me.superStationEventField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("TargetAlias", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property TargetAlias() As InRoadsRoadwayDesignerCorridorTargetAlias()
        Get
            Return Me.targetAliasField
        End Get
        Set
            Me.targetAliasField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("LabeledConstraint", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property LabeledConstraint() As InRoadsRoadwayDesignerCorridorLabeledConstraint()
        Get
            Return Me.labeledConstraintField
        End Get
        Set
            Me.labeledConstraintField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Each ClippingOption entry names its clipping corridor only as text, and no lookup against
    ''' other Corridor elements happens here.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ClippingOption", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property ClippingOption() As InRoadsRoadwayDesignerCorridorClippingOption()
        Get
            Return Me.clippingOptionField
        End Get
        Set
            Me.clippingOptionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' name, InRoadsRoadwayDesigner.lastActiveCorridor and ClippingOption.clippingCorridor are all
    ''' plain strings, so any link between them is resolved by the consumer, not here.
    ''' </summary>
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
    Public Property surfaceStyle() As String
        Get
            Return Me.surfaceStyleField
        End Get
        Set
            Me.surfaceStyleField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property sourceType() As String
        Get
            Return Me.sourceTypeField
        End Get
        Set
            Me.sourceTypeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parent1Name() As String
        Get
            Return Me.parent1NameField
        End Get
        Set
            Me.parent1NameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property oid1() As String
        Get
            Return Me.oid1Field
        End Get
        Set
            Me.oid1Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property parent2Name() As String
        Get
            Return Me.parent2NameField
        End Get
        Set
            Me.parent2NameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property oid2() As String
        Get
            Return Me.oid2Field
        End Get
        Set
            Me.oid2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property maxRoundingTangent() As String
        Get
            Return Me.maxRoundingTangentField
        End Get
        Set
            Me.maxRoundingTangentField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useStationLimits() As String
        Get
            Return Me.useStationLimitsField
        End Get
        Set
            Me.useStationLimitsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' lastRevisedDate is an unparsed string, so its format is whatever the XML held. Comparing two
    ''' values as strings need not follow date order.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedDate() As String
        Get
            Return Me.lastRevisedDateField
        End Get
        Set
            Me.lastRevisedDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedBy() As String
        Get
            Return Me.lastRevisedByField
        End Get
        Set
            Me.lastRevisedByField = value
        End Set
    End Property
    
End Class
