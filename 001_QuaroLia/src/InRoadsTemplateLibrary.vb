' Models a template library and its point list for XmlSerializer. Category elements sit flat under
' the library, while PointList is a wrapper element whose PointListEntry children fill the
' PointList array. Revision data, the file name and the last template oid are string attributes.
' Unlike the pass-through setters elsewhere, the entry's style setter trims its input, so values
' read from XML come back without surrounding spaces.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsTemplateLibrary
    
    Private categoryField() As Category
    
    Private pointListField() As InRoadsTemplateLibraryPointListPointListEntry
    
    Private lastRevisedDateField As String
    
    Private lastRevisedByField As String
    
    Private fileNameField As String
    
    Private lastTemplateOIDField As String
    
    <System.Xml.Serialization.XmlElementAttribute("Category")>  _
    Public Property Category() As Category()
        Get
            Return Me.categoryField
        End Get
        Set
            Me.categoryField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlArray plus XmlArrayItem nest the entries under one PointList element instead of repeating
    ''' them directly under the library. Changing these attributes changes the XML shape the file
    ''' must have.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),  _
     System.Xml.Serialization.XmlArrayItemAttribute("PointListEntry", GetType(InRoadsTemplateLibraryPointListPointListEntry), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=false)>  _
    Public Property PointList() As InRoadsTemplateLibraryPointListPointListEntry()
        Get
            Return Me.pointListField
        End Get
        Set
            Me.pointListField = value
        End Set
    End Property
    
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
    Public Property fileName() As String
        Get
            Return Me.fileNameField
        End Get
        Set
            Me.fileNameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' lastTemplateOID is stored as text, and nothing here compares it with any Template oid or
    ''' updates it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastTemplateOID() As String
        Get
            Return Me.lastTemplateOIDField
        End Get
        Set
            Me.lastTemplateOIDField = value
        End Set
    End Property
    
End Class

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsTemplateLibraryPointListPointListEntry
    
    ''' <summary>
    ''' name passes through unchanged, unlike style, so spaces around a point name survive a round
    ''' trip.
    ''' </summary>
    Private nameField As String
    
    Private styleField As String
    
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
    Public Property style() As String
        Get
            Return Me.styleField
        End Get
        Set
            ' Trim drops leading and trailing spaces, so "  Solid  " is stored as "Solid",
            ' including during deserialization. Visual Basic's Trim also turns Nothing into an
            ' empty string, so after assigning Nothing the attribute is written as style="" rather
            ' than omitted.
            Me.styleField = Trim(value)
        End Set
    End Property
    
End Class
