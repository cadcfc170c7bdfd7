' Holds one entity's settings and its ad hoc parameters in a form XmlSerializer reads and writes.
' EntityAttributes keeps the text settings, including compute method and quantity factor, and owns
' an Adhoc array written inside an Adhocs wrapper element. Each Adhoc stores its kind as an
' AdhocType number held in text, and sType offers the same kind by name, converting through
' Type2String and String2Type. The ComputeMethodType and AlignmentName setters normalise what they
' are given.
Imports System.Xml.Serialization

<System.Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class EntityAttributes
    ''' <summary>
    ''' Unqualified form writes this element, and each one marked the same way, without a namespace
    ''' prefix.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Id As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property

    Private _id, _description, _layer, _quantityFactor As String
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set(value As String)
            _layer = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Block() As String
        Get
            Return _block
        End Get
        Set(value As String)
            _block = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BlockScale() As String
        Get
            Return _blockScale
        End Get
        Set(value As String)
            _blockScale = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property BlockLibrary() As String
        Get
            Return _blockLibrary
        End Get
        Set(value As String)
            _blockLibrary = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property CategoryPath() As String
        Get
            Return _categoryPath
        End Get
        Set(value As String)
            _categoryPath = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ComputeMethod() As String
        Get
            Return _computeMethod
        End Get
        Set(value As String)
            _computeMethod = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property ComputeMethodType() As String
        Get
            Return _computeMethodType
        End Get
        Set(ByVal value As String)
            ' The value is stored as an integer, so "03" reads back as "3"; text that cannot
            ' convert makes the setter throw, which also fails deserialization.
            _computeMethodType = CType(value, Integer)
        End Set
    End Property

    Public Property AlignmentName() As String
        Get
            Return _alignmentName
        End Get
        Set(ByVal value As String)
            ' Nothing, an empty string (which equals Nothing in this comparison) and the "<None>"
            ' placeholder all become an empty string, so with the field's initial value the getter
            ' never returns Nothing.
            If value = Nothing Then
                _alignmentName = ""
            ElseIf value = "<None>" Then
                _alignmentName = ""
            Else
                _alignmentName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' IsNullable False means Nothing entries in the array are left out instead of being written as
    ''' nil elements.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    <System.Xml.Serialization.XmlArrayItemAttribute("Adhoc", GetType(Adhoc), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)> _
    Public Property Adhocs() As Adhoc()
        Get
            Return _adhocs
        End Get
        Set(ByVal value As Adhoc())
            _adhocs = value
        End Set
    End Property

    Private _categoryPath As String
    Private _computeMethod As String
    Private _computeMethodType As Integer
    Private _alignmentName As String = ""
    Private _adhocs As Adhoc()
    Public Property QuantityFactor() As String
        Get
            Return _quantityFactor
        End Get
        Set(ByVal value As String)
            _quantityFactor = value
        End Set
    End Property
    Public Sub New()
        ' XmlSerializer runs this constructor first, so XML without a QuantityFactor element
        ' leaves "1.00000".
        _quantityFactor = "1.00000"
    End Sub
    Private _block As String
    Private _blockScale As String
    Private _blockLibrary As String
End Class
''' <summary>
''' One ad hoc parameter: a name, a value, a lock flag and a kind, all held as text.
''' </summary>
<System.Serializable()> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Adhoc
    ''' <summary>
    ''' _type keeps the kind as the enum number in text, such as "2" for Numeric; getAdhocParms
    ''' compares against these numbers.
    ''' </summary>
    Private _name As String
    Private _type As String
    Private _sType As String
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(ByVal value As String)
            _type = value
        End Set
    End Property
    ''' <summary>
    ''' Type and sType are both serialized; when a document lists them in the order written here,
    ''' sType is read last and decides the kind.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property sType As String
        Get
            ' Setting sType to "Numeric" stores "2" in _type and reading gives "Numeric" back; a
            ' name that matches no member stores Unknown's "6".
            Return Type2String()
        End Get
        Set(value As String)
            _type = String2Type(value)
        End Set
    End Property
    Public Function Type2String() As String
        ' Comparing the string _type with enum members converts it to a number, so "5" gives
        ' "Quantity", an unmatched number such as "9" gives "Unknown", and non-numeric text
        ' throws.
        Select Case _type
            Case AdhocType.Unknown
                Return AdhocType.Unknown.ToString
            Case AdhocType.Numeric
                Return AdhocType.Numeric.ToString
            Case AdhocType.String
                Return AdhocType.String.ToString
            Case AdhocType.Quantity
                Return AdhocType.Quantity.ToString
            Case AdhocType.Remarks
                Return AdhocType.Remarks.ToString
            Case AdhocType.Unit
                Return AdhocType.Unit.ToString
            Case Else
                Return AdhocType.Unknown.ToString
        End Select
    End Function
    Public Shared Function String2Type(value As String) As String
        ' Names must match exactly, case included; the member returned becomes its number as text
        ' through the String return type, so "Remarks" gives "4" and any other input gives "6".
        Select Case value
            Case AdhocType.Unknown.ToString
                Return AdhocType.Unknown
            Case AdhocType.Numeric.ToString
                Return AdhocType.Numeric
            Case AdhocType.String.ToString
                Return AdhocType.String
            Case AdhocType.Quantity.ToString
                Return AdhocType.Quantity
            Case AdhocType.Remarks.ToString
                Return AdhocType.Remarks
            Case AdhocType.Unit.ToString
                Return AdhocType.Unit
            Case Else
                Return AdhocType.Unknown
        End Select
    End Function
    ''' <summary>
    ''' Type elements in stored XML and the stored _type text hold these numbers, so renumbering a
    ''' member changes how existing data is read.
    ''' </summary>
    Public Enum AdhocType
        [String] = 1
        Numeric = 2
        Unit = 3
        Remarks = 4
        Quantity = 5
        Unknown = 6
    End Enum
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Locked() As String
        Get
            Return _locked
        End Get
        Set(ByVal value As String)
            _locked = value
        End Set
    End Property
    <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
    Private _locked, _value As String
End Class
