Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
''' <summary>
''' Names the element behind each C3DDeliverables.Items entry (the XmlChoiceIdentifier), and is the
''' platform the commands are for. XML uses member names, so renaming changes serialized output.
''' </summary>
<Serializable(), _
GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
XmlTypeAttribute(IncludeInSchema:=False)> _
Public Enum ItemsChoiceType
    MicroStation
    AutoCAD
    Command
End Enum
