' Holds XML data in plain classes that XmlSerializer reads and writes: component end-condition
' targets and vertices, plus corridor critical stations, end-condition exceptions, labeled
' constraints and template drops. Each class keeps one private backing field per property, and
' each accessor only reads or writes that field, with no checks or conversion. Scalar properties
' map to XML attributes named after the property and are stored as text, while array properties
' map to repeated child elements with no wrapper element. No class here turns the text into
' numbers or flags.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization


''' <summary>
''' AnonymousType:=True tells XmlSerializer that this class matches a schema type with no name of
''' its own, so only element and attribute names appear in the XML. Serializable lets the runtime's
''' formatters copy the private fields. DebuggerStepThrough makes the debugger step over these
''' accessors.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class ComponentsComponentEndConditionTarget
    
    ''' <summary>
    ''' Backing field for the targetName attribute. Nothing means the attribute was absent when
    ''' read, and the attribute is left out when written.
    ''' </summary>
    Private targetNameField As String
    
    ''' <summary>
    ''' Offsets are kept exactly as read, so "2.5" stays the string "2.5", and no sign or range
    ''' check happens here.
    ''' </summary>
    Private horzOffsetField As String
    
    Private vertOffsetField As String
    
    ''' <summary>
    ''' A count held as text: "3" and "abc" both deserialize without error, because the field is
    ''' String.
    ''' </summary>
    Private maximumBenchStepsField As String
    
    Private benchDatumField As String
    
    Private benchStepField As String
    
    ''' <summary>
    ''' Like the other attributes, this length is stored unparsed, so a units suffix or a comma
    ''' decimal passes through untouched.
    ''' </summary>
    Private slopeRoundingLengthField As String
    
    ''' <summary>
    ''' Priority is text, so comparing "10" with "9" as strings puts "10" first. Order numerically
    ''' only after parsing.
    ''' </summary>
    Private priorityField As String
    
    Private targetTypeField As String
    
    ''' <summary>
    ''' A flag stored as a string, so this class does not restrict it to true or false spellings.
    ''' </summary>
    Private useBenchingField As String
    
    ''' <summary>
    ''' Independent of useBenching. Setting one field never changes the other.
    ''' </summary>
    Private useDatumField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetName() As String
        Get
            ' Returns the field with no default substituted, so a missing attribute reads back as
            ' Nothing.
            Return Me.targetNameField
        End Get
        Set
            ' Stores value unchecked. XmlSerializer calls this setter once for each attribute it
            ' finds.
            Me.targetNameField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property horzOffset() As String
        Get
            Return Me.horzOffsetField
        End Get
        Set
            Me.horzOffsetField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property vertOffset() As String
        Get
            Return Me.vertOffsetField
        End Get
        Set
            Me.vertOffsetField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property maximumBenchSteps() As String
        Get
            Return Me.maximumBenchStepsField
        End Get
        Set
            Me.maximumBenchStepsField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property benchDatum() As String
        Get
            Return Me.benchDatumField
        End Get
        Set
            Me.benchDatumField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property benchStep() As String
        Get
            Return Me.benchStepField
        End Get
        Set
            Me.benchStepField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property slopeRoundingLength() As String
        Get
            Return Me.slopeRoundingLengthField
        End Get
        Set
            Me.slopeRoundingLengthField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property priority() As String
        Get
            Return Me.priorityField
        End Get
        Set
            Me.priorityField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property targetType() As String
        Get
            Return Me.targetTypeField
        End Get
        Set
            Me.targetTypeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useBenching() As String
        Get
            Return Me.useBenchingField
        End Get
        Set
            Me.useBenchingField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property useDatum() As String
        Get
            Return Me.useDatumField
        End Get
        Set
            Me.useDatumField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class ComponentsComponentVertex
    
    ''' <summary>
    ''' The only attribute of a vertex element. Without it, the element round-trips as an empty
    ''' element.
    ''' </summary>
    Private nameField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            ' Returns Nothing when the name attribute was absent.
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridorCriticalStation
    
    ''' <summary>
    ''' The internal and external station values are stored separately. Setting one never updates
    ''' the other or externalStationName.
    ''' </summary>
    Private internalStationField As String
    
    Private externalStationField As String
    
    Private externalStationNameField As String
    
    ''' <summary>
    ''' Coordinates kept as strings, so "1000.50" round-trips with its trailing zero instead of
    ''' going through a Double.
    ''' </summary>
    Private xLocationField As String
    
    Private yLocationField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property internalStation() As String
        Get
            ' Plain read of the stored text. No lookup or conversion against the other station
            ' fields.
            Return Me.internalStationField
        End Get
        Set
            Me.internalStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property externalStation() As String
        Get
            Return Me.externalStationField
        End Get
        Set
            Me.externalStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property externalStationName() As String
        Get
            Return Me.externalStationNameField
        End Get
        Set
            Me.externalStationNameField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property xLocation() As String
        Get
            Return Me.xLocationField
        End Get
        Set
            Me.xLocationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property yLocation() As String
        Get
            Return Me.yLocationField
        End Get
        Set
            ' Assigns the y coordinate alone. Keeping it paired with xLocation is left to the
            ' caller.
            Me.yLocationField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridorEndConditionException
    
    ''' <summary>
    ''' Because of XmlElementAttribute, each StartStation child element becomes one array entry.
    ''' Three such elements give an array of length 3, in document order.
    ''' </summary>
    Private startStationField() As StartStation
    
    ''' <summary>
    ''' StopStation entries are held apart from StartStation entries. Nothing here checks that the
    ''' two arrays have equal lengths or line up by index.
    ''' </summary>
    Private stopStationField() As StopStation
    
    ''' <summary>
    ''' Template child elements are collected the same way, and a Nothing array writes no Template
    ''' elements.
    ''' </summary>
    Private templateField() As Template
    
    ''' <summary>
    ''' Backs the [type] property. The brackets escape the Visual Basic keyword Type, and the XML
    ''' attribute is still named type.
    ''' </summary>
    Private typeField As String
    
    ''' <summary>
    ''' Flag held as text like the enabled field, with no parsing.
    ''' </summary>
    Private backboneOnlyField As String
    
    Private descriptionField As String
    
    ''' <summary>
    ''' Text, not Boolean, so a value such as "1" or "yes" is kept exactly as read.
    ''' </summary>
    Private enabledField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StartStation")>  _
    Public Property StartStation() As StartStation()
        Get
            ' Returns the stored array itself, so changing an element through the result changes
            ' this object.
            Return Me.startStationField
        End Get
        Set
            ' Replaces the whole array reference. There is no per-element add, so appending means
            ' building a new array.
            Me.startStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StopStation")>  _
    Public Property StopStation() As StopStation()
        Get
            Return Me.stopStationField
        End Get
        Set
            Me.stopStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Template")>  _
    Public Property Template() As Template()
        Get
            Return Me.templateField
        End Get
        Set
            Me.templateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property backboneOnly() As String
        Get
            Return Me.backboneOnlyField
        End Get
        Set
            Me.backboneOnlyField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property enabled() As String
        Get
            Return Me.enabledField
        End Get
        Set
            Me.enabledField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridorLabeledConstraint
    
    ''' <summary>
    ''' The same flattened StartStation mapping as in the exception class. The arrays of the two
    ''' classes share nothing.
    ''' </summary>
    Private startStationField() As StartStation
    
    Private stopStationField() As StopStation
    
    ''' <summary>
    ''' Text attribute. Duplicates across constraints are not detected here.
    ''' </summary>
    Private labelField As String
    
    ''' <summary>
    ''' Start and stop values are unparsed strings. Nothing ties them to each other or to the
    ''' station arrays.
    ''' </summary>
    Private startValueField As String
    
    Private stopValueField As String
    
    ''' <summary>
    ''' Escaped [type] property again, serialized as the attribute type.
    ''' </summary>
    Private typeField As String
    
    Private enabledField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StartStation")>  _
    Public Property StartStation() As StartStation()
        Get
            Return Me.startStationField
        End Get
        Set
            Me.startStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StopStation")>  _
    Public Property StopStation() As StopStation()
        Get
            ' Hands back the same array instance that the setter stored.
            Return Me.stopStationField
        End Get
        Set
            Me.stopStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property label() As String
        Get
            Return Me.labelField
        End Get
        Set
            Me.labelField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property startValue() As String
        Get
            Return Me.startValueField
        End Get
        Set
            Me.startValueField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property stopValue() As String
        Get
            Return Me.stopValueField
        End Get
        Set
            Me.stopValueField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [type]() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property enabled() As String
        Get
            Return Me.enabledField
        End Get
        Set
            Me.enabledField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridorTemplateDrop
    
    ''' <summary>
    ''' Template drops hold StartStation and Template elements, but no StopStation list.
    ''' </summary>
    Private startStationField() As StartStation
    
    Private templateField() As Template
    
    ''' <summary>
    ''' The interval is text, so zero, negative or non-numeric values are all accepted as given.
    ''' </summary>
    Private intervalField As String
    
    ''' <summary>
    ''' Stored and written back verbatim. Uniqueness across drops is not checked here.
    ''' </summary>
    Private oidField As String
    
    ''' <summary>
    ''' Plain text naming the template library. No file or path check is made.
    ''' </summary>
    Private templateLibraryField As String
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("StartStation")>  _
    Public Property StartStation() As StartStation()
        Get
            Return Me.startStationField
        End Get
        Set
            Me.startStationField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Template")>  _
    Public Property Template() As Template()
        Get
            Return Me.templateField
        End Get
        Set
            Me.templateField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property interval() As String
        Get
            Return Me.intervalField
        End Get
        Set
            Me.intervalField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property oid() As String
        Get
            Return Me.oidField
        End Get
        Set
            Me.oidField = value
        End Set
    End Property
    
    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property templateLibrary() As String
        Get
            ' Returns Nothing when the templateLibrary attribute is absent.
            Return Me.templateLibraryField
        End Get
        Set
            ' Last setter in the file. Like every other setter here, it only overwrites the field.
            Me.templateLibraryField = value
        End Set
    End Property
End Class
