' Maps an XML file of known exceptions onto classes for XmlSerializer and loads it through Read.
' The root holds a mixed sequence of AnnotatonScales, Blocks and Layers groups and bare Exception
' elements, each group holding repeated Exception elements with Name, Value and Replace
' attributes. Read hands the file to the serializer through NamespaceIgnore, so documents that
' carry a namespace still match these namespace-less mappings, and it reports failures in a
' message box instead of throwing.
Option Strict Off
Option Explicit On

Namespace EntityManager
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class KnownException

    ''' <summary>
    ''' Each field backs one XML attribute of an Exception element; an absent attribute leaves it
    ''' Nothing.
    ''' </summary>
    Private nameField As String

    Private valueField As String

    Private replaceField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Replace() As String
        Get
            Return Me.replaceField
        End Get
        Set(ByVal value As String)
            Me.replaceField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=False)> _
Public Class KnownExceptions

    ''' <summary>
    ''' Holds the root's child elements in document order; each item's type follows its element name
    ''' through the XmlElement attributes on Items, so a Blocks element becomes
    ''' KnownExceptionsBlocks and a bare Exception element becomes KnownException.
    ''' </summary>
    Private itemsField() As Object

    ''' <summary>
    ''' Parallel to itemsField: entry i names the element that produced Items(i), as
    ''' XmlChoiceIdentifier requires, so an instance built for serializing needs both arrays of the
    ''' same length and order.
    ''' </summary>
    Private itemsElementNameField() As ItemsChoiceType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("AnnotatonScales", GetType(KnownExceptionsAnnotatonScales), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("Blocks", GetType(KnownExceptionsBlocks), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
     System.Xml.Serialization.XmlElementAttribute("Exception", GetType(KnownException)), _
     System.Xml.Serialization.XmlElementAttribute("Layers", GetType(KnownExceptionsLayers), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified), _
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
    <System.Xml.Serialization.XmlElementAttribute("ItemsElementName"), _
    System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property ItemsElementName() As ItemsChoiceType()
        Get
            Return Me.itemsElementNameField
        End Get
        Set(ByVal value As ItemsChoiceType())
            Me.itemsElementNameField = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the deserialized root, or Nothing after showing a message box when opening or
    ''' reading fails. Option Strict Off lets the Object from Deserialize be returned without an
    ''' explicit cast.
    ''' </summary>
    Public Shared Function Read(ByVal fn As String) As EntityManager.KnownExceptions

        Try
            'Read from XML
            Dim sr As New System.IO.StreamReader(fn)
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(EntityManager.KnownExceptions))

            Try
                ' Serializer errors, such as malformed XML or elements that match no mapping, land
                ' in the inner Catch with the "stream" message; a missing or locked file fails in
                ' the StreamReader constructor and gets the outer "deserialize" message.
                Return serializer.Deserialize(New EntityManager.NamespaceIgnore(sr))
            Catch ex As Exception
                MsgBox("Failed to stream data. Reason: " & ex.Message)
            Finally
                ' Closes the file whether Deserialize returned or threw, before the value leaves
                ' Read.
                sr.Close()
            End Try


        Catch ex As Exception
            MsgBox("Failed to deserialize data. Reason: " & ex.Message)

        End Try

        ' Reached only after one of the Catch blocks has run.
        Return Nothing
    End Function

End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KnownExceptionsAnnotatonScales

    ''' <summary>
    ''' Repeated Exception children of an AnnotatonScales element fill this array in document order.
    ''' </summary>
    Private exceptionField() As KnownException

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Exception")> _
    Public Property Exceptions() As KnownException()
        Get
            Return Me.exceptionField
        End Get
        Set(ByVal value As KnownException())
            Me.exceptionField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KnownExceptionsBlocks

    ''' <summary>
    ''' Same mapping for Exception children of a Blocks element.
    ''' </summary>
    Private exceptionField() As KnownException

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Exception")> _
    Public Property Exceptions() As KnownException()
        Get
            Return Me.exceptionField
        End Get
        Set(ByVal value As KnownException())
            Me.exceptionField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
System.SerializableAttribute(), _
System.Diagnostics.DebuggerStepThroughAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Class KnownExceptionsLayers

    ''' <summary>
    ''' Same mapping for Exception children of a Layers element.
    ''' </summary>
    Private exceptionField() As KnownException

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Exception")> _
    Public Property Exceptions() As KnownException()
        Get
            Return Me.exceptionField
        End Get
        Set(ByVal value As KnownException())
            Me.exceptionField = value
        End Set
    End Property
End Class

End Namespace
