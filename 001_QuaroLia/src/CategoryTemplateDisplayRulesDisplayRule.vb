' Carries one display rule as seven string attributes for XmlSerializer and has no logic of its
' own. Each setter stores its value unchanged and each getter returns it, so an attribute missing
' from the XML leaves its property Nothing. Template.vb declares TemplateDisplayRulesDisplayRule
' with the same members, but the two are distinct types, so an instance of this class cannot go
' into Template.DisplayRules.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplateDisplayRulesDisplayRule
    
    Private nameField As String
    
    Private descriptionField As String
    
    Private typeField As String
    
    ''' <summary>
    ''' point1 and point2 are free text, and no check ties them to any other element.
    ''' </summary>
    Private point1Field As String
    
    Private point2Field As String
    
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
            ' Inside Set, value is the implicit setter parameter, not a call back into this
            ' property, so this line stores the incoming text rather than recursing.
            Me.valueField = value
        End Set
    End Property
    
End Class
