' Classes that XmlSerializer maps to a surface section. A Surface holds SourceData and Definition
' lists; SourceData groups breaklines, contours and data points, and Definition holds point and
' face lists plus area attributes. There are no Add helpers, so callers build and assign whole
' arrays. Every value, elevations and areas included, is a string written verbatim.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Surface

    ''' <summary>
    ''' Both arrays are written as repeated SourceData and Definition elements directly under
    ''' Surface, and nothing is written while an array is Nothing.
    ''' </summary>
    Private sourceDataField() As SourceData

    Private definitionField() As Definition

    Private nameField As String

    Private oIDField As String

    Private stateField As String

    <XmlElementAttribute("SourceData")> _
    Public Property SourceData() As SourceData()
        Get
            Return Me.sourceDataField
        End Get
        Set(ByVal value As SourceData())
            Me.sourceDataField = value
        End Set
    End Property

    <XmlElementAttribute("Definition")> _
    Public Property Definition() As Definition()
        Get
            Return Me.definitionField
        End Get
        Set(ByVal value As Definition())
            Me.definitionField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property OID() As String
        Get
            Return Me.oIDField
        End Get
        Set(ByVal value As String)
            Me.oIDField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property state() As String
        Get
            Return Me.stateField
        End Get
        Set(ByVal value As String)
            Me.stateField = value
        End Set
    End Property

End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class SourceData

    Private breaklinesField() As Breakline

    Private contoursField() As Contour

    Private dataPointsField() As DataPoints

    ''' <summary>
    ''' XmlArrayItem without XmlElement makes this a wrapped list: one Breaklines element containing
    ''' one Breakline element per entry. Contours works the same way with Contour items.
    ''' </summary>
    <XmlArrayItemAttribute("Breakline", GetType(Breakline), IsNullable:=False)> _
    Public Property Breaklines() As Breakline()
        Get
            Return Me.breaklinesField
        End Get
        Set(ByVal value As Breakline())
            Me.breaklinesField = value
        End Set
    End Property

    <XmlArrayItemAttribute("Contour", GetType(Contour), IsNullable:=False)> _
    Public Property Contours() As Contour()
        Get
            Return Me.contoursField
        End Get
        Set(ByVal value As Contour())
            Me.contoursField = value
        End Set
    End Property

    ''' <summary>
    ''' DataPoints instead uses XmlElement, so its entries appear as sibling DataPoints elements
    ''' with no wrapper.
    ''' </summary>
    <XmlElementAttribute("DataPoints")> _
    Public Property DataPoints() As DataPoints()
        Get
            Return Me.dataPointsField
        End Get
        Set(ByVal value As DataPoints())
            Me.dataPointsField = value
        End Set
    End Property

End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Contour

    Private pntList2DField As String

    Private elevField As String

    ''' <summary>
    ''' With no XML attribute, PntList2D is written as a child element whose text is the whole
    ''' point-list string. It is not split or parsed here.
    ''' </summary>
    Public Property PntList2D() As String
        Get
            Return Me.pntList2DField
        End Get
        Set(ByVal value As String)
            Me.pntList2DField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property elev() As String
        Get
            Return Me.elevField
        End Get
        Set(ByVal value As String)
            Me.elevField = value
        End Set
    End Property

End Class

''' <summary>
''' Holds geometry as point and face lists with surfType and area values as attributes. Nothing here
''' computes the areas from the points.
''' </summary>
<GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 SerializableAttribute(), _
 DebuggerStepThroughAttribute(), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute(AnonymousType:=True)> _
Public Class Definition
    Private pntsField() As PntsP

    Private facesField() As FacesF

    Private surfTypeField As String

    Private area2DSurfField As String

    Private area3DSurfField As String

    ''' <summary>
    ''' Points are written as a Pnts element containing one P element per entry. The name comes from
    ''' this attribute, not from the PntsP type name.
    ''' </summary>
    <XmlArrayItemAttribute("P", GetType(PntsP))> _
    Public Property Pnts() As PntsP()
        Get
            Return Me.pntsField
        End Get
        Set(ByVal value As PntsP())
            Me.pntsField = value
        End Set
    End Property

    ''' <summary>
    ''' Faces likewise become one F element per entry inside a Faces element.
    ''' </summary>
    <XmlArrayItemAttribute("F", GetType(FacesF))> _
    Public Property Faces() As FacesF()
        Get
            Return Me.facesField
        End Get
        Set(ByVal value As FacesF())
            Me.facesField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property surfType() As String
        Get
            Return Me.surfTypeField
        End Get
        Set(ByVal value As String)
            Me.surfTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' The areas are strings, so they round-trip exactly as written in the source XML.
    ''' </summary>
    <XmlAttributeAttribute()> _
    Public Property area2DSurf() As String
        Get
            Return Me.area2DSurfField
        End Get
        Set(ByVal value As String)
            Me.area2DSurfField = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property area3DSurf() As String
        Get
            Return Me.area3DSurfField
        End Get
        Set(ByVal value As String)
            Me.area3DSurfField = value
        End Set
    End Property

End Class
