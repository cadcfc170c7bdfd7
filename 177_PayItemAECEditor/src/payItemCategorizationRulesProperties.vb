' The Properties element of the categorization rules that iAECCategories reads, taken from
' 093_EntityManager/src/EntityManagerCore/xmlCategorization.Designer.vb.

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class payItemCategorizationRulesProperties
  
  ''' <summary>
  ''' Backing field of Company: it holds Nothing until the serializer finds a Company child element,
  ''' and a Nothing value leaves the element out when the object is written.
  ''' </summary>
  Private companyField As String
  
  Private productField As String
  
  Private descriptionField As String
  
  Private versionField As String
  
  '''<remarks/>
  <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
  Public Property Company() As String
    Get
      ' Form is unqualified, so the serializer matches this child element without the schema's
      ' namespace.
      Return Me.companyField
    End Get
    Set
      Me.companyField = value
    End Set
  End Property
  
  '''<remarks/>
  <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
  Public Property Product() As String
    Get
      ' Product follows the same pattern as Company: plain text taken as it stands, with no
      ' parsing or checks.
      Return Me.productField
    End Get
    Set
      Me.productField = value
    End Set
  End Property
  
  '''<remarks/>
  <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
  Public Property Description() As String
    Get
      ' The categorization description is handed back exactly as the rules file holds it; blank
      ' text is not turned into Nothing.
      Return Me.descriptionField
    End Get
    Set
      Me.descriptionField = value
    End Set
  End Property
  
  '''<remarks/>
  <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
  Public Property Version() As String
    Get
      ' Version is kept as a string and never parsed here, so any version format found in the file
      ' is accepted.
      Return Me.versionField
    End Get
    Set
      Me.versionField = value
    End Set
  End Property
End Class
