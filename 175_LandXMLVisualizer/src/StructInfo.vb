' Holds one structure read from an XML element, together with its inverts, and shows it as
' children of a WinForms TreeNode. The constructor copies every attribute into a Hashtable and
' lifts only name into a property. Type, Center and the shape objects are left for the caller, who
' must set Type together with the matching shape property. Inlet, outlet and connection structures
' share one nested class whose node may be Nothing, while the circular and rectangular classes
' always return a node. Option Compare Text makes the match on "name" case-insensitive.
Option Compare Text
Imports System.Windows
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports System.Collections

Public Class StructInfo

#Region "Private Variables"
    ''' <summary>
    ''' Keyed by attribute name. Hashtable enumeration does not follow document order, so the
    ''' attribute lines may appear in any order.
    ''' </summary>
    Private _structAttrs As New Hashtable
    Private _type As StructType = StructType.Unknown
    Private _name As String
    Private _center As DrawPoint = Nothing
    ''' <summary>
    ''' Starts empty, so a structure with no inverts added shows none. ToTreeNode lists them in list
    ''' order after the shape node.
    ''' </summary>
    Private _inverts As New List(Of Invert)
    Private _circStruct As classCircStruct = Nothing
    Private _rectStruct As classRectStruct = Nothing
    Private _inletStruct As classMiscStruct = Nothing
    Private _outletStruct As classMiscStruct = Nothing
    Private _connection As classMiscStruct = Nothing
#End Region

#Region "Public Enumerations"
    Public Enum StructType
        CircStruct
        RectStruct
        InletStruct
        OutletStruct
        Connection
        Unknown
    End Enum
#End Region
#Region "Public Constructors"
    ''' <summary>
    ''' Every attribute goes into the table, and only name is also copied to a property. A
    ''' well-formed element has no repeated attribute names, so Add meets no duplicate key.
    ''' </summary>
    Public Sub New(ByVal xmlobject As XmlNode)
        For Each child As XmlNode In xmlobject.Attributes
            Me._structAttrs.Add(child.Name, child.InnerText)
            Select Case child.Name
                Case "name"
                    Me.name = child.InnerText
            End Select
        Next
    End Sub
#End Region
#Region "Public Propoerties"
    Public Property Type() As StructType
        Get
            Return Me._type
        End Get
        Set(ByVal value As StructType)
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
    Public Property Center() As DrawPoint
        Get
            Return Me._center
        End Get
        Set(ByVal value As DrawPoint)
            Me._center = value
        End Set
    End Property
    Public Property Inverts() As List(Of Invert)
        Get
            Return Me._Inverts
        End Get
        Set(ByVal value As List(Of Invert))
            Me._Inverts = value
        End Set
    End Property
    Public Property CircStruct() As classCircStruct
        Get
            Return Me._circStruct
        End Get
        Set(ByVal value As classCircStruct)
            Me._circStruct = value
        End Set
    End Property
    Public Property RectStruct() As classRectStruct
        Get
            Return Me._rectStruct
        End Get
        Set(ByVal value As classRectStruct)
            Me._rectStruct = value
        End Set
    End Property
    Public Property InletStruct() As classMiscStruct
        Get
            Return Me._inletStruct
        End Get
        Set(ByVal value As classMiscStruct)
            Me._inletStruct = value
        End Set
    End Property
    Public Property OutletStruct() As classMiscStruct
        Get
            Return Me._outletStruct
        End Get
        Set(ByVal value As classMiscStruct)
            Me._outletStruct = value
        End Set
    End Property
    Public Property Connection() As classMiscStruct
        Get
            Return Me._connection
        End Get
        Set(ByVal value As classMiscStruct)
            Me._connection = value
        End Set
    End Property
#End Region
#Region "Public Overrides Functions"
    ''' <summary>
    ''' For example "Struct Name: MH1, Struct Type: CircStruct"; Type reads Unknown until a caller
    ''' sets it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Struct Name: " & Me.name & ", Struct Type: " & Me.Type.ToString
    End Function
#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Adds to the given node and does nothing when that node is Nothing. The children come in this
    ''' order: the Type line, the attribute lines, the Center line if Center is set, the matching
    ''' shape node or an "Unknown" leaf, then one "Invert" node per entry of Inverts.
    ''' </summary>
    Public Sub ToTreeNode(ByRef tn As TreeNode)
        If tn IsNot Nothing Then
            tn.Nodes.Add(New TreeNode("Type: " & Me.Type.ToString, 3, 3))
            For Each de As DictionaryEntry In Me._structAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            If Center IsNot Nothing Then
                tn.Nodes.Add(New TreeNode("Center - X:" & Center.XCoordinate.ToString & ", Y:" & Center.YCoordinate, 3, 3))
            End If
            Select Case Me.Type
                Case StructType.CircStruct
                    ' CircStruct and RectStruct are called without a Nothing check, so the
                    ' property matching Type must be set first.
                    tn.Nodes.Add(Me.CircStruct.ToTreeNode)
                Case StructType.RectStruct
                    tn.Nodes.Add(Me.RectStruct.ToTreeNode)
                Case StructType.InletStruct
                    ' classMiscStruct may hand back Nothing, so each of these three branches adds
                    ' a node only when one came back.
                    Dim inletNode As TreeNode = Me.InletStruct.ToTreeNode
                    If inletNode IsNot Nothing Then
                        tn.Nodes.Add(inletNode)
                    End If
                Case StructType.OutletStruct
                    Dim outletNode As TreeNode = Me.OutletStruct.ToTreeNode
                    If outletNode IsNot Nothing Then
                        tn.Nodes.Add(outletNode)
                    End If
                Case StructType.Connection
                    Dim connectionNode As TreeNode = Me.Connection.ToTreeNode
                    If connectionNode IsNot Nothing Then
                        tn.Nodes.Add(connectionNode)
                    End If
                Case StructType.Unknown
                    tn.Nodes.Add(New TreeNode("Unknown", 3, 3))
            End Select
            For Each i As Invert In Me.Inverts
                tn.Nodes.Add(i.ToTreeNode)
            Next
        End If
    End Sub
#End Region
#Region "Public Classes"
    ''' <summary>
    ''' Copies its element's attributes when constructed, and each ToTreeNode call builds a new
    ''' "Attributes" node. That node is empty, not Nothing, when the element had no attributes.
    ''' </summary>
    Public Class classCircStruct
        Private _circStructAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._circStructAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._circStructAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    Public Class classRectStruct
        Private _rectStructAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._rectStructAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Attributes", 3, 3)
            For Each de As DictionaryEntry In Me._rectStructAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    ''' <summary>
    ''' Its node is labelled "Invert" rather than "Attributes", and StructInfo.ToTreeNode adds one
    ''' such node per entry of the Inverts list.
    ''' </summary>
    Public Class Invert
        Private _invertAttrs As New Hashtable
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._invertAttrs.Add(child.Name, child.InnerText)
            Next
        End Sub
        Public Function ToTreeNode() As TreeNode
            Dim tn As New TreeNode("Invert", 3, 3)
            For Each de As DictionaryEntry In Me._invertAttrs
                tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
            Next
            Return tn
        End Function
    End Class
    ''' <summary>
    ''' Serves the inlet, outlet and connection types alike. _feature becomes True when the first
    ''' attribute is copied, so it records whether the element had any attributes.
    ''' </summary>
    Public Class classMiscStruct
        Private _featureAttrs As New Hashtable
        Private _feature As Boolean = False
        Public Sub New(ByVal xmlObject As XmlNode)
            For Each child As XmlNode In xmlObject.Attributes
                Me._featureAttrs.Add(child.Name, child.InnerText)
                Me._feature = True
            Next
        End Sub
        ''' <summary>
        ''' Gives Nothing unless _feature is True, which New sets when the element has attributes.
        ''' The "Features" node, unlike the others, gets no image index.
        ''' </summary>
        Public Function ToTreeNode()
            ' ToTreeNode has no declared return type, so it returns Object, and the callers in
            ' StructInfo convert the result to TreeNode.
            If Me._feature = True Then
                Dim tn As New TreeNode("Features")
                For Each de As DictionaryEntry In Me._featureAttrs
                    tn.Nodes.Add(New TreeNode(TI.ToTitleCase(de.Key) & ": " & de.Value.ToString, 3, 3))
                Next
                Return tn
            Else
                Return Nothing
            End If
        End Function
    End Class
#End Region
End Class
