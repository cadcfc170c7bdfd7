' Holds XML metadata as plain objects that XmlSerializer fills when reading and walks when
' writing: feature codes, handheld form settings, instrument calibration entries, main menu
' defaults and text box default settings. Each class pairs private fields with public properties,
' and the serialization attributes on each property decide whether a value comes from a child
' element or from an XML attribute. Data nests downward: a handheld forms object holds Calibration
' entries, which hold Make entries, which hold Model entries, which hold CommParameters entries.
' Every leaf value stays a String and nothing is checked or converted here, so parsing numbers,
' flags and codes is left to the code that reads these objects. No state is shared between
' instances, and calls need no order, but any array or string can be Nothing when its XML is
' absent.
Option Strict Off
Option Explicit On


''' <summary>
''' AnonymousType:=True marks this as a type with no named schema type, so the serializer reaches it
''' only through the property that refers to it. DebuggerStepThrough makes the debugger step over
''' these accessors. The class groups ten lists, and each list maps to zero or more sibling elements
''' that sit directly inside the parent, with no wrapper element around them.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBox

    ''' <summary>
    ''' Every backing array starts as Nothing and stays Nothing when the XML has no element of that
    ''' name. Callers must test for Nothing before indexing or reading Length.
    ''' </summary>
    Private horizDistField() As HorizDist

    Private distPPMField() As DistPPM

    Private horizAngleField() As HorizAngle

    Private azimuthField() As Azimuth

    Private trigLevelingField() As TrigLeveling

    ''' <summary>
    ''' This field and the three tolerance fields use small nested classes that carry only a value
    ''' attribute. The other six fields use element types declared elsewhere.
    ''' </summary>
    Private trigLevelingPPMField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxTrigLevelingPPM

    Private diffLevelingField() As DiffLeveling

    Private horizDistToleranceField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizDistTolerance

    Private horizAngleToleranceField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizAngleTolerance

    Private elevDistToleranceField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxElevDistTolerance

    ''' <summary>
    ''' XmlElementAttribute on an array property writes each item as its own HorizDist element. For
    ''' example, an array of two items is written as two consecutive HorizDist siblings, and reading
    ''' them back gives a length-2 array in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("HorizDist")> _
    Public Property HorizDist() As HorizDist()
        Get
            ' The getter hands back the stored array reference itself. Replacing an item of the
            ' returned array therefore changes this object's content.
            Return Me.horizDistField
        End Get
        Set(ByVal value As HorizDist())
            ' Assigning an array in VB stores the reference, not a copy. Later edits to the
            ' caller's array show through this property.
            Me.horizDistField = value
        End Set
    End Property

    ''' <summary>
    ''' This property and the other untyped-form element properties omit Form, so their namespace
    ''' qualification follows the serializer's default. The properties that set Unqualified
    ''' explicitly behave differently.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DistPPM")> _
    Public Property DistPPM() As DistPPM()
        Get
            Return Me.distPPMField
        End Get
        Set(ByVal value As DistPPM())
            Me.distPPMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("HorizAngle")> _
    Public Property HorizAngle() As HorizAngle()
        Get
            Return Me.horizAngleField
        End Get
        Set(ByVal value As HorizAngle())
            Me.horizAngleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Azimuth")> _
    Public Property Azimuth() As Azimuth()
        Get
            Return Me.azimuthField
        End Get
        Set(ByVal value As Azimuth())
            Me.azimuthField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("TrigLeveling")> _
    Public Property TrigLeveling() As TrigLeveling()
        Get
            Return Me.trigLevelingField
        End Get
        Set(ByVal value As TrigLeveling())
            Me.trigLevelingField = value
        End Set
    End Property

    ''' <summary>
    ''' Form Unqualified writes TrigLevelingPPM with no namespace prefix, even when the enclosing
    ''' type is in a namespace. On reading, the serializer looks for the unqualified name, so a
    ''' namespace-qualified TrigLevelingPPM element would not match this property.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TrigLevelingPPM", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TrigLevelingPPM() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxTrigLevelingPPM()
        Get
            Return Me.trigLevelingPPMField
        End Get
        Set(ByVal value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxTrigLevelingPPM())
            Me.trigLevelingPPMField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("DiffLeveling")> _
    Public Property DiffLeveling() As DiffLeveling()
        Get
            Return Me.diffLevelingField
        End Get
        Set(ByVal value As DiffLeveling())
            Me.diffLevelingField = value
        End Set
    End Property

    ''' <summary>
    ''' Each of the three tolerance lists uses its own one-attribute class. A HorizDistTolerance
    ''' item cannot be assigned into HorizAngleTolerance without copying its value into a new object
    ''' of the other type.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("HorizDistTolerance", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HorizDistTolerance() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizDistTolerance()
        Get
            Return Me.horizDistToleranceField
        End Get
        Set(ByVal value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizDistTolerance())
            Me.horizDistToleranceField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("HorizAngleTolerance", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HorizAngleTolerance() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizAngleTolerance()
        Get
            Return Me.horizAngleToleranceField
        End Get
        Set(ByVal value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizAngleTolerance())
            Me.horizAngleToleranceField = value
        End Set
    End Property

    ''' <summary>
    ''' As with the other tolerance properties, an absent ElevDistTolerance element leaves this
    ''' array as Nothing rather than empty.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ElevDistTolerance", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ElevDistTolerance() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxElevDistTolerance()
        Get
            Return Me.elevDistToleranceField
        End Get
        Set(ByVal value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxElevDistTolerance())
            Me.elevDistToleranceField = value
        End Set
    End Property
End Class

''' <summary>
''' Wraps a single string carried in an attribute named value. For example, an element
''' TrigLevelingPPM with value="5" reads back as the string "5". Because nothing is parsed, "5" and
''' "5.0" are kept as different text.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxTrigLevelingPPM

    ''' <summary>
    ''' Starts as Nothing and stays Nothing when the value attribute is missing. On writing, a
    ''' Nothing value leaves the attribute out, so a round trip keeps the absence.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' XmlAttributeAttribute with no name uses the property name, so the XML attribute is literally
    ''' value. The setter's parameter has the same name, and inside the setter it refers to the
    ''' incoming argument, not to the property.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' This class has the same single value attribute as the TrigLevelingPPM class. Because it is a
''' separate type, it binds only to the HorizDistTolerance element.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizDistTolerance

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' This class has the same shape as the other tolerance holders, and it binds only to
''' HorizAngleTolerance elements. An empty attribute value="" reads back as an empty string, not as
''' Nothing.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxHorizAngleTolerance

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' This class has the same shape again, for ElevDistTolerance elements. Any check that the text is
''' numeric has to happen in the consumer.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBoxElevDistTolerance

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' A container whose only content is a list of FeatureCode elements.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataFeatureCodes

    Private featureCodeField() As SOLVETRAMetaDataFeatureCodesFeatureCode

    ''' <summary>
    ''' Three FeatureCode children inside FeatureCodes give an array of length 3 in document order.
    ''' With no children, the array stays Nothing, so loops over it need a Nothing check first.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("FeatureCode", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property FeatureCode() As SOLVETRAMetaDataFeatureCodesFeatureCode()
        Get
            Return Me.featureCodeField
        End Get
        Set(ByVal value As SOLVETRAMetaDataFeatureCodesFeatureCode())
            Me.featureCodeField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries all ten values as attributes on one FeatureCode element, with no child elements. A
''' missing attribute leaves its property Nothing, and a Nothing property is left out when writing.
''' An attribute written as an empty string comes back as "", which is distinct from Nothing.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataFeatureCodesFeatureCode

    ''' <summary>
    ''' Every field here is a String with no default value. A code's type, units or geometry are
    ''' never checked against a fixed set in this class.
    ''' </summary>
    Private fc_typeField As String

    Private geometryField As String

    Private unitsField As String

    Private featureField As String

    Private aliasField As String

    Private promptField As String

    Private dtm_attribField As String

    Private zoneField As String

    Private point_prefixField As String

    Private builder_templateField As String

    ''' <summary>
    ''' Attribute names come straight from the property names, underscores included. Renaming a
    ''' property, for example fc_type, changes which XML attribute is read and written unless an
    ''' AttributeName is added.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property fc_type() As String
        Get
            Return Me.fc_typeField
        End Get
        Set(ByVal value As String)
            Me.fc_typeField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as raw text, so two spellings or cases of the same geometry word are kept as two
    ''' different values.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    ''' <summary>
    ''' Units are free text here. Nothing ties this value to the Units elements of the handheld form
    ''' classes.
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

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property feature() As String
        Get
            Return Me.featureField
        End Get
        Set(ByVal value As String)
            Me.featureField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets are needed because Alias is a reserved word in VB. The serializer uses the bare
    ''' member name, so the XML attribute is alias without brackets.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property [alias]() As String
        Get
            Return Me.aliasField
        End Get
        Set(ByVal value As String)
            Me.aliasField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property prompt() As String
        Get
            Return Me.promptField
        End Get
        Set(ByVal value As String)
            Me.promptField = value
        End Set
    End Property

    ''' <summary>
    ''' This is an attribute on FeatureCode, while the form classes carry an Attribute child
    ''' element. The two are not linked by this code.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property dtm_attrib() As String
        Get
            Return Me.dtm_attribField
        End Get
        Set(ByVal value As String)
            Me.dtm_attribField = value
        End Set
    End Property

    ''' <summary>
    ''' Zone is an XML attribute here. The form classes read Zone from a child element instead, so
    ''' the same text appears in different XML shapes.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property

    ''' <summary>
    ''' Kept exactly as written, including any leading or trailing spaces, because the serializer
    ''' does not trim attribute text.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property point_prefix() As String
        Get
            Return Me.point_prefixField
        End Get
        Set(ByVal value As String)
            Me.point_prefixField = value
        End Set
    End Property

    ''' <summary>
    ''' This is the last of the ten attributes. Like the others, it is optional, and when it is
    ''' missing the value is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property builder_template() As String
        Get
            Return Me.builder_templateField
        End Get
        Set(ByVal value As String)
            Me.builder_templateField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds nine lists, one for each form kind. Each list maps to repeated unqualified child elements.
''' Unlike FeatureCode, the form classes keep their values in child elements rather than in XML
''' attributes.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldForms

    ''' <summary>
    ''' Calibration entries start the instrument tree: Calibration holds Make, Make holds Model, and
    ''' Model holds CommParameters.
    ''' </summary>
    Private calibrationField() As SOLVETRAMetaDataHandheldFormsCalibration

    Private chainField() As SOLVETRAMetaDataHandheldFormsChain

    Private controlPointField() As SOLVETRAMetaDataHandheldFormsControlPoint

    Private controlPointSettingsField() As SOLVETRAMetaDataHandheldFormsControlPointSettings

    Private hVDObservationsField() As SOLVETRAMetaDataHandheldFormsHVDObservations

    Private segmentHeaderField() As SOLVETRAMetaDataHandheldFormsSegmentHeader

    Private setupField() As SOLVETRAMetaDataHandheldFormsSetup

    Private sORObservationsField() As SOLVETRAMetaDataHandheldFormsSORObservations

    Private tapingField() As SOLVETRAMetaDataHandheldFormsTaping

    ''' <summary>
    ''' Each Calibration child becomes one array item. Having more than one Calibration element is
    ''' allowed by this array mapping.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Calibration", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Calibration() As SOLVETRAMetaDataHandheldFormsCalibration()
        Get
            Return Me.calibrationField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsCalibration())
            Me.calibrationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Chain", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Chain() As SOLVETRAMetaDataHandheldFormsChain()
        Get
            Return Me.chainField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsChain())
            Me.chainField = value
        End Set
    End Property

    ''' <summary>
    ''' ControlPoint, Setup, SORObservations, HVDObservations and Taping all carry Geometry,
    ''' Attribute and Zone, but they share no base class. Code that handles those three values must
    ''' deal with each type on its own.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ControlPoint", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ControlPoint() As SOLVETRAMetaDataHandheldFormsControlPoint()
        Get
            Return Me.controlPointField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsControlPoint())
            Me.controlPointField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("ControlPointSettings", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ControlPointSettings() As SOLVETRAMetaDataHandheldFormsControlPointSettings()
        Get
            Return Me.controlPointSettingsField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsControlPointSettings())
            Me.controlPointSettingsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("HVDObservations", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property HVDObservations() As SOLVETRAMetaDataHandheldFormsHVDObservations()
        Get
            Return Me.hVDObservationsField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsHVDObservations())
            Me.hVDObservationsField = value
        End Set
    End Property

    ''' <summary>
    ''' SegmentHeader items hold only a Units element, so this list can be present while every Units
    ''' inside it is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SegmentHeader", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SegmentHeader() As SOLVETRAMetaDataHandheldFormsSegmentHeader()
        Get
            Return Me.segmentHeaderField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsSegmentHeader())
            Me.segmentHeaderField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Setup", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Setup() As SOLVETRAMetaDataHandheldFormsSetup()
        Get
            Return Me.setupField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsSetup())
            Me.setupField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("SORObservations", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SORObservations() As SOLVETRAMetaDataHandheldFormsSORObservations()
        Get
            Return Me.sORObservationsField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsSORObservations())
            Me.sORObservationsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Taping", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Taping() As SOLVETRAMetaDataHandheldFormsTaping()
        Get
            Return Me.tapingField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsTaping())
            Me.tapingField = value
        End Set
    End Property
End Class

''' <summary>
''' TestMode is a single child element and not an array. Make is a repeated child element, so one
''' Calibration can list several makes.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsCalibration

    Private testModeField As String

    Private makeField() As SOLVETRAMetaDataHandheldFormsCalibrationMake

    ''' <summary>
    ''' XmlElementAttribute with no name takes the element name TestMode from the property. Its
    ''' content stays as text, with no Boolean or numeric conversion.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TestMode() As String
        Get
            Return Me.testModeField
        End Get
        Set(ByVal value As String)
            Me.testModeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Make", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Make() As SOLVETRAMetaDataHandheldFormsCalibrationMake()
        Get
            Return Me.makeField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsCalibrationMake())
            Me.makeField = value
        End Set
    End Property
End Class

''' <summary>
''' Mixes both mappings: name is an attribute on Make, and Model entries are child elements. For
''' example, a Make with name="A" holding two Model children reads as name "A" with a Model array of
''' length 2.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsCalibrationMake

    Private modelField() As SOLVETRAMetaDataHandheldFormsCalibrationMakeModel

    Private nameField As String

    <System.Xml.Serialization.XmlElementAttribute("Model", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Model() As SOLVETRAMetaDataHandheldFormsCalibrationMakeModel()
        Get
            Return Me.modelField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsCalibrationMakeModel())
            Me.modelField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here enforces unique make names. Two Make entries with the same name are both kept,
    ''' in document order.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' Serial and CommParameters are child elements, while name, edm_err, edm_ppm and stadia_factor are
''' attributes of the Model element. All of them are strings.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsCalibrationMakeModel

    Private serialField As String

    Private commParametersField() As SOLVETRAMetaDataHandheldFormsCalibrationMakeModelCommParameters

    Private nameField As String

    Private edm_errField As String

    Private edm_ppmField As String

    Private stadia_factorField As String

    ''' <summary>
    ''' Serial is kept as text, so a serial number with leading zeros keeps those zeros.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Serial() As String
        Get
            Return Me.serialField
        End Get
        Set(ByVal value As String)
            Me.serialField = value
        End Set
    End Property

    ''' <summary>
    ''' A model can list several CommParameters entries. With none present, the array is Nothing
    ''' rather than empty.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CommParameters", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CommParameters() As SOLVETRAMetaDataHandheldFormsCalibrationMakeModelCommParameters()
        Get
            Return Me.commParametersField
        End Get
        Set(ByVal value As SOLVETRAMetaDataHandheldFormsCalibrationMakeModelCommParameters())
            Me.commParametersField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property edm_err() As String
        Get
            Return Me.edm_errField
        End Get
        Set(ByVal value As String)
            Me.edm_errField = value
        End Set
    End Property

    ''' <summary>
    ''' An attribute edm_ppm="2" reads as the string "2". Any arithmetic needs a conversion in the
    ''' caller, and blank or malformed text fails there, not during deserialization.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property edm_ppm() As String
        Get
            Return Me.edm_ppmField
        End Get
        Set(ByVal value As String)
            Me.edm_ppmField = value
        End Set
    End Property

    ''' <summary>
    ''' Like edm_err and edm_ppm, this value is never range-checked or converted.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property stadia_factor() As String
        Get
            Return Me.stadia_factorField
        End Get
        Set(ByVal value As String)
            Me.stadia_factorField = value
        End Set
    End Property
End Class

''' <summary>
''' Seven XML attributes named after serial-port settings, all kept as strings. A missing attribute
''' leaves Nothing, not a default such as a standard baud rate.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsCalibrationMakeModelCommParameters

    Private modeField As String

    Private port_nameField As String

    Private baudrateField As String

    Private parityField As String

    Private databitsField As String

    Private stopbitsField As String

    Private driverField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal value As String)
            Me.modeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property port_name() As String
        Get
            Return Me.port_nameField
        End Get
        Set(ByVal value As String)
            Me.port_nameField = value
        End Set
    End Property

    ''' <summary>
    ''' A value like baudrate="9600" is kept as the text "9600". Turning it into an Integer is left
    ''' to whoever opens the port.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property baudrate() As String
        Get
            Return Me.baudrateField
        End Get
        Set(ByVal value As String)
            Me.baudrateField = value
        End Set
    End Property

    ''' <summary>
    ''' Parity is free text. Mapping it to a parity setting is not done in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property parity() As String
        Get
            Return Me.parityField
        End Get
        Set(ByVal value As String)
            Me.parityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property databits() As String
        Get
            Return Me.databitsField
        End Get
        Set(ByVal value As String)
            Me.databitsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property stopbits() As String
        Get
            Return Me.stopbitsField
        End Get
        Set(ByVal value As String)
            Me.stopbitsField = value
        End Set
    End Property

    ''' <summary>
    ''' Driver is the last attribute of the set. As with the others, an empty string and Nothing are
    ''' kept apart.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property driver() As String
        Get
            Return Me.driverField
        End Get
        Set(ByVal value As String)
            Me.driverField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds two child elements, Attribute and Zone. The property named Attribute maps to an XML
''' element called Attribute, not to an XML attribute.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsChain

    Private attributeField As String

    Private zoneField As String

    ''' <summary>
    ''' No element name is given, so the serializer uses the property name. Renaming the property
    ''' would change the element name it expects.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property
End Class

''' <summary>
''' Geometry, Attribute and Zone are each a single unqualified child element. Setup uses the same
''' three, and the observation and taping classes add more to them.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsControlPoint

    Private geometryField As String

    Private attributeField As String

    Private zoneField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property
End Class

''' <summary>
''' Four single child elements, all kept as text: Units, StatePlaneCode, NAD and NGVD. No code here
''' checks that they are consistent with one another.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsControlPointSettings

    Private unitsField As String

    Private statePlaneCodeField As String

    Private nADField As String

    Private nGVDField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Units() As String
        Get
            Return Me.unitsField
        End Get
        Set(ByVal value As String)
            Me.unitsField = value
        End Set
    End Property

    ''' <summary>
    ''' The code is kept as text rather than a number, so leading zeros survive a round trip.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property StatePlaneCode() As String
        Get
            Return Me.statePlaneCodeField
        End Get
        Set(ByVal value As String)
            Me.statePlaneCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NAD() As String
        Get
            Return Me.nADField
        End Get
        Set(ByVal value As String)
            Me.nADField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property NGVD() As String
        Get
            Return Me.nGVDField
        End Get
        Set(ByVal value As String)
            Me.nGVDField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds Mode and TelescopeFace to the Geometry, Attribute and Zone elements that it shares with
''' ControlPoint.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsHVDObservations

    Private modeField As String

    Private geometryField As String

    Private attributeField As String

    Private zoneField As String

    Private telescopeFaceField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal value As String)
            Me.modeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property

    ''' <summary>
    ''' TelescopeFace is free text. Which values are valid is not decided in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TelescopeFace() As String
        Get
            Return Me.telescopeFaceField
        End Get
        Set(ByVal value As String)
            Me.telescopeFaceField = value
        End Set
    End Property
End Class

''' <summary>
''' The only content is a Units element, which stays Nothing when the element is absent.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsSegmentHeader

    Private unitsField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Units() As String
        Get
            Return Me.unitsField
        End Get
        Set(ByVal value As String)
            Me.unitsField = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same three elements as ControlPoint but is a separate type, so objects of one cannot be
''' assigned to properties of the other.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsSetup

    Private geometryField As String

    Private attributeField As String

    Private zoneField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same members as HVDObservations except TelescopeFace.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsSORObservations

    Private modeField As String

    Private geometryField As String

    Private attributeField As String

    Private zoneField As String

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Mode() As String
        Get
            Return Me.modeField
        End Get
        Set(ByVal value As String)
            Me.modeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property
End Class

''' <summary>
''' Angle takes the place of Mode, alongside the shared Geometry, Attribute and Zone elements.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataHandheldFormsTaping

    Private angleField As String

    Private geometryField As String

    Private attributeField As String

    Private zoneField As String

    ''' <summary>
    ''' The angle is kept as text, with no unit or format applied.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Angle() As String
        Get
            Return Me.angleField
        End Get
        Set(ByVal value As String)
            Me.angleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Geometry() As String
        Get
            Return Me.geometryField
        End Get
        Set(ByVal value As String)
            Me.geometryField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attribute() As String
        Get
            Return Me.attributeField
        End Get
        Set(ByVal value As String)
            Me.attributeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Zone() As String
        Get
            Return Me.zoneField
        End Get
        Set(ByVal value As String)
            Me.zoneField = value
        End Set
    End Property
End Class

''' <summary>
''' Two lists of single-flag elements. Each list can hold several entries and stays Nothing when the
''' element is missing.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataMainMenuDefaults

    Private fileCEFBModeField() As SOLVETRAMetaDataMainMenuDefaultsFileCEFBMode

    Private filePollingLogField() As SOLVETRAMetaDataMainMenuDefaultsFilePollingLog

    <System.Xml.Serialization.XmlElementAttribute("FileCEFBMode", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property FileCEFBMode() As SOLVETRAMetaDataMainMenuDefaultsFileCEFBMode()
        Get
            Return Me.fileCEFBModeField
        End Get
        Set(ByVal value As SOLVETRAMetaDataMainMenuDefaultsFileCEFBMode())
            Me.fileCEFBModeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("FilePollingLog", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property FilePollingLog() As SOLVETRAMetaDataMainMenuDefaultsFilePollingLog()
        Get
            Return Me.filePollingLogField
        End Get
        Set(ByVal value As SOLVETRAMetaDataMainMenuDefaultsFilePollingLog())
            Me.filePollingLogField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries one is_checked attribute as a String, not a Boolean. Values such as "true", "True" or
''' "1" are kept exactly as written, and a missing attribute gives Nothing, which is distinct from
''' "false".
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataMainMenuDefaultsFileCEFBMode

    Private is_checkedField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property is_checked() As String
        Get
            Return Me.is_checkedField
        End Get
        Set(ByVal value As String)
            Me.is_checkedField = value
        End Set
    End Property
End Class

''' <summary>
''' Same shape as FileCEFBMode but a separate type, bound only to FilePollingLog elements. The
''' caller decides how is_checked text maps to a checked state.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929")> _
Public Class SOLVETRAMetaDataMainMenuDefaultsFilePollingLog

    Private is_checkedField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property is_checked() As String
        Get
            Return Me.is_checkedField
        End Get
        Set(ByVal value As String)
            Me.is_checkedField = value
        End Set
    End Property
End Class
