' Maps a pay item categorization rules XML document onto objects and loads one from a file. The
' root class iAECCategories keeps its child elements in one mixed Items array, and the serializer
' picks each entry's type from the element name. A categories element wraps a list of category
' entries. A category can hold further category elements, so categories form a tree. Read opens
' the file, wraps the reader in NamespaceIgnore, deserializes the root, and reports any failure in
' a message box instead of throwing.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute("payItemCategorizationRules", [Namespace]:="", IsNullable:=False)>
Public Class iAECCategories
  'eop http://stackoverflow.com/questions/5681822/disable-namespace-generation-in-xmlserializer
  <System.Xml.Serialization.XmlElementAttribute("Properties", GetType(payItemCategorizationRulesProperties), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),
   System.Xml.Serialization.XmlElementAttribute("categories", GetType(payItemCategorizationRulesCategories), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified),
   System.Xml.Serialization.XmlElementAttribute("category", GetType(category)),
   System.Xml.Serialization.XmlElementAttribute("payItemIDLocation", GetType(payItemCategorizationRulesPayItemIDLocation), Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>
  Public Property Items() As Object()
    Get
      Return Me.itemsField
    End Get
    Set(ByVal value As Object())
      Me.itemsField = value
    End Set
  End Property

  ''' <summary>
  ''' Filled by the serializer with one entry per matching child element, in document order, each
  ''' typed by its element name, so code reading Items must check each entry's type before casting.
  ''' </summary>
  Private itemsField() As Object

  ''' <summary>
  ''' Uses none of the instance's own state; it returns a newly deserialized root, or Nothing after
  ''' an error has been shown, so callers must test for Nothing.
  ''' </summary>
  Public Function Read(ByVal fn As String) As iAECCategories
    ' this prog reads the AECCaegories.xml file and make available for modification or manipulation

    Dim myresult As iAECCategories
    Try
      ' A missing or unreadable file throws here, before the inner Try, so the outer handler
      ' reports it and no reader needs closing.
      Dim myStreamReader As New StreamReader(fn)
      Dim mySerializer As New XmlSerializer(GetType(iAECCategories))
      Try
        ' Parse errors from malformed XML or unexpected elements land in the inner handler, which
        ' shows the message and falls through to the final Return.
        myresult = CType(mySerializer.Deserialize(New NamespaceIgnore(myStreamReader)), iAECCategories)
        Return myresult
      Catch ex As Exception
        MsgBox("Failed to stream data. Reason: " & ex.Message)
      Finally
        ' Runs on success too, after the Return value has been taken, so the file handle is
        ' released on every path that opened it.
        myStreamReader.Close()
      End Try
    Catch ex As Exception
      MsgBox("Failed to deserialize data. Reason: " & ex.Message)
    End Try

    ' Reached only after one of the two handlers has shown its message.
    Return Nothing
  End Function
End Class

<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class payItemCategorizationRulesCategories
  ''' <summary>
  ''' Holds the repeated category children of a categories element; stays Nothing when the element
  ''' has none.
  ''' </summary>
  Private categoryField() As category

  <System.Xml.Serialization.XmlElementAttribute("category")> _
  Public Property category() As category()
    Get
      Return Me.categoryField
    End Get
    Set
      Me.categoryField = value
    End Set
  End Property
End Class

<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
Public Class payItemCategorizationRulesPayItemIDLocation
  ''' <summary>
  ''' Start and end arrive as child element text and are kept as raw strings; nothing here parses or
  ''' checks them.
  ''' </summary>
  Private startField As String

  Private endField As String

  <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
  Public Property start() As String
    Get
      Return Me.startField
    End Get
    Set
      Me.startField = value
    End Set
  End Property

  <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
  Public Property [end]() As String
    Get
      Return Me.endField
    End Get
    Set
      Me.endField = value
    End Set
  End Property

End Class

<System.SerializableAttribute(),
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),
 System.Diagnostics.DebuggerStepThroughAttribute(),
 System.ComponentModel.DesignerCategoryAttribute("code"),
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
Public Class category
  ''' <summary>
  ''' Nested category child elements, which make each category a node in a tree; stays Nothing for a
  ''' leaf category.
  ''' </summary>
  Private category1Field() As category

  ''' <summary>
  ''' This and the fields below map to XML attributes, kept as raw strings and left Nothing when an
  ''' attribute is absent.
  ''' </summary>
  Private typeField As String

  Private startField As String

  Private endField As String

  Private titleField As String

  Private descriptionField As String

  <System.Xml.Serialization.XmlElementAttribute("category")> _
  Public Property category1() As category()
    Get
      Return Me.category1Field
    End Get
    Set
      Me.category1Field = value
    End Set
  End Property

  <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property type() As String
    Get
      Return Me.typeField
    End Get
    Set
      Me.typeField = value
    End Set
  End Property

  <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property start() As String
    Get
      Return Me.startField
    End Get
    Set
      Me.startField = value
    End Set
  End Property

  <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property [end]() As String
    Get
      Return Me.endField
    End Get
    Set
      Me.endField = value
    End Set
  End Property

  <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property title() As String
    Get
      Return Me.titleField
    End Get
    Set
      Me.titleField = value
    End Set
  End Property

  <System.Xml.Serialization.XmlAttributeAttribute()> _
  Public Property description() As String
    Get
      Return Me.descriptionField
    End Get
    Set
      Me.descriptionField = value
    End Set
  End Property
End Class
