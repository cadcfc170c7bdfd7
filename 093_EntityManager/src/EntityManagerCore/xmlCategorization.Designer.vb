Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace EntityManagerCore
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
   Global.System.SerializableAttribute(),  _
   Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
   Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
   Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
   Global.System.Xml.Serialization.XmlRootAttribute("payItemCategorizationRules", Namespace:="", IsNullable:=false)>  _
  Public Class iAECCategories
    
    Private itemsField() As Object
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("Properties", GetType(payItemCategorizationRulesProperties), Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified),  _
     Global.System.Xml.Serialization.XmlElementAttribute("categories", GetType(payItemCategorizationRulesCategories), Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified),  _
     Global.System.Xml.Serialization.XmlElementAttribute("category", GetType(category)),  _
     Global.System.Xml.Serialization.XmlElementAttribute("payItemIDLocation", GetType(payItemCategorizationRulesPayItemIDLocation), Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
    Public Property Items() As Object()
      Get
        Return Me.itemsField
      End Get
      Set
        Me.itemsField = value
      End Set
    End Property

    Public Shared Function Read(fn As String) As iAECCategories
      Dim sw As StreamReader

      Try

        sw = New StreamReader(fn)
        Dim xSerial As New XmlSerializer(GetType(iAECCategories))

        Try
          Dim ctest As iAECCategories = DirectCast(xSerial.Deserialize(New NamespaceIgnore(sw)), iAECCategories)
          Return ctest
        Catch ex As Exception
          MsgBox("Failed to stream data. Reason: " & ex.Message)
        Finally
          sw.Close()
        End Try

      Catch ex As Exception
        MsgBox("Failed to deserialize data. Reason: " & ex.Message)
      End Try

      Return Nothing

    End Function

  End Class
  
  '''<remarks/>
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
   Global.System.SerializableAttribute(),  _
   Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
   Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
   Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
  Public Class payItemCategorizationRulesProperties
    
    Private companyField As String
    
    Private productField As String
    
    Private descriptionField As String
    
    Private versionField As String
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
    Public Property Company() As String
      Get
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
        Return Me.versionField
      End Get
      Set
        Me.versionField = value
      End Set
    End Property
  End Class
  
  '''<remarks/>
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
   Global.System.SerializableAttribute(),  _
   Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
   Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
   Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
  Public Class payItemCategorizationRulesCategories
    
    Private categoryField() As category
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("category")>  _
    Public Property category() As category()
      Get
        Return Me.categoryField
      End Get
      Set
        Me.categoryField = value
      End Set
    End Property
  End Class
  
  '''<remarks/>
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
   Global.System.SerializableAttribute(),  _
   Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
   Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
   Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
  Public Class payItemCategorizationRulesPayItemIDLocation
    
    Private startField As String
    
    Private endField As String
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
    Public Property start() As String
      Get
        Return Me.startField
      End Get
      Set
        Me.startField = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute(Form:=Global.System.Xml.Schema.XmlSchemaForm.unqualified)>  _
    Public Property [end]() As String
      Get
        Return Me.endField
      End Get
      Set
        Me.endField = value
      End Set
    End Property
  End Class
  
  '''<remarks/>
  <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"),  _
   Global.System.SerializableAttribute(),  _
   Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
   Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
   Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
   Global.System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=false)>  _
  Public Class category
    
    Private category1Field() As category
    
    Private typeField As String
    
    Private startField As String
    
    Private endField As String
    
    Private titleField As String
    
    Private descriptionField As String
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("category")>  _
    Public Property category1() As category()
      Get
        Return Me.category1Field
      End Get
      Set
        Me.category1Field = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property type() As String
      Get
        Return Me.typeField
      End Get
      Set
        Me.typeField = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property start() As String
      Get
        Return Me.startField
      End Get
      Set
        Me.startField = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [end]() As String
      Get
        Return Me.endField
      End Get
      Set
        Me.endField = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property title() As String
      Get
        Return Me.titleField
      End Get
      Set
        Me.titleField = value
      End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property description() As String
      Get
        Return Me.descriptionField
      End Get
      Set
        Me.descriptionField = value
      End Set
    End Property
  End Class
  
End Namespace
