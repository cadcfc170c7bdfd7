' Has the same five string attributes as StartStation but is a separate type, so XmlSerializer
' maps it to the StopStation element name. It too may be the root of its own namespace-free
' document, with every setter storing its value unchanged.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class StopStation
    
    ''' <summary>
    ''' No check relates this record to a start station or compares the two, so nothing here keeps a
    ''' stop after its start or even requires a start to exist.
    ''' </summary>
    Private internalStationField As String
    
    Private externalStationField As String
    
    Private externalStationNameField As String
    
    ''' <summary>
    ''' Coordinates stay strings with no parsing, so a value such as 1234.50 keeps its trailing zero
    ''' on a round trip and an empty attribute is kept as an empty string.
    ''' </summary>
    Private xLocationField As String
    
    Private yLocationField As String
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property internalStation() As String
        Get
            Return Me.internalStationField
        End Get
        Set
            Me.internalStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property externalStation() As String
        Get
            Return Me.externalStationField
        End Get
        Set
            Me.externalStationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property externalStationName() As String
        Get
            Return Me.externalStationNameField
        End Get
        Set
            Me.externalStationNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property xLocation() As String
        Get
            Return Me.xLocationField
        End Get
        Set
            Me.xLocationField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property yLocation() As String
        Get
            Return Me.yLocationField
        End Get
        Set
            Me.yLocationField = value
        End Set
    End Property
    
End Class
