' Holds two plain settings containers that the XmlSerializer can fill from XML and write back to
' it: one of string names for levels, styles and a cell library, and one of numeric diaphragm bar
' spacings, covers and offsets. Each public property only reads or writes its private backing
' field, with no checking, defaulting or conversion, so later code sees exactly what the XML or a
' caller supplied. The two classes share no state and call nothing. Option Strict and Option
' Explicit turn implicit narrowing conversions and undeclared variables into compile errors here.
Option Explicit On
Option Strict On

''' <summary>
''' Serializable also allows runtime serialization of the private fields, DebuggerStepThrough makes
''' the debugger step over these accessors, and AnonymousType:=True keeps the type nameless in the
''' XML schema, so it appears only as the content of an element declared elsewhere rather than as a
''' named type.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class SuperSectionSettingsSymbologies

    ''' <summary>
    ''' Each backing field stays Nothing until the setter or the deserializer assigns it, so an
    ''' element missing from the XML leaves the matching property Nothing rather than an empty
    ''' string, and readers must allow for that.
    ''' </summary>
    Private concreteDeckLevelField As String

    Private concreteDeckHiddenLevelField As String

    Private concreteDiaphragmLevelField As String

    Private trafficBarrierConcreteLevelField As String

    Private transverseRebarLevelField As String

    Private longitudinalRebarLevelField As String

    Private continuityRebarLevelField As String

    Private distributionRebarLevelField As String

    Private cantileverRebarLevelField As String

    Private diaphragmRebarLevelField As String

    Private beamConcreteLevelField As String

    Private beamConcreteHiddenLevelField As String

    Private steelGirderLevelField As String

    Private steelGirderHiddenLevelField As String

    Private majorCenterlineLevelField As String

    Private minorCenterlineLevelField As String

    Private dimensionStyleField As String

    Private dimensionLevelField As String

    Private textStyleField As String

    Private textLevelField As String

    Private cellLibraryField As String

    ''' <summary>
    ''' The XmlSerializer uses the property name as the element name, case included, and Form
    ''' Unqualified writes that element with no namespace prefix. Renaming any property therefore
    ''' changes which XML element it reads and writes, and existing settings files would no longer
    ''' fill it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ConcreteDiaphragmLevel() As String
        Get
            Return Me.concreteDiaphragmLevelField
        End Get
        Set(ByVal value As String)
            Me.concreteDiaphragmLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ConcreteDeckLevel() As String
        Get
            Return Me.concreteDeckLevelField
        End Get
        Set(ByVal value As String)
            Me.concreteDeckLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ConcreteDeckHiddenLevel() As String
        Get
            Return Me.concreteDeckHiddenLevelField
        End Get
        Set(ByVal value As String)
            Me.concreteDeckHiddenLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TrafficBarrierConcreteLevel() As String
        Get
            Return Me.trafficBarrierConcreteLevelField
        End Get
        Set(ByVal value As String)
            Me.trafficBarrierConcreteLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TransverseRebarLevel() As String
        Get
            Return Me.transverseRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.transverseRebarLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property LongitudinalRebarLevel() As String
        Get
            Return Me.longitudinalRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.longitudinalRebarLevelField = value
        End Set
    End Property

    ''' <summary>
    ''' The lower-case first letter here and on continuityRebarLevel is part of the XML element
    ''' name, so the stored XML must use that same spelling; making it match the other properties
    ''' would stop existing files from filling this value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property distributionRebarLevel() As String
        Get
            Return Me.distributionRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.distributionRebarLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property continuityRebarLevel() As String
        Get
            Return Me.continuityRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.continuityRebarLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CantileverRebarLevel() As String
        Get
            Return Me.cantileverRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.cantileverRebarLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DiaphragmRebarLevel() As String
        Get
            Return Me.diaphragmRebarLevelField
        End Get
        Set(ByVal value As String)
            Me.diaphragmRebarLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BeamConcreteLevel() As String
        Get
            Return Me.beamConcreteLevelField
        End Get
        Set(ByVal value As String)
            Me.beamConcreteLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BeamConcreteHiddenLevel() As String
        Get
            Return Me.beamConcreteHiddenLevelField
        End Get
        Set(ByVal value As String)
            Me.beamConcreteHiddenLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SteelGirderLevel() As String
        Get
            Return Me.steelGirderLevelField
        End Get
        Set(ByVal value As String)
            Me.steelGirderLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property SteelGirderHiddenLevel() As String
        Get
            Return Me.steelGirderHiddenLevelField
        End Get
        Set(ByVal value As String)
            Me.steelGirderHiddenLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MajorCenterlineLevel() As String
        Get
            Return Me.majorCenterlineLevelField
        End Get
        Set(ByVal value As String)
            Me.majorCenterlineLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property MinorCenterlineLevel() As String
        Get
            Return Me.minorCenterlineLevelField
        End Get
        Set(ByVal value As String)
            Me.minorCenterlineLevelField = value
        End Set
    End Property

    ''' <summary>
    ''' DimensionStyle and TextStyle hold style names, while the Level properties hold level names;
    ''' all are free text, and none of them is checked against anything in this class.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DimensionStyle() As String
        Get
            Return Me.dimensionStyleField
        End Get
        Set(ByVal value As String)
            Me.dimensionStyleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property DimensionLevel() As String
        Get
            Return Me.dimensionLevelField
        End Get
        Set(ByVal value As String)
            Me.dimensionLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TextStyle() As String
        Get
            Return Me.textStyleField
        End Get
        Set(ByVal value As String)
            Me.textStyleField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property TextLevel() As String
        Get
            Return Me.textLevelField
        End Get
        Set(ByVal value As String)
            Me.textLevelField = value
        End Set
    End Property

    ''' <summary>
    ''' Like every string here, the value is stored as given, with no trimming or path handling, so
    ''' any resolution of it happens in the code that reads it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CellLibrary() As String
        Get
            Return Me.cellLibraryField
        End Get
        Set(ByVal value As String)
            Me.cellLibraryField = value
        End Set
    End Property

End Class

''' <summary>
''' Carries the same attributes as the symbology class, but its properties have no XmlElement
''' attribute, so the serializer's default element naming and namespace rules apply, and each
''' element name still equals the property name.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class SuperSectionDiaphragmSettings
    ''' <summary>
    ''' Doubles default to 0, so a value missing from the XML yields 0 rather than an error, and
    ''' callers cannot tell a missing value from a stored zero.
    ''' </summary>
    Private centerlineBeamBarSpacingField As Double

    Private beamVerticalBarBottomCoverField As Double

    Private beamHorizontalBarBottomCoverField As Double

    Private MinVertBarOffsetField As Double

    Private MaxVertBarOffsetField As Double

    Private webBarOffsetField As Double

    ''' <summary>
    ''' Any double is accepted, including negative values, NaN and infinity; range checks, if any,
    ''' belong to the code that uses the spacing.
    ''' </summary>
    Public Property CenterlineBeamBarSpacing() As Double
        Get
            Return Me.centerlineBeamBarSpacingField
        End Get
        Set(ByVal value As Double)
            Me.centerlineBeamBarSpacingField = value
        End Set
    End Property

    ''' <summary>
    ''' Both bottom-cover values are kept separately, so vertical and horizontal bars can use
    ''' different covers; nothing here links them.
    ''' </summary>
    Public Property BeamVerticalBarBottomCover() As Double
        Get
            Return Me.beamVerticalBarBottomCoverField
        End Get
        Set(ByVal value As Double)
            Me.beamVerticalBarBottomCoverField = value
        End Set
    End Property

    Public Property BeamHorizontalBarBottomCover() As Double
        Get
            Return Me.beamHorizontalBarBottomCoverField
        End Get
        Set(ByVal value As Double)
            Me.beamHorizontalBarBottomCoverField = value
        End Set
    End Property

    ''' <summary>
    ''' The backing fields of this property and the next start with a capital letter, unlike the
    ''' others; they are private, so this does not affect the XML element names, which come from the
    ''' property names.
    ''' </summary>
    Public Property MinVertBarOffset() As Double
        Get
            Return Me.MinVertBarOffsetField
        End Get
        Set(ByVal value As Double)
            Me.MinVertBarOffsetField = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in the class relates this value to MinVertBarOffset, so a stored maximum of 2.0 with
    ''' a minimum of 5.0 is kept as given, and any ordering between the two is left to the code that
    ''' reads them.
    ''' </summary>
    Public Property MaxVertBarOffset() As Double
        Get
            Return Me.MaxVertBarOffsetField
        End Get
        Set(ByVal value As Double)
            Me.MaxVertBarOffsetField = value
        End Set
    End Property

    ''' <summary>
    ''' As with every property in this class, the setter stores the value unchanged, so a serialize
    ''' and deserialize round trip returns the same double, for example 1.5 comes back as 1.5.
    ''' </summary>
    Public Property WebBarOffset() As Double
        Get
            Return Me.webBarOffsetField
        End Get
        Set(ByVal value As Double)
            Me.webBarOffsetField = value
        End Set
    End Property
End Class
