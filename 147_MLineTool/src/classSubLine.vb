' Holds one sub-line's name, pay item, layer and offset, and orders sub-lines by ascending offset
' so a list of them can be sorted. Name falls back to the layer when no name has been set. The pay
' item id and description are read through the attached pay item and come back as empty strings
' when there is none.
Imports PayItemDataBase
Public Class classSubLine
    Implements IComparable(Of classSubLine)

    Private _name As String
    Private _payItem As Payitem
    Private _layer As String
    Private _offset As Double

    ''' <summary>Sets returns the name or adjusts it.</summary>
    Public Property Name() As String
        Get
            ' Nothing or "" falls back to the layer, e.g. name Nothing with layer "EP" returns
            ' "EP".
            If Not String.IsNullOrEmpty(_name) Then
                Return _name
            ElseIf _layer IsNot String.Empty Then
                Return _layer
            Else
                Return _name
            End If
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    ''' <summary>Returns the payitem id</summary>
    Public ReadOnly Property PayItemId() As String
        Get
            ' Without a pay item, this property and PayItemDescription return "" rather than
            ' failing on the missing Attributes.
            If _payItem IsNot Nothing Then
                Return _payItem.Attributes.Id
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>Returns the payitem description</summary>
    Public ReadOnly Property PayItemDescription() As String
        Get
            If _payItem IsNot Nothing Then
                Return _payItem.Attributes.Description
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>Gets or sets the payitem.</summary>
    Public Property PayItem() As Payitem
        Get
            Return _payItem
        End Get
        Set(ByVal value As Payitem)
            _payItem = value
        End Set
    End Property

    ''' <summary>Gets or sets the layer.</summary>
    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set(ByVal value As String)
            _layer = value
        End Set
    End Property

    ''' <summary>Gets or sets the offset.</summary>
    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property

    ''' <summary>Initializes a new instance of the classSubLine</summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sets all four fields directly, while the parameterless constructor leaves them as Nothing
    ''' and 0.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal pi As Payitem, ByVal layer As String, ByVal offset As Double)
        _name = name
        _payItem = pi
        _layer = layer
        _offset = offset
    End Sub

    Public Function CompareTo(ByVal other As classSubLine) As Integer Implements IComparable(Of classSubLine).CompareTo
        ' A Nothing argument sorts first because this instance compares greater. Otherwise offsets
        ' 2.5 against -1.0 give 1, so -1.0 comes first.
        If other Is Nothing Then
            Return 1
        End If
        Return Me.Offset.CompareTo(other.Offset)
    End Function
End Class
