' Models the element that groups corridors: each Corridor child element in the XML becomes one
' entry of the Corridor array. The revision, active-corridor, units and file-name details travel
' as string attributes. XmlSerializer calls the setters while reading and the getters while
' writing, and no other code runs here.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true)>  _
Public Class InRoadsRoadwayDesigner
    
    ''' <summary>
    ''' This stays Nothing when the XML holds no Corridor element, so callers must check before
    ''' looping. The setter stores the caller's array reference, so later edits to that array show
    ''' up here.
    ''' </summary>
    Private corridorField() As InRoadsRoadwayDesignerCorridor
    
    Private lastRevisedDateField As String
    
    Private lastRevisedByField As String
    
    Private lastActiveCorridorField As String
    
    Private linearUnitsField As String
    
    Private fileNameField As String
    
    <System.Xml.Serialization.XmlElementAttribute("Corridor", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Property Corridor() As InRoadsRoadwayDesignerCorridor()
        Get
            Return Me.corridorField
        End Get
        Set
            Me.corridorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedDate() As String
        Get
            Return Me.lastRevisedDateField
        End Get
        Set
            Me.lastRevisedDateField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastRevisedBy() As String
        Get
            Return Me.lastRevisedByField
        End Get
        Set
            Me.lastRevisedByField = value
        End Set
    End Property
    
    ''' <summary>
    ''' lastActiveCorridor is only stored as text, and nothing here ties it to a name in Corridor.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property lastActiveCorridor() As String
        Get
            Return Me.lastActiveCorridorField
        End Get
        Set
            Me.lastActiveCorridorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property linearUnits() As String
        Get
            Return Me.linearUnitsField
        End Get
        Set
            Me.linearUnitsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property fileName() As String
        Get
            Return Me.fileNameField
        End Get
        Set
            Me.fileNameField = value
        End Set
    End Property
    
End Class
