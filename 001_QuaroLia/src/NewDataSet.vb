' Acts as a document root with no namespace. XmlSerializer fills Items with one InRoads or
' Category object per matching child element, keeping document order, so callers must test each
' item's type. An element with any other name gets no entry.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class NewDataSet
    
    Private itemsField() As Object
    
    <System.Xml.Serialization.XmlElementAttribute("InRoads", GetType(InRoads)),  _
     System.Xml.Serialization.XmlElementAttribute("Category", GetType(Category))>  _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    
End Class
