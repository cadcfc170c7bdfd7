' Keeps myStringPair items in an array that grows by one per Add and hands that array to an
' enumerator that can also peek one item ahead; myStringPair formats as "first : second".
Imports System.Collections

Namespace EntityManager
Public Class StringPairs
    Implements IEnumerable


    Private _items As myStringPair()

    Public Sub New()

    End Sub

    Public Sub New(ByVal _StringPairs As EntityManager.StringPairs)
        If Not _StringPairs Is Nothing Then
            ' Shares the other instance's array rather than copying it; the two split once either
            ' calls Add, because ReDim Preserve allocates a new array.
            _items = _StringPairs._items
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Int32) As Object
        Get
            Return _items(index)
        End Get
    End Property

    Public ReadOnly Property Count() As Int32
        Get
            Dim _c As Int32
            If _items Is Nothing Then
                _c = 0
            Else
                _c = _items.Length
            End If
            Return _c
        End Get
    End Property

    Public Sub Add(ByVal value As myStringPair)

        ' Upper bound Count makes the array one longer, and Count then re-reads the new length;
        ' with 2 items ReDim makes length 3 and the value goes to index 2. When empty, Count is 0
        ' and a one-slot array is created.
        ReDim Preserve _items(Count)

        ' Add new string to end of array (replacing null)
        _items(Count - 1) = value

    End Sub

    Public Sub Add(ByVal value As EntityManager.StringPairs)

        ' The enumerator holds the array from before this loop grows it, so x.Add(x) on 2 items
        ' walks only the original 2 and ends with 4.
        For Each Item As myStringPair In value

            ReDim Preserve _items(Count)

            ' Add new string to end of array (replacing null)
            _items(Count - 1) = Item

        Next


    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

        Return New StringPairsEnumerator(_items)

    End Function
End Class

Public Class StringPairsEnumerator
    Implements IEnumerator

    Private _objects As myStringPair()
    Private _position As Integer = -1

    Public Sub New(ByVal list As myStringPair())
        _objects = list
    End Sub

    ''' <summary>
    ''' Returns the item after Current without moving, or a pair of empty strings once past the end;
    ''' before the first MoveNext it returns item 0.
    ''' </summary>
    Public ReadOnly Property Peek() As Object
        Get
            Try
                If _position + 1 < _objects.Length Then
                    Return _objects(_position + 1)
                Else
                    Return New myStringPair("", "")
                End If
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try

        End Get
    End Property

#Region "IEnumerator Members"

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                Return _objects(_position)
            Catch ex As Exception
                Throw New InvalidOperationException
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

        ' An instance with no items passes Nothing here, so enumeration simply yields nothing.
        If _objects Is Nothing Then

            Return False

        Else

            _position += 1
            Return _position < _objects.Length

        End If

    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset

        _position = -1

    End Sub

#End Region

End Class
Public Class myStringPair

    Public Sub New()

    End Sub
    Public Sub New(ByVal string1 As String, ByVal string2 As String)

        Me.String1 = string1
        Me.String2 = string2

    End Sub
    Private _string1 As String
    Private _string2 As String

    Property String1() As String
        Get
            Return _string1
        End Get

        Set(ByVal Value As String)
            _string1 = Value
        End Set
    End Property

    Property String2() As String
        Get
            Return _string2
        End Get

        Set(ByVal Value As String)
            _string2 = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return String1 & " : " & String2
    End Function

End Class
End Namespace
