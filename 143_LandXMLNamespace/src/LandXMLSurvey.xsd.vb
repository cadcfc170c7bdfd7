' Classes that XmlSerializer maps to a survey section. Survey holds headers, Equipment and
' InstrumentSetup lists, and Equipment lists InstrumentDetails, whose Corrections hold Feature
' entries. Each InstrumentSetup gathers its instrument points, target setups, backsights, raw
' observations and features. Every array property is an unwrapped repeated element, and every
' scalar is a string attribute except InstrumentPoint.Value, which is element text.
' InstrumentSetup.instrumentDetailsID and InstrumentDetails.id are separate strings, and no code
' here relates them.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler

''' <summary>
''' Top-level survey container. AnonymousType makes an exported schema describe it inline rather
''' than as a named type, and instance XML is unaffected.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Survey

    ''' <summary>
    ''' Each array is Nothing on a new Survey and produces no elements until assigned.
    ''' </summary>
    Private surveyHeaderField() As SurveyHeader

    Private equipmentField() As Equipment

    Private instrumentSetupField() As InstrumentSetup

    <XmlElementAttribute("SurveyHeader")> _
    Public Property SurveyHeader() As SurveyHeader()
        Get
            Return Me.surveyHeaderField
        End Get
        Set(ByVal value As SurveyHeader())
            Me.surveyHeaderField = value
        End Set
    End Property

    <XmlElementAttribute("Equipment")> _
    Public Property Equipment() As Equipment()
        Get
            Return Me.equipmentField
        End Get
        Set(ByVal value As Equipment())
            Me.equipmentField = value
        End Set
    End Property

    <XmlElementAttribute("InstrumentSetup")> _
    Public Property InstrumentSetup() As InstrumentSetup()
        Get
            Return Me.instrumentSetupField
        End Get
        Set(ByVal value As InstrumentSetup())
            Me.instrumentSetupField = value
        End Set
    End Property

End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Equipment

    ''' <summary>
    ''' Each entry writes an InstrumentDetails element directly under Equipment.
    ''' </summary>
    Private instrumentDetailsField() As InstrumentDetails

    <XmlElementAttribute("InstrumentDetails")> _
    Public Property InstrumentDetails() As InstrumentDetails()
        Get
            Return Me.instrumentDetailsField
        End Get
        Set(ByVal value As InstrumentDetails())
            Me.instrumentDetailsField = value
        End Set
    End Property

End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class InstrumentDetails

    ''' <summary>
    ''' Corrections is the only child element of InstrumentDetails; the other members are written as
    ''' attributes on it.
    ''' </summary>
    Private correctionsField() As Corrections

    Private idField As String

    ''' <summary>
    ''' Precision and collimation values are free-form strings, and no unit or number format is
    ''' imposed here.
    ''' </summary>
    Private horizAnglePrecisionField As String

    Private modelField As String

    Private serialNumberField As String

    Private zenithAnglePrecisionField As String

    Private horizCollimationField As String

    Private vertCollimationField As String

    <XmlElementAttribute("Corrections")> _
    Public Property Corrections() As Corrections()
        Get
            Return Me.correctionsField
        End Get
        Set(ByVal value As Corrections())
            Me.correctionsField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property horizAnglePrecision() As String
        Get
            Return Me.horizAnglePrecisionField
        End Get
        Set(ByVal value As String)
            Me.horizAnglePrecisionField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property model() As String
        Get
            Return Me.modelField
        End Get
        Set(ByVal value As String)
            Me.modelField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property serialNumber() As String
        Get
            Return Me.serialNumberField
        End Get
        Set(ByVal value As String)
            Me.serialNumberField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property zenithAnglePrecision() As String
        Get
            Return Me.zenithAnglePrecisionField
        End Get
        Set(ByVal value As String)
            Me.zenithAnglePrecisionField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property horizCollimation() As String
        Get
            Return Me.horizCollimationField
        End Get
        Set(ByVal value As String)
            Me.horizCollimationField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property vertCollimation() As String
        Get
            Return Me.vertCollimationField
        End Get
        Set(ByVal value As String)
            Me.vertCollimationField = value
        End Set
    End Property

End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Corrections

    ''' <summary>
    ''' Only groups Feature entries, so the XML nests Feature elements inside each Corrections
    ''' element.
    ''' </summary>
    Private featureField() As Feature

    <XmlElementAttribute("Feature")> _
    Public Property Feature() As Feature()
        Get
            Return Me.featureField
        End Get
        Set(ByVal value As Feature())
            Me.featureField = value
        End Set
    End Property

End Class

''' <summary>
''' One instrument station. Its child arrays and attributes are independent, and a setup with only
''' attributes set writes no child elements.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class InstrumentSetup

    ''' <summary>
    ''' Each array is written as a group, so all entries of one array appear together and are not
    ''' interleaved with another array's entries.
    ''' </summary>
    Private instrumentPointField() As InstrumentPoint

    Private targetSetupField() As TargetSetup

    Private backsightField() As Backsight

    Private rawObservationField() As RawObservation

    Private featureField() As Feature

    Private idField As String

    ''' <summary>
    ''' An ordinary string attribute; nothing here checks that it matches any InstrumentDetails id.
    ''' </summary>
    Private instrumentDetailsIDField As String

    Private stationNameField As String

    ''' <summary>
    ''' Height and azimuth stay strings, so they keep the exact text of the source XML.
    ''' </summary>
    Private instrumentHeightField As String

    Private orientationAzimuthField As String

    ''' <summary>
    ''' IsNullable:=True means a Nothing entry is written as an InstrumentPoint element marked
    ''' xsi:nil, keeping its position in the list. Such an element reads back as Nothing.
    ''' </summary>
    <XmlElementAttribute("InstrumentPoint", IsNullable:=True)> _
    Public Property InstrumentPoint() As InstrumentPoint()
        Get
            Return Me.instrumentPointField
        End Get
        Set(ByVal value As InstrumentPoint())
            Me.instrumentPointField = value
        End Set
    End Property

    <XmlElementAttribute("TargetSetup")> _
    Public Property TargetSetup() As TargetSetup()
        Get
            Return Me.targetSetupField
        End Get
        Set(ByVal value As TargetSetup())
            Me.targetSetupField = value
        End Set
    End Property

    <XmlElementAttribute("Backsight")> _
    Public Property Backsight() As Backsight()
        Get
            Return Me.backsightField
        End Get
        Set(ByVal value As Backsight())
            Me.backsightField = value
        End Set
    End Property

    <XmlElementAttribute("RawObservation")> _
    Public Property RawObservation() As RawObservation()
        Get
            Return Me.rawObservationField
        End Get
        Set(ByVal value As RawObservation())
            Me.rawObservationField = value
        End Set
    End Property

    <XmlElementAttribute("Feature")> _
    Public Property Feature() As Feature()
        Get
            Return Me.featureField
        End Get
        Set(ByVal value As Feature())
            Me.featureField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property instrumentDetailsID() As String
        Get
            Return Me.instrumentDetailsIDField
        End Get
        Set(ByVal value As String)
            Me.instrumentDetailsIDField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property stationName() As String
        Get
            Return Me.stationNameField
        End Get
        Set(ByVal value As String)
            Me.stationNameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property instrumentHeight() As String
        Get
            Return Me.instrumentHeightField
        End Get
        Set(ByVal value As String)
            Me.instrumentHeightField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property orientationAzimuth() As String
        Get
            Return Me.orientationAzimuthField
        End Get
        Set(ByVal value As String)
            Me.orientationAzimuthField = value
        End Set
    End Property

End Class

''' <summary>
''' A point described by string attributes, with its main value carried as element text.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class InstrumentPoint

    Private nameField As String

    Private pntRefField As String

    ''' <summary>
    ''' timeStamp is not parsed as a date, so any text is accepted and written back unchanged.
    ''' </summary>
    Private timeStampField As String

    Private roleField As String

    ''' <summary>
    ''' The three standard errors are independent strings. One left unset stays Nothing and its
    ''' attribute is omitted.
    ''' </summary>
    Private northingStdErrorField As String

    Private eastingStdErrorField As String

    Private elevationStdErrorField As String

    Private descField As String

    Private codeField As String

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

    ''' <summary>
    ''' pntRef is held as text only, and no lookup of the referenced point happens here.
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
    Public Property northingStdError() As String
        Get
            Return Me.northingStdErrorField
        End Get
        Set(ByVal value As String)
            Me.northingStdErrorField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property eastingStdError() As String
        Get
            Return Me.eastingStdErrorField
        End Get
        Set(ByVal value As String)
            Me.eastingStdErrorField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property elevationStdError() As String
        Get
            Return Me.elevationStdErrorField
        End Get
        Set(ByVal value As String)
            Me.elevationStdErrorField = value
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
    Public Property code() As String
        Get
            Return Me.codeField
        End Get
        Set(ByVal value As String)
            Me.codeField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlText places Value between the element's tags rather than in an attribute, beside name,
    ''' code and the other attributes. In the setter, lowercase value is the parameter, which
    ''' shadows this property's name.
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
