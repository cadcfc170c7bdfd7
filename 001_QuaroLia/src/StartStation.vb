' Represents a station record that can be the root of its own namespace-free XML document as well
' as sit inside a corridor. Its five values (internal station, external station, external station
' name, and x and y locations) are string attributes that XmlSerializer copies in and out
' unchanged.
Imports System.Xml.Serialization

<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class StartStation
    
    ''' <summary>
    ''' internalStation and externalStation are separate strings here. Nothing converts one into the
    ''' other, so a caller that changes one must set the other itself.
    ''' </summary>
    Private internalStationField As String
    
    Private externalStationField As String
    
    Private externalStationNameField As String
    
    ''' <summary>
    ''' xLocation and yLocation are kept as text, so coordinate precision is exactly what the XML
    ''' held, with no parsing or culture conversion.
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
