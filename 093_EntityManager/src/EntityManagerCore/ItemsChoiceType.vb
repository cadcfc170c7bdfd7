' Item kinds for XML serialization, numbered 0 to 3; XmlType(IncludeInSchema:=False) keeps this
' enum out of any generated schema.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
Namespace EntityManagerCore
<Serializable()>
<GeneratedCode("xsd", "2.0.50727.42")>
<XmlType(IncludeInSchema:=False)>
Public Enum ItemsChoiceType
    AnnotatonScales = 0
    Blocks = 1
    Exception = 2
    Layers = 3
End Enum
End Namespace
