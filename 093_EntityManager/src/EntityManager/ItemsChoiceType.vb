' Tags which kind of element fills a choice slot when this XML-serialized data is read or written.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
Namespace EntityManager
''' <summary>
''' The enum is left out of any generated schema because IncludeInSchema is False.
''' </summary>
<Serializable(), _
GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
XmlTypeAttribute(IncludeInSchema:=False)> _
Public Enum ItemsChoiceType
    AnnotatonScales
    Blocks
    Exception
    Layers
End Enum
End Namespace
