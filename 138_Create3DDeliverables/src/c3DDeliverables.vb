' Maps an XML settings document to objects and back with XmlSerializer: a root C3DDeliverables
' element holds MicroStation, AutoCAD and bare Command elements, and each Command carries Source,
' Destination, Naming, Prefix and Suffix as attributes. The Read overloads parse from a path or an
' open StreamReader through NamespaceIgnore. NamespaceIgnore reports every node as namespace-free,
' so a file whose elements carry a namespace still matches the namespace-less classes. Write
' serializes the whole tree back to a file. Items and ItemsElementName are parallel arrays, so the
' name at each index tells which element the object at that index came from.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
<System.Serializable(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
System.Diagnostics.DebuggerStepThrough(), _
System.ComponentModel.DesignerCategory("code"), _
System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class Command

    ''' <summary>
    ''' Backing fields for the five Command attributes; an attribute absent from the XML leaves its
    ''' field Nothing.
    ''' </summary>
    Private sourceField As String

    Private destinationField As String

    Private namingField As String

    Private prefixField As String

    Private suffixField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Source() As String
        Get
            Return Me.sourceField
        End Get
        Set(ByVal value As String)
            Me.sourceField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Destination() As String
        Get
            Return Me.destinationField
        End Get
        Set(ByVal value As String)
            Me.destinationField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Naming() As String
        Get
            Return Me.namingField
        End Get
        Set(ByVal value As String)
            Me.namingField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Prefix() As String
        Get
            Return Me.prefixField
        End Get
        Set(ByVal value As String)
            Me.prefixField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Suffix() As String
        Get
            Return Me.suffixField
        End Get
        Set(ByVal value As String)
            Me.suffixField = value
        End Set
    End Property
End Class

<System.Serializable(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Partial Public Class C3DDeliverables

    ''' <summary>
    ''' Holds C3DDeliverablesMicroStation, Command and C3DDeliverablesAutoCAD objects in the order
    ''' their elements appear in the document.
    ''' </summary>
    Private itemsField() As Object

    ''' <summary>
    ''' Must stay the same length as itemsField and in step with it, because the serializer reads
    ''' the choice value at index i to pick the element name written for Items(i).
    ''' </summary>
    Private itemsElementNameField() As ItemsChoiceType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("MicroStation", GetType(C3DDeliverablesMicroStation), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),
     System.Xml.Serialization.XmlElementAttribute("Command", GetType(Command)),
    System.Xml.Serialization.XmlElementAttribute("AutoCAD", GetType(C3DDeliverablesAutoCAD), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),
    System.Xml.Serialization.XmlChoiceIdentifierAttribute("ItemsElementName")> _
    Public Property Items() As Object()
        Get
            Return Me.itemsField
        End Get
        Set(ByVal value As Object())
            Me.itemsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute(), _
    System.Xml.Serialization.XmlElementAttribute("ItemsElementName")> _
    Public Property ItemsElementName() As ItemsChoiceType()
        Get
            Return Me.itemsElementNameField
        End Get
        Set(ByVal value As ItemsChoiceType())
            Me.itemsElementNameField = value
        End Set
    End Property


    Public Shared Function Read(ByVal sr As System.IO.StreamReader) As C3DDeliverables
        Try
            ' A new serializer is built on every call; nothing is cached between reads.
            Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(C3DDeliverables))
            Try
                ' Wrapping the reader in NamespaceIgnore lets elements that carry a namespace
                ' match the root type, which is declared with an empty namespace.
                Read = mySerializer.Deserialize(New NamespaceIgnore(sr))
            Catch ex As Exception
                Throw ex
            Finally
                ' The caller's reader is closed here whether parsing succeeds or fails, so it
                ' cannot be read again after this call.
                sr.Close()
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Shared Function Read(ByVal fn As String) As C3DDeliverables
        Try
            ' If the file cannot be opened, the exception is thrown here, before the inner Try, so
            ' the Finally close does not run; no reader is open at that point.
            Dim sr As StreamReader = New StreamReader(fn)
            Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(C3DDeliverables))
            Try
                Read = mySerializer.Deserialize(New NamespaceIgnore(sr))
            Catch ex As Exception
                Throw ex
            Finally
                sr.Close()
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Any failure while writing is passed on to the caller, and the file may be left
    ''' empty or incomplete.
    ''' </summary>
    Public Sub Write(ByVal fn As String)
        Try
            ' False overwrites any existing file instead of appending, and Using closes the writer
            ' even when serialization throws.
            Using sw As StreamWriter = New StreamWriter(fn, False)
                Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(C3DDeliverables))
                mySerializer.Serialize(sw, Me)
            End Using

        Catch ex As Exception
            ' A bare Throw passes the original exception on with its stack trace intact.
            Throw
        End Try
    End Sub
End Class


'''<remarks/>
<System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True)> _
Partial Public Class C3DDeliverablesAutoCAD

    ''' <summary>
    ''' Each Command child of the AutoCAD element becomes one entry here.
    ''' </summary>
    Private commandField() As Command

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Command")> _
    Public Property Command() As Command()
        Get
            Return Me.commandField
        End Get
        Set(ByVal value() As Command)
            Me.commandField = value
        End Set
    End Property


    Public Sub Remove()
        ' Clears every AutoCAD command, so a later Write emits the AutoCAD element with no Command
        ' children.
        Me.commandField = Nothing
    End Sub
End Class

'''<remarks/>
<System.Serializable(), System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code"), System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True)> _
Partial Public Class C3DDeliverablesMicroStation

    Private commandField() As Command

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Command")> _
    Public Property Command() As Command()
        Get
            Return Me.commandField
        End Get
        Set(ByVal value() As Command)
            Me.commandField = value
        End Set
    End Property


    Public Sub Remove()
        ' Goes through the property setter rather than the field, with the same effect as the
        ' AutoCAD version.
        Me.Command = Nothing
    End Sub
End Class

Public Class NamespaceIgnore
    Inherits XmlTextReader

    ''This class is needed to remove the Namespace from the xml

    Public Sub New(ByVal reader As TextReader)
        MyBase.New(reader)
        ' With no resolver, external resources referenced by the document, such as a DTD, are not
        ' fetched.
        Me.XmlResolver = Nothing
    End Sub

    Public Overrides ReadOnly Property NamespaceURI() As String
        Get
            ' Returning an empty string for every node hides whatever namespace the file declares,
            ' so all elements match the serializer's empty-namespace mappings.
            Return ""
        End Get
    End Property
End Class
