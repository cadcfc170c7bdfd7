' Models one template for XmlSerializer and can also be the root of its own namespace-free
' document. Points, Components and DisplayRules are each written as a wrapper element holding
' repeated Point, Component or DisplayRule children. Ten string attributes carry the template's
' name, drag point, description, oid, translation, revision and properties link data.
' TemplateDisplayRulesDisplayRule, declared below, is the element type of DisplayRules, and every
' setter in both classes stores its value unchanged.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class Template
    
    ''' <summary>
    ''' The three arrays stay Nothing until XmlSerializer meets their wrapper element, so code
    ''' walking points, components or rules must allow for Nothing.
    ''' </summary>
    Private pointsField() As PointsPoint
    
    Private componentsField() As ComponentsComponent
    
    Private displayRulesField() As TemplateDisplayRulesDisplayRule
    
    Private nameField As String
    
    ''' <summary>
    ''' dragPoint is free text, and nothing checks that it names one of the entries in Points.
    ''' </summary>
    Private dragPointField As String
    
    Private descriptionField As String
    
    Private oidField As String
    
    ''' <summary>
    ''' translationDX and translationDY are separate strings, so each can be present without the
    ''' other, and neither is applied to the point data here.
    ''' </summary>
    Private translationDXField As String
    
    Private translationDYField As String
    
    Private lastRevisedDateField As String
    
    Private lastRevisedByField As String
    
    ''' <summary>
    ''' revisedInIRD is text, not Boolean, so which spellings it accepts is up to the reader.
    ''' </summary>
    Private revisedInIRDField As String
    
    Private propertiesLinkField As String
    
    ''' <summary>
    ''' XmlArray with XmlArrayItem nests each PointsPoint as a Point element inside a single Points
    ''' element. Switching to XmlElement would drop the wrapper and change the required XML layout.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Point", GetType(PointsPoint), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property Points() As PointsPoint()
        Get
            Return Me.pointsField
        End Get
        Set
            Me.pointsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Component", GetType(ComponentsComponent), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property Components() As ComponentsComponent()
        Get
            Return Me.componentsField
        End Get
        Set
            Me.componentsField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The item type must be TemplateDisplayRulesDisplayRule. The identically shaped
    ''' CategoryTemplateDisplayRulesDisplayRule is a different type and cannot be placed in this
    ''' array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("DisplayRule", GetType(TemplateDisplayRulesDisplayRule), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property DisplayRules() As TemplateDisplayRulesDisplayRule()
        Get
            Return Me.displayRulesField
        End Get
        Set
            Me.displayRulesField = value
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
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property dragPoint() As String
        Get
            Return Me.dragPointField
        End Get
        Set
            Me.dragPointField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' oid is held as text, and nothing here checks it against
    ''' InRoadsTemplateLibrary.lastTemplateOID or keeps it unique.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property oid() As String
        Get
            Return Me.oidField
        End Get
        Set
            Me.oidField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property translationDX() As String
        Get
            Return Me.translationDXField
        End Get
        Set
            Me.translationDXField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property translationDY() As String
        Get
            Return Me.translationDYField
        End Get
        Set
            Me.translationDYField = value
        End Set
    End Property
    
    ''' <summary>
    ''' lastRevisedDate and lastRevisedBy are copied verbatim, and no code here updates them when
    ''' other properties change.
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
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property revisedInIRD() As String
        Get
            Return Me.revisedInIRDField
        End Get
        Set
            Me.revisedInIRDField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property propertiesLink() As String
        Get
            Return Me.propertiesLinkField
        End Get
        Set
            Me.propertiesLinkField = value
        End Set
    End Property
    
End Class

''' <summary>
''' Holds one display rule as seven string attributes, and an absent attribute leaves its property
''' Nothing. In the code shown, the serializer reaches this type only through Template.DisplayRules.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class TemplateDisplayRulesDisplayRule
    
    Private nameField As String
    
    Private descriptionField As String
    
    Private typeField As String
    
    ''' <summary>
    ''' point1 and point2 are plain text, with no link enforced to any Point in the owning template.
    ''' </summary>
    Private point1Field As String
    
    Private point2Field As String
    
    ''' <summary>
    ''' test and value are stored independently, so a rule can carry a test with no value or a value
    ''' with no test.
    ''' </summary>
    Private testField As String
    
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
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set
            Me.typeField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property point1() As String
        Get
            Return Me.point1Field
        End Get
        Set
            Me.point1Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property point2() As String
        Get
            Return Me.point2Field
        End Get
        Set
            Me.point2Field = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property test() As String
        Get
            Return Me.testField
        End Get
        Set
            Me.testField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            ' Here value is the implicit Set parameter, which hides the property of the same name,
            ' so this stores the incoming text instead of calling the property again.
            Me.valueField = value
        End Set
    End Property
    
End Class
