' Maps a settings XML file whose root element is SOLVETRAMetaData onto a tree of classes that
' XmlSerializer fills by reflection, and loads that tree through the shared Read function. Read
' opens the file, passes the reader through NamespaceIgnore and deserializes the root. The
' serializer then walks down from SOLVETRAMetaData.Items into the nested EFBP form classes,
' creating one object per element and collecting each repeated element into an array. Each leaf
' class keeps its setting as the raw string of a single value attribute, so any parsing into
' numbers or flags happens in the code that reads these objects. The six measurement classes at
' the top are shared: the same types appear directly under the root and inside each SD block.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class HorizDist

    ''' <summary>
    ''' Holds the raw text of the value attribute, for example "0.005" from HorizDist value="0.005".
    ''' Nothing sets a default, so it stays Nothing when the attribute is absent.
    ''' </summary>
    Private valueField As String

    ''' <summary>
    ''' XmlAttribute makes the serializer read and write this member as an attribute named value on
    ''' the element, not as a child element or as text content.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            ' Inside this setter the parameter named value hides the property of the same name, so
            ' the right-hand side is the incoming string and not a recursive read of the property.
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class DistPPM

    ''' <summary>
    ''' This is the same single-attribute shape as HorizDist. The string is stored unconverted, so
    ''' an entry such as value="abc" loads without error and only fails where a caller parses it.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class HorizAngle

    ''' <summary>
    ''' The angle is kept as text, so its units and format are whatever the file holds; nothing in
    ''' this class checks them.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class Azimuth

    ''' <summary>
    ''' The azimuth is stored as the attribute's text with no conversion, as with the other
    ''' measurement classes.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class TrigLeveling

    ''' <summary>
    ''' The attribute text is stored unchanged. This class is reused both as a root child and inside
    ''' each SD block.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class DiffLeveling

    ''' <summary>
    ''' This is the last of the six shared measurement classes. Each one carries only this one
    ''' string attribute, so extra attributes in the file are not kept.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Partial Public Class SOLVETRAMetaData

    ''' <summary>
    ''' Receives the root's child elements in the order they appear in the file, each as an instance
    ''' of whichever class its element name maps to. A file with Azimuth followed by EFBPForm yields
    ''' an Azimuth object, then a SOLVETRAMetaDataEFBPForm. Callers must test each item's type
    ''' before casting, and the same name may occur several times.
    ''' </summary>
    Private itemsField() As Object

    ''' <summary>
    ''' Each XmlElement pairs an element name with a class, which turns Items into a choice list.
    ''' The serializer skips a child whose name is not listed here instead of failing. When writing,
    ''' an item's runtime type selects its element name, and an item of a type not listed here makes
    ''' Serialize throw InvalidOperationException.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TrigLeveling", GetType(TrigLeveling)), _
     System.Xml.Serialization.XmlElementAttribute("Azimuth", GetType(Azimuth)), _
     System.Xml.Serialization.XmlElementAttribute("HandheldForms", GetType(SOLVETRAMetaDataHandheldForms), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("DistPPM", GetType(DistPPM)), _
     System.Xml.Serialization.XmlElementAttribute("DiffLeveling", GetType(DiffLeveling)), _
     System.Xml.Serialization.XmlElementAttribute("BrowseReportsForm", GetType(SOLVETRAMetaDataBrowseReportsForm), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("EFBPForm", GetType(SOLVETRAMetaDataEFBPForm), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("FeatureCodes", GetType(SOLVETRAMetaDataFeatureCodes), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("MainMenuDefaults", GetType(SOLVETRAMetaDataMainMenuDefaults), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("HorizDist", GetType(HorizDist)), _
     System.Xml.Serialization.XmlElementAttribute("HorizAngle", GetType(HorizAngle))> _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set(value As Object())
            ' The array reference is stored as given, so later changes the caller makes to that
            ' array show through Items.
            Me.itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Loads a whole settings file into one SOLVETRAMetaData. A missing path throws from the
    ''' StreamReader constructor. Malformed XML, or a root element other than &lt;SOLVETRAMetaData&gt; in
    ''' no namespace, makes Deserialize throw InvalidOperationException. Nothing is caught here, so
    ''' callers get these exceptions. Regenerating this file with xsd replaces it whole, so Read has
    ''' to be carried over or moved into a separate partial part.
    ''' </summary>
    Public Shared Function Read(ByVal fn As String) As SOLVETRAMetaData
        ' The result is declared outside the Using block so that it survives the disposal of the
        ' reader.
        Dim r As SOLVETRAMetaData
        ' Using closes the file even when Deserialize throws, so a failed load leaves no file
        ' handle open.
        Using fread As New System.IO.StreamReader(fn)
            ' A serializer is built on each call. For the constructor that takes only a Type, the
            ' framework caches the generated serialization code after the first use, so repeated
            ' reads do not regenerate it.
            Dim ser As New XmlSerializer(GetType(SOLVETRAMetaData))
            ' The StreamReader is wrapped in NamespaceIgnore before it reaches Deserialize, so the
            ' serializer reads through that wrapper and not the raw text. Deserialize returns
            ' Object, and the assignment to r relies on an implicit narrowing conversion, which
            ' compiles only while Option Strict is Off.
            r = ser.Deserialize(New NamespaceIgnore(fread))
        End Using
        ' Members whose element or attribute did not appear in the file keep their default values,
        ' so callers should expect Nothing at any level of the returned tree.
        Return r
    End Function

End Class


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataBrowseReportsForm

    ''' <summary>
    ''' Holds the text content of the FileOverwriteCheckExts element as one string. Splitting it
    ''' into separate extensions is left to the code that uses it.
    ''' </summary>
    Private fileOverwriteCheckExtsField As String

    ''' <summary>
    ''' Unqualified form means the element is matched by local name without a namespace prefix.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property FileOverwriteCheckExts() As String
        Get
            Return Me.fileOverwriteCheckExtsField
        End Get
        Set(value As String)
            Me.fileOverwriteCheckExtsField = value
        End Set
    End Property
End Class


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPForm

    ''' <summary>
    ''' Holds one entry per DefaultSettings child of EFBPForm, in file order.
    ''' </summary>
    Private defaultSettingsField() As SOLVETRAMetaDataEFBPFormDefaultSettings

    ''' <summary>
    ''' Putting XmlElement on an array flattens it, so the DefaultSettings entries sit directly
    ''' under EFBPForm with no wrapping container element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DefaultSettings", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DefaultSettings() As SOLVETRAMetaDataEFBPFormDefaultSettings()
        Get
            Return Me.defaultSettingsField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettings())
            Me.defaultSettingsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettings

    ''' <summary>
    ''' Holds the text of the DefaultJob child element as a plain string.
    ''' </summary>
    Private defaultJobField As String

    ''' <summary>
    ''' Holds the SD blocks under this DefaultSettings entry; each block has its own arrays of the
    ''' shared measurement classes.
    ''' </summary>
    Private sdField() As SOLVETRAMetaDataEFBPFormDefaultSettingsSD

    ''' <summary>
    ''' Holds the CON blocks, kept in a separate array from SD. Their relative order in the file is
    ''' therefore not recorded.
    ''' </summary>
    Private cONField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCON

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DefaultJob() As String
        Get
            Return Me.defaultJobField
        End Get
        Set(value As String)
            Me.defaultJobField = value
        End Set
    End Property

    ''' <summary>
    ''' As with DefaultSettings, repeated SD elements become array entries directly, without a
    ''' wrapper element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SD", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SD() As SOLVETRAMetaDataEFBPFormDefaultSettingsSD()
        Get
            Return Me.sdField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsSD())
            Me.sdField = value
        End Set
    End Property

    ''' <summary>
    ''' Repeated CON elements are collected here in file order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CON", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CON() As SOLVETRAMetaDataEFBPFormDefaultSettingsCON()
        Get
            Return Me.cONField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCON())
            Me.cONField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsSD

    ''' <summary>
    ''' Every HorizDist inside this SD lands here, so one SD can carry several entries. The XmlRoot
    ''' attribute on the shared class applies only when that class is the document root, so it has
    ''' no effect at this depth.
    ''' </summary>
    Private horizDistField() As HorizDist

    Private distPPMField() As DistPPM

    Private horizAngleField() As HorizAngle

    Private azimuthField() As Azimuth

    Private trigLevelingField() As TrigLeveling

    Private diffLevelingField() As DiffLeveling

    ''' <summary>
    ''' SetupErr is the only member of SD with a class of its own instead of a shared measurement
    ''' type.
    ''' </summary>
    Private setupErrField() As SOLVETRAMetaDataEFBPFormDefaultSettingsSDSetupErr

    ''' <summary>
    ''' Each element name gets its own array, so the interleaving of different names inside SD is
    ''' lost. Writing the object back emits all HorizDist entries first, then DistPPM, and so on in
    ''' property declaration order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("HorizDist")> _
    Public Property HorizDist() As HorizDist()
        Get
            Return Me.horizDistField
        End Get
        Set(value As HorizDist())
            Me.horizDistField = value
        End Set
    End Property

    ''' <summary>
    ''' DistPPM entries collect here regardless of where they sit among the other children of SD.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DistPPM")> _
    Public Property DistPPM() As DistPPM()
        Get
            Return Me.distPPMField
        End Get
        Set(value As DistPPM())
            Me.distPPMField = value
        End Set
    End Property

    ''' <summary>
    ''' HorizAngle entries collect here in the order they appear within this SD.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("HorizAngle")> _
    Public Property HorizAngle() As HorizAngle()
        Get
            Return Me.horizAngleField
        End Get
        Set(value As HorizAngle())
            Me.horizAngleField = value
        End Set
    End Property

    ''' <summary>
    ''' This uses the same Azimuth class that Items holds at the root, so code handling one can
    ''' handle the other.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Azimuth")> _
    Public Property Azimuth() As Azimuth()
        Get
            Return Me.azimuthField
        End Get
        Set(value As Azimuth())
            Me.azimuthField = value
        End Set
    End Property

    ''' <summary>
    ''' TrigLeveling entries inside SD are gathered into this array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TrigLeveling")> _
    Public Property TrigLeveling() As TrigLeveling()
        Get
            Return Me.trigLevelingField
        End Get
        Set(value As TrigLeveling())
            Me.trigLevelingField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("DiffLeveling")> _
    Public Property DiffLeveling() As DiffLeveling()
        Get
            Return Me.diffLevelingField
        End Get
        Set(value As DiffLeveling())
            Me.diffLevelingField = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only element of SD marked Unqualified. In this no-namespace document, it and its
    ''' siblings still match by bare name.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SetupErr", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SetupErr() As SOLVETRAMetaDataEFBPFormDefaultSettingsSDSetupErr()
        Get
            Return Me.setupErrField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsSDSetupErr())
            Me.setupErrField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsSDSetupErr

    ''' <summary>
    ''' Holds the setup error setting as the raw attribute text, unparsed.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCON

    ''' <summary>
    ''' CON groups its controls by kind, and each kind is a separate array, so a block may hold
    ''' several RadioButton, CheckBox or TextBox groups.
    ''' </summary>
    Private radioButtonField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButton

    Private checkBoxField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBox

    Private textBoxField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBox

    ''' <summary>
    ''' Repeated RadioButton elements under CON become entries here, in file order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("RadioButton", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property RadioButton() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButton()
        Get
            Return Me.radioButtonField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButton())
            Me.radioButtonField = value
        End Set
    End Property

    ''' <summary>
    ''' Repeated CheckBox elements become entries here; their order relative to RadioButton and
    ''' TextBox groups is not kept.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("CheckBox", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CheckBox() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBox()
        Get
            Return Me.checkBoxField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBox())
            Me.checkBoxField = value
        End Set
    End Property

    ''' <summary>
    ''' TextBox groups are collected the same way as the other two control kinds.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TextBox", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TextBox() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBox()
        Get
            Return Me.textBoxField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONTextBox())
            Me.textBoxField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButton

    ''' <summary>
    ''' Holds one entry per UseRepetition element inside this radio-button group.
    ''' </summary>
    Private useRepetitionField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonUseRepetition

    ''' <summary>
    ''' Holds the ProcessingOptions groups, each of which nests further choice settings.
    ''' </summary>
    Private processingOptionsField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptions

    <System.Xml.Serialization.XmlElementAttribute("UseRepetition", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property UseRepetition() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonUseRepetition()
        Get
            Return Me.useRepetitionField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonUseRepetition())
            Me.useRepetitionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("ProcessingOptions", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ProcessingOptions() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptions()
        Get
            Return Me.processingOptionsField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptions())
            Me.processingOptionsField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonUseRepetition

    ''' <summary>
    ''' The chosen state is kept as text. Whether it means a selected option or a flag is left to
    ''' whoever reads it.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptions

    ''' <summary>
    ''' Holds the LeastSquaresProcessing entries, each carrying one value attribute.
    ''' </summary>
    Private leastSquaresProcessingField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsLeastSquaresProcessing

    ''' <summary>
    ''' Holds the OutputPrecision entries, kept in a separate array from LeastSquaresProcessing, so
    ''' the order between the two is not preserved.
    ''' </summary>
    Private outputPrecisionField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsOutputPrecision

    <System.Xml.Serialization.XmlElementAttribute("LeastSquaresProcessing", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property LeastSquaresProcessing() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsLeastSquaresProcessing()
        Get
            Return Me.leastSquaresProcessingField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsLeastSquaresProcessing())
            Me.leastSquaresProcessingField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("OutputPrecision", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property OutputPrecision() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsOutputPrecision()
        Get
            Return Me.outputPrecisionField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsOutputPrecision())
            Me.outputPrecisionField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsLeastSquaresProcessing

    ''' <summary>
    ''' Stores the attribute text as it appears in the file; it is not validated against any set of
    ''' allowed options.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONRadioButtonProcessingOptionsOutputPrecision

    ''' <summary>
    ''' The precision is kept as a string, so a value like "3" must be parsed by the caller before
    ''' it can be used as a number of digits.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBox

    ''' <summary>
    ''' Holds one entry per OutputStdErr element in this check-box group.
    ''' </summary>
    Private outputStdErrField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxOutputStdErr

    ''' <summary>
    ''' Curvature entries are gathered here, apart from the other check boxes.
    ''' </summary>
    Private curvatureField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxCurvature

    ''' <summary>
    ''' Robustness entries are gathered here. As with the sibling arrays, their order relative to
    ''' the other check boxes is lost when written back.
    ''' </summary>
    Private robustnessField() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxRobustness

    <System.Xml.Serialization.XmlElementAttribute("OutputStdErr", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property OutputStdErr() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxOutputStdErr()
        Get
            Return Me.outputStdErrField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxOutputStdErr())
            Me.outputStdErrField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Curvature", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Curvature() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxCurvature()
        Get
            Return Me.curvatureField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxCurvature())
            Me.curvatureField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Robustness", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Robustness() As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxRobustness()
        Get
            Return Me.robustnessField
        End Get
        Set(value As SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxRobustness())
            Me.robustnessField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxOutputStdErr

    ''' <summary>
    ''' Check-box state is kept as the attribute's raw text, such as "true" or "1". XmlSerializer
    ''' does no Boolean conversion on a String member, so both spellings load unchanged.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxCurvature

    ''' <summary>
    ''' The text is stored as written, so the caller decides how "false", "0" or an empty string
    ''' count as unchecked.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Partial Public Class SOLVETRAMetaDataEFBPFormDefaultSettingsCONCheckBoxRobustness

    ''' <summary>
    ''' Like the other check-box leaves, this holds only the value attribute's text and performs no
    ''' conversion.
    ''' </summary>
    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set(value As String)
            Me.valueField = value
        End Set
    End Property
End Class
