' Classes that XmlSerializer maps to and from the pipe-network part of LandXML. PipeNetworks holds
' PipeNetwork entries, and each of those holds one Feature plus lists of Structs and Pipes. Those
' lists in turn hold Sruct items, each with Invert entries, and Pipe items, each with one
' CircPipe. Properties marked as attributes become XML attributes, and array properties become
' repeated child elements with no wrapper. Each array has an Add method that grows it by one slot
' and stores the new item last. Measurements and cross-references are strings, so they are written
' exactly as set and never parsed.
Imports System.Xml.Serialization

''' <summary>
''' Root container for the networks. DebuggerStepThrough makes the debugger step over these
''' accessors, and AnonymousType only changes how an exported schema describes the type, not the
''' instance XML.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class PipeNetworks
    Private nameField As String

    Private descField As String

    ''' <summary>
    ''' Stays Nothing until AddPipeNetwork runs or the property is set, and while it is Nothing no
    ''' PipeNetwork elements are written.
    ''' </summary>
    Private pipeNetworkField() As LandXMLNamespace.PipeNetwork

    Private lockedField As Boolean = False

    Private sourceField As Boolean = False

    Private groupTypeField As String

    Private gUIDField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is written as its own PipeNetwork element directly under this element, in array
    ''' order. Reading XML back fills the array through this setter.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("PipeNetwork")> _
    Public Property PipeNetwork() As LandXMLNamespace.PipeNetwork()
        Get
            Return Me.pipeNetworkField
        End Get
        Set(ByVal value As LandXMLNamespace.PipeNetwork())
            Me.pipeNetworkField = value
        End Set
    End Property

    ''' <summary>
    ''' The parameter has no type, so it is Object and Length is resolved by late binding, letting
    ''' one helper measure any array. Nothing counts as 0, so the Add methods work before the first
    ''' item exists.
    ''' </summary>
    Private Function Count(ByVal obj) As Integer
        If obj Is Nothing Then Return 0
        Return obj.Length
    End Function

    ''' <summary>
    ''' Appends value and returns it typed as Object, so callers must cast to use it as a
    ''' PipeNetwork. Example: with 2 networks, Count is 2, and ReDim Preserve gives bounds 0..2
    ''' (length 3), so value lands at index 3 - 1 = 2. Starting from Nothing, the array becomes
    ''' length 1 and value goes to index 0. Each call allocates a new array and copies the old
    ''' entries, so n adds cost on the order of n squared copies.
    ''' </summary>
    Public Function AddPipeNetwork(ByVal value As LandXMLNamespace.PipeNetwork) As Object
        ' ReDim on the property reads the array through the getter and stores the enlarged copy
        ' through the setter. Using the old length as the new upper bound is what adds exactly one
        ' slot.
        ReDim Preserve Me.PipeNetwork(Count(Me.PipeNetwork))
        ' Count is recomputed after the resize, so Count - 1 is the new last index, not the old
        ' one.
        Me.PipeNetwork(Count(Me.PipeNetwork) - 1) = value
        Return Me.PipeNetwork(Count(Me.PipeNetwork) - 1)
    End Function

    ''' <summary>
    ''' XmlIgnore keeps isLocked, isSource and GroupType out of the XML entirely. After
    ''' deserialization they hold their field defaults: False, False and Nothing.
    ''' </summary>
    <XmlIgnore()> _
    Public Property isLocked() As Boolean
        Get
            Return Me.lockedField
        End Get
        Set(ByVal value As Boolean)
            Me.lockedField = value
        End Set
    End Property

    <XmlIgnore()> _
    Public Property isSource() As Boolean
        Get
            Return Me.sourceField
        End Get
        Set(ByVal value As Boolean)
            Me.sourceField = value
        End Set
    End Property

    ''' <summary>
    ''' Like the two flags, GroupType lives only in memory and stays Nothing unless code sets it.
    ''' </summary>
    <XmlIgnore()> _
    Public Property GroupType() As String
        Get
            Return Me.groupTypeField
        End Get
        Set(ByVal value As String)
            Me.groupTypeField = value
        End Set
    End Property

End Class

''' <summary>
''' One network, made of a single Feature plus any number of Structs and Pipes groups, each group
''' written as a repeated child element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class PipeNetwork
    Private nameField As String

    ''' <summary>
    ''' The default 'other' is written as the pipeNetType attribute unless replaced. It also
    ''' survives reading XML that omits the attribute, because XmlSerializer only assigns attributes
    ''' it finds.
    ''' </summary>
    Private pipeNetTypeField As String = "other"

    Private descField As String

    ''' <summary>
    ''' Created eagerly, so a new network never has a Nothing Feature and writes a Feature element
    ''' even when it is empty. Setting it to Nothing omits the element.
    ''' </summary>
    Private featureField As Feature = New Feature

    Private structsField() As Structs

    Private pipesField() As Pipes

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property pipeNetType() As String
        Get
            Return Me.pipeNetTypeField
        End Get
        Set(ByVal value As String)
            Me.pipeNetTypeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Feature")> _
    Public Property Feature() As Feature
        Get
            Return Me.featureField
        End Get
        Set(ByVal value As Feature)
            Me.featureField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    ''' <summary>
    ''' A network with two Structs entries writes two sibling Structs elements, each wrapping its
    ''' own Struct list.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Structs")> _
    Public Property Structs() As Structs()
        Get
            Return Me.structsField
        End Get
        Set(ByVal value As Structs())
            Me.structsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Pipes")> _
    Public Property Pipes() As Pipes()
        Get
            Return Me.pipesField
        End Get
        Set(ByVal value As Pipes())
            Me.pipesField = value
        End Set
    End Property

    Private Function Count(ByVal obj) As Integer
        If obj Is Nothing Then Return 0
        Return obj.Length
    End Function

    ''' <summary>
    ''' Appends one Structs group with the same grow-by-one pattern as AddPipeNetwork and returns
    ''' the stored item as Object.
    ''' </summary>
    Public Function AddStructs(ByVal value As Structs) As Object
        ReDim Preserve Me.Structs(Count(Me.Structs))
        Me.Structs(Count(Me.Structs) - 1) = value
        Return Me.Structs(Count(Me.Structs) - 1)
    End Function

    ''' <summary>
    ''' Grows the Pipes array independently of Structs, so indices in the two arrays bear no
    ''' relation to each other.
    ''' </summary>
    Public Function AddPipes(ByVal value As Pipes) As Object
        ReDim Preserve Me.Pipes(Count(Me.Pipes))
        Me.Pipes(Count(Me.Pipes) - 1) = value
        Return Me.Pipes(Count(Me.Pipes) - 1)
    End Function

End Class

''' <summary>
''' Wrapper whose only content is the Sruct list, so the XML nests Struct elements inside a Structs
''' element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Structs
    Private structField() As Sruct

    <System.Xml.Serialization.XmlElementAttribute("Struct")> _
    Public Property Struct() As Sruct()
        Get
            Return Me.structField
        End Get
        Set(ByVal value As Sruct())
            Me.structField = value
        End Set
    End Property

    Private Function Count(ByVal obj) As Integer
        If obj Is Nothing Then Return 0
        Return obj.Length
    End Function

    Public Function AddStruct(ByVal value As Sruct) As Object
        ' Struct without Me resolves to the same property, so the resize still goes through its
        ' getter and setter.
        ReDim Preserve Struct(Count(Struct))
        Struct(Count(Struct) - 1) = value
        Return Struct(Count(Struct) - 1)
    End Function

End Class

''' <summary>
''' One structure node with name and desc attributes, Center and Connection as child elements, and
''' one Invert element per entry.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Sruct
    Private nameField As String

    ''' <summary>
    ''' New structures start with desc 'Null Structure', which is written unless the caller sets
    ''' desc. It is also kept when read XML lacks the attribute.
    ''' </summary>
    Private descField As String = "Null Structure"

    Private centerField As String

    Private connectionField As String

    Private invertField() As Invert

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    ''' <summary>
    ''' With no XML attribute, XmlSerializer writes Center as a child element named after the
    ''' property, with the string as its text.
    ''' </summary>
    Public Property Center() As String
        Get
            Return Me.centerField
        End Get
        Set(ByVal value As String)
            Me.centerField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElementAttribute with no name keeps the element name Connection, the same result as the
    ''' default for a public property.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute()> _
    Public Property Connection() As String
        Get
            Return Me.connectionField
        End Get
        Set(ByVal value As String)
            Me.connectionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Invert")> _
    Public Property Invert() As Invert()
        Get
            Return Me.invertField
        End Get
        Set(ByVal value As Invert())
            Me.invertField = value
        End Set
    End Property

    Private Function Count(ByVal obj) As Integer
        If obj Is Nothing Then Return 0
        Return obj.Length
    End Function

    ''' <summary>
    ''' Appends in call order, and serialization writes the Invert elements in that same order.
    ''' </summary>
    Public Function AddInvert(ByVal value As Invert) As Object
        ReDim Preserve Me.Invert(Count(Me.Invert))
        Me.Invert(Count(Me.Invert) - 1) = value
        Return Me.Invert(Count(Me.Invert) - 1)
    End Function

End Class

''' <summary>
''' The explicit type name only affects schema naming. In instance XML the element name comes from
''' the Invert property on Sruct.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute("Invert", AnonymousType:=True)> _
Public Class Invert
    Private elevField As String

    ''' <summary>
    ''' Starts as 'both' and keeps that value when read XML has no flowDir attribute.
    ''' </summary>
    Private flowDirField As String = "both"

    ''' <summary>
    ''' refPipe is a plain string, and nothing here checks it against the name of any Pipe.
    ''' </summary>
    Private refPipeField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property elev() As String
        Get
            Return Me.elevField
        End Get
        Set(ByVal value As String)
            Me.elevField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property flowDir() As String
        Get
            Return Me.flowDirField
        End Get
        Set(ByVal value As String)
            Me.flowDirField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property refPipe() As String
        Get
            Return Me.refPipeField
        End Get
        Set(ByVal value As String)
            Me.refPipeField = value
        End Set
    End Property

End Class

''' <summary>
''' Wrapper holding the Pipe list, producing Pipe elements nested inside a Pipes element.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Pipes
    Private pipeField() As Pipe

    <System.Xml.Serialization.XmlElementAttribute("Pipe")> _
    Public Property Pipe() As Pipe()
        Get
            Return Me.pipeField
        End Get
        Set(ByVal value As Pipe())
            Me.pipeField = value
        End Set
    End Property

    Private Function Count(ByVal obj) As Integer
        If obj Is Nothing Then Return 0
        Return obj.Length
    End Function

    Public Function AddPipe(ByVal value As Pipe) As Object
        ReDim Preserve Pipe(Count(Pipe))
        Pipe(Count(Pipe) - 1) = value
        Return Pipe(Count(Pipe) - 1)
    End Function

End Class

''' <summary>
''' One pipe whose refStart and refEnd are stored and written as given, with no lookup or
''' validation.
''' </summary>
<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class Pipe
    Private nameField As String

    Private descField As String

    Private refEndField As String

    Private refStartField As String

    ''' <summary>
    ''' Created eagerly, so every Pipe writes a CircPipe child with the default diameter unless
    ''' CircPipe is replaced or set to Nothing.
    ''' </summary>
    Private circPipeField As CircPipe = New CircPipe

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property desc() As String
        Get
            Return Me.descField
        End Get
        Set(ByVal value As String)
            Me.descField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property refEnd() As String
        Get
            Return Me.refEndField
        End Get
        Set(ByVal value As String)
            Me.refEndField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property refStart() As String
        Get
            Return Me.refStartField
        End Get
        Set(ByVal value As String)
            Me.refStartField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("CircPipe")> _
    Public Property CircPipe() As CircPipe
        Get
            Return Me.circPipeField
        End Get
        Set(ByVal value As CircPipe)
            Me.circPipeField = value
        End Set
    End Property

End Class

<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class CircPipe
    ''' <summary>
    ''' The default '*' is written as the diameter attribute until another value is assigned. Any
    ''' numeric text keeps exactly the format the caller gave it.
    ''' </summary>
    Private diameterField As String = "*"

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property diameter() As String
        Get
            Return Me.diameterField
        End Get
        Set(ByVal value As String)
            Me.diameterField = value
        End Set
    End Property

End Class
