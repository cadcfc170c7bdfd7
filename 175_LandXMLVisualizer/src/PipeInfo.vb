' Holds one pipe read from an XML element and shows it as children of a WinForms TreeNode. The
' constructor copies every attribute of the element into a Hashtable and also lifts name, refStart
' and refEnd into typed properties. Type stays Unknown and the shape objects stay Nothing until
' the caller sets them. Each nested shape class keeps its own element's attributes and builds an
' "Attributes" node when asked. ToTreeNode picks which shape node to add by Type, so Type and the
' matching shape property must be set together. Option Compare Text makes the Select Case on
' attribute names case-insensitive, but Hashtable keys keep their exact casing.
Option Compare Text
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports System.Collections

Public Class PipeInfo

#Region "Private Variables"
    ''' <summary>
    ''' Every attribute of the pipe element, keyed by attribute name. A Hashtable enumerates in no
    ''' fixed order, so the attribute lines that ToTreeNode builds need not follow document order.
    ''' </summary>
    Private _pipeAttrs As New Hashtable
    ''' <summary>
    ''' Nothing in this class changes the type, so a caller that never sets Type gets the "Unknown"
    ''' leaf from ToTreeNode.
    ''' </summary>
    Private _type As PipeType = PipeType.Unknown
    Private _name As String
    Private _attributes As New PipeAttributes
    ''' <summary>
    ''' While this is Nothing, ToTreeNode leaves out the Center line.
    ''' </summary>
    Private _center As DrawPoint = Nothing
    Private _pipeFlow As classPipeFlow
    ''' <summary>
    ''' ToTreeNode reads only the shape object that matches Type; the others may stay Nothing.
    ''' </summary>
    Private _circPipe As classCircPipe
    Private _eggPipe As classEggPipe
    Private _elliPipe As classElliPipe
    Private _rectPipe As classRectPipe
    Private _channel As classChannel
#End Region
#Region "Public Enumerations"
    ''' <summary>
    ''' Unknown is the field default, so a pipe whose shape was never assigned reports Unknown.
    ''' </summary>
    Public Enum PipeType
        CircPipe
        EggPipe
        ElliPipe
        RectPipe
        Channel
        Unknown
    End Enum
#End Region
#Region "Public Constructors"
    ''' <summary>
    ''' name, refStart and refEnd are stored twice: once in _pipeAttrs for display and once in typed
    ''' properties. For example, name="P1" refStart="S1" refEnd="S2" gives three table entries plus
    ''' name P1, refStart S1 and refEnd S2. A well-formed element cannot repeat an attribute name,
    ''' so Add never meets a duplicate key.
    ''' </summary>
    Public Sub New(ByVal xmlobject As XmlNode)
        For Each child As XmlNode In xmlobject.Attributes
            Me._pipeAttrs.Add(child.Name, child.InnerText)
            ' Under Option Compare Text these cases also match "Name" or "REFEND", while the
            ' Hashtable key added above keeps the original casing.
            Select Case child.Name
                Case "name"
                    Me.name = child.InnerText
                Case "refEnd"
                    Me.Attributes.refEnd = child.InnerText
                Case "refStart"
                    Me.Attributes.refStart = child.InnerText
            End Select
        Next
    End Sub
#End Region
#Region "Public Propoerties"
    Public Property Type() As PipeType
        Get
            Return Me._type
        End Get
        Set(ByVal value As PipeType)
            Me._type = value
        End Set
    End Property
    Public Property name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property
    ''' <summary>
    ''' The field is created along with the object, and the constructor writes into it directly.
    ''' </summary>
    Public Property Attributes() As PipeAttributes
        Get
            Return Me._attributes
        End Get
        Set(ByVal value As PipeAttributes)
            Me._attributes = value
        End Set
    End Property
    Public Property Center() As DrawPoint
        Get
            Return Me._center
        End Get
        Set(ByVal value As DrawPoint)
            Me._center = value
        End Set
    End Property
    Public Property PipeFlow() As classPipeFlow
        Get
            Return Me._pipeFlow
        End Get
        Set(ByVal value As classPipeFlow)
            Me._pipeFlow = value
        End Set
    End Property
    Public Property CircPipe() As classCircPipe
        Get
            Return Me._circPipe
        End Get
        Set(ByVal value As classCircPipe)
            Me._circPipe = value
        End Set
    End Property
    Public Property EggPipe() As classEggPipe
        Get
            Return Me._eggPipe
        End Get
        Set(ByVal value As classEggPipe)
            Me._eggPipe = value
        End Set
    End Property
    Public Property ElliPipe() As classElliPipe
        Get
            Return Me._elliPipe
        End Get
        Set(ByVal value As classElliPipe)
            Me._elliPipe = value
        End Set
    End Property
    Public Property RectPipe() As classRectPipe
        Get
            Return Me._rectPipe
        End Get
        Set(ByVal value As classRectPipe)
            Me._rectPipe = value
        End Set
    End Property
    Public Property Channel() As classChannel
        Get
            Return Me._channel
        End Get
        Set(ByVal value As classChannel)
            Me._channel = value
        End Set
    End Property
#End Region
#Region "Public Overrides Functions"
    ''' <summary>
    ''' For example "Pipe Name: P1, Pipe Type: CircPipe"; with no name attribute the name part is
    ''' empty.
    ''' </summary>
    Public Overrides Function toString() As String
        Return "Pipe Name: " & Me.name & ", Pipe Type: " & Me.Type.ToString
    End Function
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Adds children to the given node instead of creating one, and does nothing when that node is
    ''' Nothing. The children come in this order: the Type line, one line per stored attribute, the
    ''' Center line if Center is set, then the shape node or an "Unknown" leaf. Every node uses
    ''' image index 3 for both its normal and selected images.
    ''' </summary>
    Public Sub ToTreeNode(ByRef tn As TreeNode)
        If tn IsNot Nothing Then
            tn.Nodes.Add(New TreeNode("Type: " & Me.Type.ToString, 3, 3))
            For Each de As DictionaryEntry In Me._pipeAttrs
                ' Each line is the key passed through TI.ToTitleCase, then a colon, then the raw
                ' attribute text.
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            If Center IsNot Nothing Then
                tn.Nodes.Add(New TreeNode("Center - X:" & Center.XCoordinate.ToString & ", Y:" & Center.YCoordinate, 3, 3))
            End If
            ' The shape property that matches Type must not be Nothing here, because its
            ' ToTreeNode is called without a check.
            Select Case Me.Type
                Case PipeType.CircPipe
                    tn.Nodes.Add(Me.CircPipe.ToTreeNode)
                Case PipeType.EggPipe
                    tn.Nodes.Add(Me.EggPipe.ToTreeNode)
                Case PipeType.ElliPipe
                    tn.Nodes.Add(Me.ElliPipe.ToTreeNode)
                Case PipeType.RectPipe
                    tn.Nodes.Add(Me.RectPipe.ToTreeNode)
                Case PipeType.Channel
                    tn.Nodes.Add(Me.Channel.ToTreeNode)
                Case PipeType.Unknown
                    tn.Nodes.Add(New TreeNode("Unknown", 3, 3))
            End Select
        End If
    End Sub
#End Region
#Region "Public Classes"
    ''' <summary>
    ''' Holds the two reference attributes that the constructor picks out; each stays Nothing if the
    ''' element lacks it.
    ''' </summary>
    Public Class PipeAttributes
        Private _refEnd As String
        Private _refStart As String
        Public Property refEnd() As String
            Get
                Return Me._refEnd
            End Get
            Set(ByVal value As String)
                Me._refEnd = value
            End Set
        End Property
        Public Property refStart() As String
            Get
                Return Me._refStart
            End Get
            Set(ByVal value As String)
                Me._refStart = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Each nested class below follows the same pattern. The constructor copies its element's
    ''' attributes into a private Hashtable, and ToTreeNode builds a fresh "Attributes" node with
    ''' one child per entry, so repeated calls give separate node trees.
    ''' </summary>
    Public Class classPipeFlow
        Private _pipeFlowAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._pipeFlowAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        ''' <summary>
        ''' An element with no attributes gives an "Attributes" node with no children, not Nothing.
        ''' </summary>
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._pipeFlowAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classCircPipe
        Private _circPipeAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._circPipeAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._circPipeAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classEggPipe
        Private _eggPipeAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._eggPipeAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._eggPipeAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classElliPipe
        Private _elliPipeAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._elliPipeAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._elliPipeAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classRectPipe
        Private _rectPipeAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._rectPipeAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._rectPipeAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classChannel
        Private _channelAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._channelAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._channelAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
#End Region
End Class
