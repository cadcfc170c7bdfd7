' Defines the XML-serializable data for one entity's pay-item attributes and the adhoc entries
' attached to it. EntityAttributes maps its attribute strings to unqualified XML elements and
' writes its Adhocs array as a wrapper element with "Adhoc" children. Each Adhoc keeps its kind as
' numeric code text in one field that two properties share. Type reads and writes the raw code,
' while sType converts between the code and the AdhocType member name through Type2String and
' String2Type. Setting either property overwrites the value the other one reads.
Option Compare Binary
Option Explicit On
Option Strict On


<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
    Public Class EntityAttributes

#Region "Members"

    Private _id As String
    Private _description As String
    Private _layer As String
    ''' <summary>
    ''' Starts at "1.00000" so an entity that never receives a QF value still carries a factor. The
    ''' adhoc loader falls back to this text when a parameter group has no usable QF, and it
    ''' overwrites the text when it finds one.
    ''' </summary>
    Private _quantityFactor As String = "1.00000"
    Private _block As String
    Private _blockScale As String
    Private _blockLibrary As String
    Private _categoryPath As String
    Private _computeMethod As String
    ''' <summary>
    ''' Stored as an Integer even though the property exposes text, so the text is normalized on
    ''' every set.
    ''' </summary>
    Private _computeMethodType As Integer
    ''' <summary>
    ''' Initialized to the empty string rather than Nothing, so AlignmentName never returns Nothing.
    ''' </summary>
    Private _alignmentName As String = ""
    Private _adhocs() As Adhoc

#End Region

#Region "Properties"


    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            Me._id = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Layer() As String
        Get
            Return Me._layer
        End Get
        Set(ByVal value As String)
            Me._layer = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Block() As String
        Get
            Return Me._block
        End Get
        Set(ByVal value As String)
            Me._block = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property BlockScale() As String
        Get
            Return Me._blockScale
        End Get
        Set(ByVal value As String)
            Me._blockScale = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property BlockLibrary() As String
        Get
            Return Me._blockLibrary
        End Get
        Set(ByVal value As String)
            Me._blockLibrary = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property CategoryPath() As String
        Get
            Return Me._categoryPath
        End Get
        Set(ByVal value As String)
            Me._categoryPath = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property ComputeMethod() As String
        Get
            Return Me._computeMethod
        End Get
        Set(ByVal value As String)
            Me._computeMethod = value
        End Set
    End Property

    ''' <summary>
    ''' The setter converts text with CInt, so non-numeric text throws. The getter returns the
    ''' integer as text, so "07" is read back as "7".
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property ComputeMethodType() As String
        Get
            Return CStr(Me._computeMethodType)
        End Get
        Set(ByVal value As String)
            Me._computeMethodType = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Has no XmlElement attribute, so this property and QuantityFactor take XmlSerializer's
    ''' default element mapping instead of the explicit unqualified form used by the other
    ''' properties.
    ''' </summary>
    Public Property AlignmentName As String
        Get
            Return _alignmentName
        End Get
        Set(value As String)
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
    ''' Written as a wrapper element whose children are named "Adhoc", and null items are not
    ''' allowed in the array. The adhoc loader treats a Nothing array as no entries.
    ''' </summary>
    <System.Xml.Serialization.XmlArray(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    <System.Xml.Serialization.XmlArrayItem("Adhoc", GetType(Adhoc), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=False)>
    Public Property Adhocs() As Adhoc()
        Get
            Return Me._adhocs
        End Get
        Set(ByVal value As Adhoc())
            Me._adhocs = value
        End Set
    End Property


    Public Property QuantityFactor() As String
        Get
            Return _quantityFactor
        End Get
        Set(ByVal value As String)
            _quantityFactor = value
        End Set
    End Property


#End Region

End Class


''' <summary>
''' One named adhoc entry whose kind, locked flag and value are all kept as text. The kind is the
''' decimal text of an AdhocType value.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Xml.Serialization.XmlType(AnonymousType:=True)> _
Public Class Adhoc

#Region "Members"

    Private _name As String
    Private _type As String
    Private _sType As String
    Private _locked As String
    Private _value As String

#End Region

    ''' <summary>
    ''' These codes are stored in _type as text. The adhoc loader compares against the raw codes 2,
    ''' 3 and 5 rather than these names, so renumbering would change how it groups entries.
    ''' </summary>
    Enum AdhocType As Integer
        [String] = 1
        [Numeric] = 2
        Unit = 3
        Remarks = 4
        Quantity = 5
        Unknown = 6
    End Enum

#Region "Properties"


    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property


    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Type() As String
        Get
            Return Me._type
        End Get
        Set(ByVal value As String)
            Me._type = value
        End Set
    End Property

    ''' <summary>
    ''' Reading yields the member name for the stored code, and writing stores the code for a name,
    ''' so one entry can carry either "2" in Type or "Numeric" here. Whichever property is set last
    ''' decides _type.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property sType() As String
        Get
            Return Type2String()
        End Get
        Set(ByVal value As String)
            _type = String2Type(value)
        End Set
    End Property

    ''' <summary>
    ''' Compares the stored code text exactly against each member's decimal text. Anything else,
    ''' including Nothing or " 2" with a space, yields "Unknown". For example, "5" gives "Quantity".
    ''' </summary>
    Public Function Type2String() As String

        Select Case _type
            Case CStr(AdhocType.Unknown)
                Return AdhocType.Unknown.ToString
            Case CStr(AdhocType.Numeric)
                Return AdhocType.Numeric.ToString
            Case CStr(AdhocType.String)
                Return AdhocType.String.ToString
            Case CStr(AdhocType.Quantity)
                Return AdhocType.Quantity.ToString
            Case CStr(AdhocType.Remarks)
                Return AdhocType.Remarks.ToString
            Case CStr(AdhocType.Unit)
                Return AdhocType.Unit.ToString
            Case Else
                Return AdhocType.Unknown.ToString
        End Select

    End Function

    ''' <summary>
    ''' The inverse of Type2String. Option Compare Binary makes the match case-sensitive, so
    ''' "Numeric" gives "2" but "numeric" falls to the Else branch and gives "6".
    ''' </summary>
    Public Shared Function String2Type(ByVal value As String) As String

        Select Case value
            Case AdhocType.Unknown.ToString
                Return CStr(AdhocType.Unknown)
            Case AdhocType.Numeric.ToString
                Return CStr(AdhocType.Numeric)
            Case AdhocType.String.ToString
                Return CStr(AdhocType.String)
            Case AdhocType.Quantity.ToString
                Return CStr(AdhocType.Quantity)
            Case AdhocType.Remarks.ToString
                Return CStr(AdhocType.Remarks)
            Case AdhocType.Unit.ToString
                Return CStr(AdhocType.Unit)
            Case Else
                Return CStr(AdhocType.Unknown)
        End Select

    End Function

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Locked() As String
        Get
            Return Me._locked
        End Get
        Set(ByVal value As String)
            Me._locked = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElement(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
    Public Property Value() As String
        Get
            Return Me._value
        End Get
        Set(ByVal value As String)
            Me._value = value
        End Set
    End Property

#End Region

End Class
