' Root of the XML document: XmlSerializer creates it through the empty constructor, then fills
' Icon from an attribute on the root and Category from child elements, and writes them back the
' same way.
Imports System.Xml.Serialization


<System.Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
<System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class PayitemDatabase
    Private _category() As PayitemCategory
    ''' <summary>
    ''' Categories appear as repeated Category elements directly under the root, with no wrapper
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Category")> _
    Public Property Category() As PayitemCategory()
        Get
            Return _category
        End Get
        Set(ByVal value As PayitemCategory())
            _category = value
        End Set
    End Property
    Public Sub New()
    End Sub
    <XmlAttribute()> _
    Public Property Icon() As String
        Get
            Return _icon
        End Get
        Set(ByVal value As String)
            _icon = value
        End Set
    End Property

    Private _icon As String

End Class
