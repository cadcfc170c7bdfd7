Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Class used to serialize/deserialize one user's favorite Pay Items
''' </summary>
<Serializable()>
Public Class Favorites

    Private _items As Favorite()
    Private Shared _instance As Favorites

    ''' <summary>
    ''' Get the shared instance (in shared memory)
    ''' </summary>
    Public Shared ReadOnly Property Instance() As Favorites
        Get

            ' The instance is created on first access, so after Clear the next access returns a
            ' new, empty Favorites.
            If _instance Is Nothing Then _instance = New Favorites

            Return _instance

        End Get
    End Property

    ''' <summary>
    ''' array of favorites
    ''' </summary>
    <XmlElement("Favorite")>
    Public Property Items() As Favorite()
        Get

            Return _items

        End Get

        Set(ByVal value As Favorite())

            _items = value

        End Set
    End Property

    ''' <summary>
    ''' Current favorite items count
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get

            ' Items is Nothing until something is added or read, so this reports 0 rather than
            ' throwing.
            If _items Is Nothing Then Return 0

            Return _items.Count

        End Get
    End Property

    ''' <summary>
    ''' Reset shared instance
    ''' </summary>
    Public Shared Sub Clear()

        _instance = Nothing

    End Sub

    ''' <summary>
    ''' Add a favorite
    ''' </summary>
    Public Sub Add(ByVal value As Object)

        ' ReDim with the current Count as upper bound grows the array by one slot, and Count then
        ' reads the new length. For example, with 2 items the array becomes indexes 0 to 2 and the
        ' value goes into index 2.
        ReDim Preserve _items(Me.Count)

        ' A value that is not a Favorite throws InvalidCastException here, after the array has
        ' already grown by one.
        _items(Me.Count - 1) = DirectCast(value, Favorite)

    End Sub

    ''' <summary>
    ''' Write favorites to the user's directory
    ''' </summary>
    Public Shared Function Write(ByVal OutputName As String) As Boolean

        Try

            If _instance IsNot Nothing Then
                ' Passing False overwrites any existing file instead of appending to it.
                Using writer As New StreamWriter(OutputName, False)

                    Dim xmlSerializer As New XmlSerializer(GetType(Favorites))

                    'Serialize object to a text file.
                    xmlSerializer.Serialize(writer, _instance)

                End Using

                Return True
            End If

        Catch ex As UnauthorizedAccessException
        Catch ex As Exception
        End Try

        ' False means either no shared instance existed or writing failed for any reason.
        Return False

    End Function

    ''' <summary>
    ''' Read the favorites on disk to the shared instance.  No output.
    ''' </summary>
    Public Shared Sub Read(ByVal InputName As String)

        ' Every failure is swallowed, so a missing or unreadable file leaves the current shared
        ' instance unchanged.
        Try

            Using fStream As FileStream = New FileStream(InputName, FileMode.Open, FileAccess.Read)

                Dim xmlSerializer As New XmlSerializer(GetType(Favorites))

                'DeSerialize object from a text file.
                _instance = DirectCast(xmlSerializer.Deserialize(fStream), Favorites)

            End Using

        Catch ex As FileNotFoundException
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Get an enumerator 
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator

        Return New FavoritesEnum(_items)

    End Function

End Class

''' <summary>
''' Used for future region dependencies
''' </summary>
Public Class GroupCodeItem

    Private _Name As String = "Roadway"
    Private _Code As String = "0200"
    Private _Source As String = "Default"

    ' for the above elements; to modify this class do not include above items in regular expressions

    Private _Matches As String = ""

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)

            ' check string length

            Select Case value.Length
                Case 0
                    _Code = "0200"
                Case 1
                    _Code = "000" & value
                Case 2
                    _Code = "00" & value
                Case 3
                    _Code = "0" & value
                Case Else
                    _Code = value
            End Select

        End Set
    End Property

    Public Property Source() As String
        Get
            Return _Source
        End Get
        Set(ByVal value As String)
            _Source = value
        End Set
    End Property

    Public Property Matches() As String
        Get
            Return _Matches
        End Get
        Set(ByVal value As String)
            _Matches = value
        End Set
    End Property

End Class

''' <summary>
''' allow EvravexSchema files to be read
''' </summary>
Public Class NamespaceIgnore
    Inherits XmlTextReader

    Public Sub New(ByVal reader As TextReader)
        MyBase.New(reader)
        ' With no resolver, external DTDs and entities referenced by the document are not fetched.
        XmlResolver = Nothing
    End Sub

    ''' <summary>
    ''' XmlSerializer matches elements by namespace too, so reporting none lets namespaced files
    ''' load into classes declared without one.
    ''' </summary>
    Public Overrides ReadOnly Property NamespaceURI() As String
        ' This property is overridden to always be an empty string. Thus, all 
        'elements will seem to have the same (empty) namespace.
        Get
            Return ""
        End Get
    End Property

End Class

' Fix namespace ignores and set indentation
''' <summary>
''' No header no namespace; startnode = level 1
''' </summary>
Public Class XTWFND
    Inherits XmlTextWriter

    Public Sub New(ByVal w As TextWriter)
        MyBase.New(w)
        ' Indentation is set here so every caller gets formatted output without setting it again.
        Formatting = Xml.Formatting.Indented
    End Sub

    ''' <summary>
    ''' Can't stop installer from inserting a Version attribute into header tag - so don't write it
    ''' </summary>
    Public Overrides Sub WriteStartDocument()

        ' Do not write the above

    End Sub

End Class

''' <summary>
''' string pair class
''' </summary>
Public Class StringPairs
    Implements System.Collections.IEnumerable

    Private _items As myStringPair()

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' copy constructor
    ''' </summary>
    Public Sub New(_StringPairs As StringPairs)

        ' This shares the same array rather than copying it. The first Add on either object gives
        ' that object a new array (ReDim Preserve allocates one), so the two lists then diverge,
        ' though the pair objects stay shared.
        If _StringPairs IsNot Nothing Then _items = _StringPairs._items

    End Sub

    ''' <summary>
    ''' string items
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Object
        Get

            ' This throws when the list is empty, because the array is still Nothing, or when the
            ' index is out of range.
            Return _items(index)

        End Get
    End Property

    ''' <summary>
    ''' string items count
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return If(_items Is Nothing, 0, _items.Length)
        End Get
    End Property

    ''' <summary>
    ''' add a string
    ''' </summary>
    Public Sub Add(ByVal value As myStringPair)

        ReDim Preserve _items(Me.Count)

        _items(Me.Count - 1) = value

    End Sub

    Public Sub Add(ByVal value As StringPairs)
        Dim item As myStringPair

        ' The enumerator keeps the array it started with, so adding a list to itself appends each
        ' original item exactly once.
        For Each item In value
            ReDim Preserve _items(Me.Count)
            _items(Me.Count - 1) = item
        Next

    End Sub

    ''' <summary>
    ''' get an enumerator
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        Return New StringPairsEnumerator(_items)

    End Function

End Class

''' <summary>
''' Used for Installer Build files - property list enumerator controls
''' </summary>
Public Class NameValuePairsEnumerator
    Implements System.Collections.IEnumerator

    Private _objects As NameValuePair()
    Private _position As Integer = -1

    ''' <summary>
    ''' create string pairs and set the string array to the position before the start
    ''' </summary>
    Public Sub New(ByVal list As NameValuePair())
        _objects = list
    End Sub

    ''' <summary>
    ''' get the current pair or throws exception
    ''' </summary>
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try

                ' A position before the start or past the end becomes InvalidOperationException,
                ' as IEnumerator requires.
                Return (_objects(_position))

            Catch generatedExceptionName As Exception
                Throw New InvalidOperationException()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' advance to the next pair
    ''' </summary>
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext

        ' Unlike StringPairsEnumerator, a Nothing list throws on the next line instead of
        ' returning False.
        _position += 1

        Return (_position < _objects.Length)

    End Function 'MoveNext

    ''' <summary>
    ''' reset the string pairs to the before the start position
    ''' </summary>
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _position = -1
    End Sub 'Reset

End Class

''' <summary>
''' name value pair
''' </summary>
<Serializable()> Public Class NameValuePair

    Private _name As String
    Private _value

    ''' <summary>
    ''' constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' constructor with values passed in
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Value As String)
        Me.Name = Name
        Me.Value = Value
    End Sub

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

End Class

''' <summary>
''' Enumerator for string pairs
''' </summary>
Public Class StringPairsEnumerator
    Implements System.Collections.IEnumerator
    Private _objects As myStringPair()
    Private _position As Integer = -1

    Sub New(ByVal list As myStringPair())
        _objects = list
    End Sub 'New

    Public ReadOnly Property Peek() As Object
        Get
            Try
                ' This looks ahead without moving. At the end it returns an empty pair rather than
                ' Nothing, and a Nothing list surfaces as InvalidOperationException.
                If _position + 1 < _objects.Length Then
                    Return _objects(_position + 1)
                Else
                    Return New myStringPair("", "")
                End If
            Catch generatedExceptionName As Exception
                Throw New InvalidOperationException()
            End Try
        End Get
    End Property

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                Return (_objects(_position))
            Catch generatedExceptionName As Exception
                Throw New InvalidOperationException()
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        If _objects Is Nothing Then
            Return False
        Else
            _position += 1
            Return (_position < _objects.Length)
        End If
    End Function 'MoveNext

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        _position = -1
    End Sub 'Reset
End Class

''' <summary>
''' string pair
''' </summary>
Public Class myStringPair

    Private _string1 As String
    Private _string2 As String

    ''' <summary>
    ''' default constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' constructor that sets the strings
    ''' </summary>
    Public Sub New(ByVal string1 As String, ByVal string2 As String)
        Me.String1 = string1
        Me.String2 = string2
    End Sub

    Public Property String1() As String
        Get
            Return _string1
        End Get
        Set(ByVal value As String)
            _string1 = value
        End Set
    End Property

    Public Property String2() As String
        Get
            Return _string2
        End Get
        Set(ByVal value As String)
            _string2 = value
        End Set
    End Property

    ''' <summary>
    ''' Return a string with the two strings with a colon separator
    ''' </summary>
    Overrides Function ToString() As String
        ' For example, "A" and "B" give "A : B".
        Return String1 & " : " & String2
    End Function

End Class
