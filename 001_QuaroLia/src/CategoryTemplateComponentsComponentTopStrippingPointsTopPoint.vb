' Has the same shape as the bottom stripping point class, with Offset and Elevation mapped to
' same-named XML attributes. It is still a separate anonymous type, so XmlSerializer will not
' accept one where the other is declared.
Imports System.Xml.Serialization
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class CategoryTemplateComponentsComponentTopStrippingPointsTopPoint
    
    Private offsetField As String
    
    Private elevationField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Offset() As String
        Get
            Return Me.offsetField
        End Get
        Set
            Me.offsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Elevation() As String
        Get
            Return Me.elevationField
        End Get
        Set
            Me.elevationField = value
        End Set
    End Property
    
End Class
