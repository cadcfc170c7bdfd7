' Holds one clipping option of a corridor as two string attributes, clippingCorridor and
' clipOption, which XmlSerializer reads and writes by property name. Neither is checked:
' clippingCorridor is not matched against any corridor name, clipOption accepts any text, and an
' absent attribute leaves its property Nothing.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesignerCorridorClippingOption
    
    Private clippingCorridorField As String
    
    Private clipOptionField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property clippingCorridor() As String
        Get
            Return Me.clippingCorridorField
        End Get
        Set
            Me.clippingCorridorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property clipOption() As String
        Get
            Return Me.clipOptionField
        End Get
        Set
            Me.clipOptionField = value
        End Set
    End Property
    
End Class
