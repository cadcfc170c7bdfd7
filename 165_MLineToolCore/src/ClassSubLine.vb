' Holds one sub-line of a multiline: a display name, an optional pay item, a layer and a distance
' offset. Its pay item text is exposed as two read-only strings. Instances sort in ascending order
' of offset through CompareTo.
Imports PayItemDatabaseCore

Public Class classSubLine
    Implements IComparable(Of classSubLine)

    Private _name As String
    Private _payItem As PayItemDatabaseCore.Payitem
    Private _layer As String
    Private _offset As Double
    Public Property Name As String
        Get
            ' The name falls back to the layer. If both are empty, this returns the raw _name,
            ' which may be Nothing or an empty string.
            If Not String.IsNullOrEmpty(_name) Then Return _name
            If Not String.IsNullOrEmpty(_layer) Then Return _layer
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Public ReadOnly Property PayItemId As String
        Get
            ' Without a pay item, both the id and the description come back as an empty string,
            ' never Nothing.
            If _payItem IsNot Nothing Then
                Return _payItem.Attributes.Id
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property PayItemDescription As String
        Get
            If _payItem IsNot Nothing Then
                Return _payItem.Attributes.Description
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property PayItem As Payitem
        Get
            Return _payItem
        End Get
        Set(value As Payitem)
            _payItem = value
        End Set
    End Property
    Public Property Layer As String
        Get
            Return _layer
        End Get
        Set(value As String)
            _layer = value
        End Set
    End Property
    Public Property Offset As Double
        Get
            Return _offset
        End Get
        Set(value As Double)
            _offset = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(name As String, pi As Payitem, layer As String, offset As Double)
        _name = name
        _payItem = pi
        _layer = layer
        _offset = offset
    End Sub

    Public Function CompareTo(other As classSubLine) As Integer Implements IComparable(Of classSubLine).CompareTo
        ' A Nothing argument sorts before every instance. Otherwise offsets order numerically, so
        ' sub-lines at 12, -6 and 0 sort as -6, 0, 12.
        If other Is Nothing Then Return 1
        Return Offset.CompareTo(other.Offset)
    End Function
End Class
